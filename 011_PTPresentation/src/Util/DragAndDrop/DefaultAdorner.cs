using System.Windows;
using System.Windows.Documents;
using System.Windows.Media;

namespace PTPresentation.Util.DragAndDrop
{
    /// <summary>
    /// Shows a faded copy of the dragged element over it during a drag.
    /// </summary>
    public class DefaultAdorner : Adorner
    {
        public DefaultAdorner(UIElement adornedElement)
            : base(adornedElement)
        {
            this.IsHitTestVisible = false;
        }

        protected override void OnRender(DrawingContext drawingContext)
        {
            drawingContext.DrawRectangle(new VisualBrush(this.AdornedElement) { Opacity = 0.5 }, null, new Rect(this.AdornedElement.RenderSize));
        }
    }
}
