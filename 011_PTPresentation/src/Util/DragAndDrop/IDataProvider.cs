/*
 * Defines the drag-source side of drag and drop. An implementer decides whether a container and
 * object may start a drag, and it keeps the source objects, start position and adorner. It fills a
 * DataObject and receives the WPF QueryContinueDrag and GiveFeedback events. A final call passes
 * the resulting effects. DataProviderActions flags select which of those callbacks are wanted.
 */
using System;
using System.Windows;

namespace PTPresentation.Util.DragAndDrop
{
    [Flags]
    public enum DataProviderActions
    {
        QueryContinueDrag = 1,
        GiveFeedback = 2,
        DoDragDrop_Done = 4,
        None = 0
    }

    public interface IDataProvider
    {
        void Init();

        // AddAdorner controls whether the adorner is used during this DragDrop session
        bool AddAdorner { get; }

        // NeedsCaptureMouse controls whether the mouse is captured during this DragDrop session
        bool NeedsCaptureMouse { get; }

        DragDropEffects AllowedEffects { get; }

        DataProviderActions DataProviderActions { get; }

        bool IsSupportedContainerAndObject(bool initFlag, object dragSourceContainer, object dragSourceObject, object dragOriginalSourceObject, Point location);

        DefaultAdorner DragAdorner { get; set; }
        Point StartPosition { get; set; }

        object SourceContainer { get; set; }
        object SourceObject { get; set; }
        object OriginalSourceObject { get; set; }

        /// <summary>
        /// Because the parameter is ref, the implementer may replace the DataObject instance
        /// itself, not only add formats to it.
        /// </summary>
        void SetData(ref DataObject data);

        void DragSource_QueryContinueDrag(object sender, QueryContinueDragEventArgs e);
        void DragSource_GiveFeedback(object sender, GiveFeedbackEventArgs e);
        void DoDragDrop_Done(DragDropEffects resultEffects);

        void Unparent();
    }
}
