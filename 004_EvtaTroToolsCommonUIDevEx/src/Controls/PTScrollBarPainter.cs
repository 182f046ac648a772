/*
 * Flat scroll bar painter that draws every part from an IScrollBarStyle. A nested thumb painter
 * fills the thumb with a color chosen by hover or press. DrawScrollArea then draws the track, the
 * arrow buttons and the arrow glyphs in that order, each step painting over the one before. The
 * constructor's style is passed to the thumb painter when the base creates it; the Style setter
 * later replaces the style in both places, and the owning scroll bars invalidate afterwards so the
 * new colors appear.
 */
using System.Drawing;
using System.Windows.Forms;
using EvtaTro.Tools.Common.Services.Style.Data;
using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.ViewInfo;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class PTScrollBarPainter : FlatScrollBarPainter
    {
        #region Inner types

        /// <summary>
        /// Fills the thumb bounds with one solid color and draws nothing else, no border or grip.
        /// </summary>
        private class PTScrollBarThumbPainter : FlatScrollBarThumbPainter
        {
            /// <summary>
            /// Settable from the outer painter so a style change reaches a thumb painter that
            /// already exists; readable only inside this class.
            /// </summary>
            public IScrollBarStyle Style { private get; set; }

            public PTScrollBarThumbPainter(IScrollBarStyle style)
            {
                Style = style;
            }

            protected override bool CanBePressed
            {
                get { return true; }
            }

            /// <summary>
            /// Argument types other than ScrollBarThumbInfoArgs draw nothing, and the base drawing
            /// is never called.
            /// </summary>
            public override void DrawObject(ObjectInfoArgs e)
            {
                ScrollBarThumbInfoArgs scrollBarThumbInfoArgs = e as ScrollBarThumbInfoArgs;
                if (scrollBarThumbInfoArgs != null)
                {
                    DrawThumb(scrollBarThumbInfoArgs);
                }
            }

            private void DrawThumb(ScrollBarThumbInfoArgs e)
            {
                // Starts from thumbColor. Hot switches to thumbHoverColor and Pressed to
                // thumbPressedColor; Normal, Disabled and any other state keep thumbColor.
                Color thumbColor = Style.thumbColor.ToColor();
                ObjectState state = e.State;
                
                switch (state)
                {
                    case ObjectState.Hot:
                        thumbColor = Style.thumbHoverColor.ToColor();
                        break;
                    case ObjectState.Pressed:
                        thumbColor = Style.thumbPressedColor.ToColor();
                        break;
                }
                
                using (Brush thumbBrush = new SolidBrush(thumbColor))
                {
                    e.Graphics.FillRectangle(thumbBrush, e.Bounds);
                }
            }
        }

        #endregion

        /// <summary>
        /// Write-only. It replaces the style used for the track, buttons and arrows, and also the
        /// thumb's style if the thumb painter exists and is the nested type. It does not repaint by
        /// itself.
        /// </summary>
        internal IScrollBarStyle Style
        {
            set 
            {
                m_style = value;

                PTScrollBarThumbPainter thumbPainter = base.ThumbPainter as PTScrollBarThumbPainter;
                if(thumbPainter != null)
                {
                    thumbPainter.Style = value;
                }
            }
        }

        private IScrollBarStyle m_style;
        /// <summary>
        /// One arrow painter is reused for both arrows, with fresh arguments for each call.
        /// </summary>
        private ScrollBarArrowPainter m_arrowPainter = new ScrollBarArrowPainter();

        public PTScrollBarPainter(IScrollBarStyle style)
        {
            m_style = style;
        }

        /// <summary>
        /// The thumb painter receives m_style as it stands at creation; later changes reach it only
        /// through the Style setter.
        /// </summary>
        protected override ObjectPainter CreateScrollBarThumbPainter()
        {
            return new PTScrollBarThumbPainter(m_style);
        }

        /// <summary>
        /// Normal and pressed areas are drawn the same way, and isInc is ignored. Each call
        /// repaints the whole track, both buttons and both arrows.
        /// </summary>
        protected override void DrawNormalScrollArea(ScrollBarInfoArgs e, Rectangle bounds, bool isInc)
        {
            DrawScrollArea(e, bounds);
        }

        protected override void DrawPressedScrollArea(ScrollBarInfoArgs e, Rectangle bounds, bool isInc)
        {
            DrawScrollArea(e, bounds);
        }

        /// <summary>
        /// A null style draws nothing. DrawChannel, DrawArrowButtons and DrawArrows read m_style
        /// without a check and depend on this guard.
        /// </summary>
        private void DrawScrollArea(ScrollBarInfoArgs e, Rectangle bounds)
        {
            if (m_style == null) return;
            using (Brush backgroundBrush = new SolidBrush(m_style.backColor.ToColor()))
            {
                e.Cache.Paint.FillRectangle(e.Graphics, backgroundBrush, bounds);
            }

            // Order matters here. The channel strips start at the bar's outer edges and overlap
            // the button areas, so the buttons and then the arrows must be drawn afterwards to
            // cover those parts.
            DrawChannel(e);

            DrawArrowButtons(e);

            DrawArrows(e);
        }

        /// <summary>
        /// Fills the strips on either side of the thumb with the track color. For a horizontal bar
        /// spanning X=0..100 with a thumb at X=30 and width 20, before is X=0 width 30 and after is
        /// X=50 width 50. The vertical case does the same along Y.
        /// </summary>
        private void DrawChannel(ScrollBarInfoArgs e)
        {
            Rectangle before = Rectangle.Empty;
            Rectangle after = Rectangle.Empty;
            
            switch (e.ScrollBar.ScrollBarType)
            {
                case ScrollBarType.Horizontal:
                    before = new Rectangle(e.Bounds.X
                        , e.Bounds.Y
                        , e.ThumbButtonBounds.X - e.Bounds.X
                        , e.ThumbButtonBounds.Height);
                    after = new Rectangle(e.ThumbButtonBounds.Right
                        , e.ThumbButtonBounds.Y
                        , e.Bounds.Right - e.ThumbButtonBounds.Right
                        , e.ThumbButtonBounds.Height);
                    break;
                case ScrollBarType.Vertical:
                    before = new Rectangle(e.Bounds.X
                        , e.Bounds.Y
                        , e.ThumbButtonBounds.Width
                        , e.ThumbButtonBounds.Y - e.Bounds.Y);
                    after = new Rectangle(e.ThumbButtonBounds.X
                        , e.ThumbButtonBounds.Bottom
                        , e.ThumbButtonBounds.Width
                        , e.Bounds.Bottom - e.ThumbButtonBounds.Bottom);
                    break;
            }
            
            using(Brush backgroundBrush = new SolidBrush(m_style.backColor.ToColor()))
            {
                // Both stay Empty for a bar type that is neither horizontal nor vertical, and are
                // then skipped.
                if (before != Rectangle.Empty)
                    e.Graphics.FillRectangle(backgroundBrush, before);
                if (after != Rectangle.Empty)
                    e.Graphics.FillRectangle(backgroundBrush, after);
            }
        }

        /// <summary>
        /// Picks one background per button. A disabled bar gives both buttons disabledBorderColor.
        /// Otherwise a hot or pressed state recolors only the button it names, and the other keeps
        /// arrowBackColor.
        /// </summary>
        private void DrawArrowButtons(ScrollBarInfoArgs e)
        {
            Color normal = m_style.arrowBackColor.ToColor();
            Color hover = m_style.arrowHoverBackColor.ToColor();
            Color pressed = m_style.arrowPressedBackColor.ToColor();
            Color disabled = m_style.disabledBorderColor.ToColor();

            Color backColorInc = normal;
            Color backColorDec = normal;

            if (e.State == ObjectState.Disabled)
            {
                backColorInc = disabled;
                backColorDec = disabled;
            }
            else switch (e.ScrollBarState)
            {
                case ScrollBarState.IncButtonHot:
                    backColorInc = hover;
                    break;
                case ScrollBarState.DecButtonHot:
                    backColorDec = hover;
                    break;
                case ScrollBarState.IncButtonPressed:
                    backColorInc = pressed;
                    break;
                case ScrollBarState.DecButtonPressed:
                    backColorDec = pressed;
                    break;
            }

            // The outline uses the same color as the fill. In GDI+, DrawRectangle reaches one
            // pixel further right and down than FillRectangle, so each button's color extends one
            // pixel past its bounds on those sides.
            using(Pen incPen = new Pen(backColorInc))
            {
                e.Graphics.DrawRectangle(incPen, e.IncButtonBounds);    
            }
            
            using(Pen decPen = new Pen(backColorDec))
            {
                e.Graphics.DrawRectangle(decPen, e.DecButtonBounds);
            }

            using (Brush incBrush = new SolidBrush(backColorInc))
            {
                e.Graphics.FillRectangle(incBrush, e.IncButtonBounds);
            }

            using (Brush decBrush = new SolidBrush(backColorDec))
            {
                e.Graphics.FillRectangle(decBrush, e.DecButtonBounds);
            }
        }

        /// <summary>
        /// Chooses a color and an ObjectState for each arrow the same way DrawArrowButtons chooses
        /// backgrounds, then draws both glyphs through the shared arrow painter.
        /// </summary>
        private void DrawArrows(ScrollBarInfoArgs e)
        {
            Color normal = m_style.arrowColor.ToColor();
            Color hover = m_style.arrowHoverColor.ToColor();
            Color pressed = m_style.arrowPressedColor.ToColor();
            Color disabled = m_style.arrowDisabledColor.ToColor();

            Color colorInc = normal;
            Color colorDec = normal;
            ObjectState incState = ObjectState.Normal;
            ObjectState decState = ObjectState.Normal;

            if (e.State == ObjectState.Disabled)
            {
                incState = e.State;
                decState = e.State;
                colorDec = disabled;
                colorInc = disabled;
            }
            else
            {
                switch (e.ScrollBarState)
                {
                    case ScrollBarState.IncButtonHot:
                        colorInc = hover;
                        incState = ObjectState.Hot;
                        break;
                    case ScrollBarState.DecButtonHot:
                        colorDec = hover;
                        decState = ObjectState.Hot;
                        break;
                    case ScrollBarState.IncButtonPressed:
                        colorInc = pressed;
                        incState = ObjectState.Pressed;
                        break;
                    case ScrollBarState.DecButtonPressed:
                        colorDec = pressed;
                        decState = ObjectState.Pressed;
                        break;
                }
            }

            // down holds the direction of the decrement arrow and up that of the increment arrow:
            // Left and Right for a horizontal bar, Up and Down for a vertical one.
            ScrollButton down = ScrollButton.Left;
            ScrollButton up = ScrollButton.Right;
            if (e.ScrollBar.ScrollBarType == ScrollBarType.Vertical)
            {
                down = ScrollButton.Up;
                up = ScrollButton.Down;
            }

            var scrollBarArrowArgs = new ScrollBarArrowArgs(e.Cache, e.DecButtonBounds, decState, down);
           
            // A disabled arrow receives its color as DisabledColor; every other state, Hot and
            // Pressed included, receives it as NormalColor.
            if(decState == ObjectState.Disabled)
            {
                scrollBarArrowArgs.DisabledColor = colorDec;
            }
            else
            {
                scrollBarArrowArgs.NormalColor = colorDec;
            }
           
            m_arrowPainter.DrawObject(scrollBarArrowArgs);
            
            // Same steps for the increment arrow, with its own bounds, state and color.
            scrollBarArrowArgs = new ScrollBarArrowArgs(e.Cache, e.IncButtonBounds, incState, up);
            
            if(incState == ObjectState.Disabled)
            {
                scrollBarArrowArgs.DisabledColor = colorInc;
            }
            else
            {
                scrollBarArrowArgs.NormalColor = colorInc;
            }
            
             m_arrowPainter.DrawObject(scrollBarArrowArgs);
        }
    }
}
