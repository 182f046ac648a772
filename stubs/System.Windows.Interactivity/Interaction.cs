// Stand-in for System.Windows.Interactivity (not served by any registry): a trigger added to an
// element's triggers listens to the element's event of that name and invokes its actions.
using System.Collections.ObjectModel;
using System.Reflection;

namespace System.Windows.Interactivity
{
    public static class Interaction
    {
        private static readonly DependencyProperty TriggersProperty =
            DependencyProperty.RegisterAttached("Triggers", typeof(TriggerCollection), typeof(Interaction));

        public static TriggerCollection GetTriggers(DependencyObject obj)
        {
            TriggerCollection triggers = (TriggerCollection)obj.GetValue(TriggersProperty);
            if (triggers == null)
            {
                triggers = new TriggerCollection(obj);
                obj.SetValue(TriggersProperty, triggers);
            }
            return triggers;
        }
    }

    public class TriggerCollection : Collection<EventTrigger>
    {
        private readonly DependencyObject owner;

        internal TriggerCollection(DependencyObject owner)
        {
            this.owner = owner;
        }

        protected override void InsertItem(int index, EventTrigger item)
        {
            base.InsertItem(index, item);
            item.Attach(this.owner);
        }
    }

    public class EventTrigger
    {
        public EventTrigger(string eventName)
        {
            this.EventName = eventName;
            this.Actions = new TriggerActionCollection();
        }

        public string EventName { get; private set; }

        public TriggerActionCollection Actions { get; private set; }

        internal void Attach(DependencyObject source)
        {
            foreach (TriggerAction action in this.Actions)
            {
                action.Attach(source);
            }
            EventInfo eventInfo = source.GetType().GetEvent(this.EventName);
            MethodInfo handler = typeof(EventTrigger).GetMethod("OnEvent", BindingFlags.NonPublic | BindingFlags.Instance);
            eventInfo.AddEventHandler(source, Delegate.CreateDelegate(eventInfo.EventHandlerType, this, handler));
        }

        private void OnEvent(object sender, EventArgs e)
        {
            foreach (TriggerAction action in this.Actions)
            {
                action.Invoke(e);
            }
        }
    }

    public class TriggerActionCollection : Collection<TriggerAction>
    {
    }

    public abstract class TriggerAction
    {
        protected DependencyObject AssociatedObjectBase { get; private set; }

        public void Attach(DependencyObject dependencyObject)
        {
            this.AssociatedObjectBase = dependencyObject;
        }

        protected internal abstract void Invoke(object parameter);
    }

    public abstract class TriggerAction<T> : TriggerAction
        where T : DependencyObject
    {
        protected T AssociatedObject
        {
            get { return (T)this.AssociatedObjectBase; }
        }
    }
}
