using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Threading;

namespace Models
{
    /// <summary>
    /// ObservableCollection whose mutations always run on one dispatcher's thread. A call from any
    /// other thread is sent there with Invoke at Send priority. The caller blocks until the change
    /// and its CollectionChanged handlers have run on that thread. So the dispatcher thread must
    /// not be waiting on a caller that is mutating the collection.
    /// </summary>
    public class MultithreadingObservableCollection<T> : ObservableCollection<T>
    {
        #region Delegates

        /// <summary>
        /// Typed delegates let each override re-invoke itself through Dispatcher.Invoke. The second
        /// call passes CheckAccess and reaches the base implementation.
        /// </summary>
        private delegate void ClearItemsCallback();
        private delegate void InsertItemCallback(int index, T item);
        private delegate void MoveItemCallback(int oldIndex, int newIndex);
        private delegate void RemoveItemCallback(int index);
        private delegate void SetItemCallback(int index, T item);

        #endregion //Delegates

        /// <summary>
        /// The dispatcher that represents the Main thread that created this collection.
        /// </summary>
        private Dispatcher dispatcherUIThread;

        /// <summary>
        /// Exposed so callers can marshal their own work to the same thread the collection updates
        /// on.
        /// </summary>
        public Dispatcher Dispatcher
        {
            get { return dispatcherUIThread; }
        }
        /// <summary>
        /// Initialises a new instance of the MultithreadingObservableCollection class.
        /// </summary>
        public MultithreadingObservableCollection(Dispatcher dispatcher)
        {
            // The dispatcher passed in owns all changes. It can differ from the constructing
            // thread's dispatcher.
            this.dispatcherUIThread = dispatcher;
        }

        /// <summary>
        /// Initialises a new instance of the MultithreadingObservableCollection class.
        /// </summary>
        public MultithreadingObservableCollection()
        {
            // Save a reference to the dispatcher of the main thread.

            dispatcherUIThread = Dispatcher.CurrentDispatcher;
        }

        /// <summary>
        /// Called when the collection must have an item replaced.
        /// </summary>
        /// <param name="index">The index to replace.</param>
        /// <param name="item">The new item.</param>
        protected override void SetItem(int index, T item)
        {
            // Determines whether calling thread has access to this collection's dispatcher.

            if (dispatcherUIThread.CheckAccess())
            {
                // Yes, we can call the normal implementation.

                base.SetItem(index, item);
            }
            else
            {
                // No, we should call the actual implementation synchronously on the main thread (UI).

                dispatcherUIThread.Invoke(
                    DispatcherPriority.Send,
                    new SetItemCallback(SetItem),
                    index,
                    new object[] { item });
            }
        }

        /// <summary>
        /// Called when the collection must have an item removed.
        /// </summary>
        /// <param name="index">The index to remove from.</param>
        protected override void RemoveItem(int index)
        {
            // Determines whether calling thread has access to this collection's dispatcher.

            if (dispatcherUIThread.CheckAccess())
            {
                // Yes, we can call the normal implementation.

                base.RemoveItem(index);
            }
            else
            {
                // No, we should call the actual implementation synchronously on the main thread (UI).

                dispatcherUIThread.Invoke(
                    DispatcherPriority.Send,
                    new RemoveItemCallback(RemoveItem),
                    index);
            }
        }

        /// <summary>
        /// Called when the collection must be completely cleared.
        /// </summary>
        protected override void ClearItems()
        {
            // Determines whether calling thread has access to this collection's dispatcher.

            if (dispatcherUIThread.CheckAccess())
            {
                // Yes, we can call the normal implementation.

                base.ClearItems();
            }
            else
            {
                // No, we should call the actual implementation synchronously on the main thread (UI).

                dispatcherUIThread.Invoke(
                    DispatcherPriority.Send,
                    new ClearItemsCallback(ClearItems));
            }
        }

        /// <summary>
        /// Called when the collection must have a new item inserted.
        /// </summary>
        /// <param name="index">The index to insert the item in.</param>
        /// <param name="item">The item to insert.</param>
        protected override void InsertItem(int index, T item)
        {
            // Only inserts tolerate a null dispatcher. They then run directly on the calling
            // thread. The other overrides call CheckAccess without this check.
            if (( dispatcherUIThread) == null)
            {
                base.InsertItem(index, item);
            }
            else
            {
                // Determines whether calling thread has access to this collection's dispatcher.

                if (dispatcherUIThread.CheckAccess())
                {
                    // Yes, we can call the normal implementation.

                    base.InsertItem(index, item);
                }
                else
                {
                    // No, we should call the actual implementation synchronously on the main thread (UI).

                    dispatcherUIThread.Invoke(
                        DispatcherPriority.Send,
                        new InsertItemCallback(InsertItem),
                        index,
                        new object[] { item });
                }
            }
        }

        /// <summary>
        /// Called when the collection must have an item moved.
        /// </summary>
        /// <param name="oldIndex">The old index to move the item from.</param>
        /// <param name="newIndex">The new index to move the item to.</param>
        protected override void MoveItem(int oldIndex, int newIndex)
        {
            // Determines whether calling thread has access to this collection's dispatcher.

            if (dispatcherUIThread.CheckAccess())
            {
                // Yes, we can call the normal implementation.

                base.MoveItem(oldIndex, newIndex);
            }
            else
            {
                // No, we should call the actual implementation synchronously on the main thread (UI).

                dispatcherUIThread.Invoke(
                    DispatcherPriority.Send,
                    new MoveItemCallback(MoveItem),
                    oldIndex,
                    new object[] { newIndex });
            }
        }
    }
}
