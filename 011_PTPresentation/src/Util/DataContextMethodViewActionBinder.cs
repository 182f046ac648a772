using System;
using System.Reflection;
using System.Windows;
using System.Windows.Interactivity;

namespace PTPresentation.Util
{
    /// <summary>
    /// Calls the parameterless method named MethodName on the attached element's DataContext,
    /// either when its trigger fires or when InvokeMethod is called.
    /// </summary>
    public class DataContextMethodViewActionBinder : TriggerAction<FrameworkElement>
    {
        public string MethodName { get; set; }

        public void InvokeMethod()
        {
            object dataContext = this.AssociatedObject == null ? null : this.AssociatedObject.DataContext;
            if (dataContext == null)
            {
                return;
            }
            MethodInfo method = dataContext.GetType().GetMethod(this.MethodName, Type.EmptyTypes);
            if (method == null)
            {
                throw new MissingMethodException(dataContext.GetType().FullName, this.MethodName);
            }
            method.Invoke(dataContext, null);
        }

        protected override void Invoke(object parameter)
        {
            this.InvokeMethod();
        }
    }
}
