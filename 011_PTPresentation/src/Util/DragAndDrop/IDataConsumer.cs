/*
 * Defines the drop-target side of drag and drop. An implementer states in a flag set which of its
 * four handlers it wants, and it supplies handlers for WPF's DragEnter, DragOver, Drop and
 * DragLeave events.
 */
using System;
using System.Windows;

namespace PTPresentation.Util.DragAndDrop
{
    [Flags]
    public enum DataConsumerActions
    {
        DragEnter = 1,
        DragOver = 2,
        Drop = 4,
        DragLeave = 8,
        None = 0,
        /// <summary>
        /// AllowDropMask is the OR of all four flags, 1|2|4|8 = 15. ANDing an actions value with it
        /// is nonzero whenever at least one handler is requested.
        /// </summary>
        AllowDropMask = DragEnter | DragOver | Drop | DragLeave
    }

    public interface IDataConsumer
    {
        DataConsumerActions DataConsumerActions { get; }

        void DropTarget_DragEnter(object sender, DragEventArgs e);
        void DropTarget_DragOver(object sender, DragEventArgs e);
        void DropTarget_Drop(object sender, DragEventArgs e);
        void DropTarget_DragLeave(object sender, DragEventArgs e);
    }
}
