using System;
using System.Drawing;
using System.Windows.Forms;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    /// <summary>
    /// Busy indicator: while animating it is shown and steps through the images of imgList every
    /// refreshRate milliseconds; without images it turns an arc.
    /// </summary>
    public class WaitingControl : Control
    {
        private readonly Timer m_Timer = new Timer { Interval = 100 };
        private int m_Frame;

        public WaitingControl()
        {
            SetStyle(ControlStyles.SupportsTransparentBackColor | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint, true);
            BackColor = Color.Transparent;
            Size = new Size(16, 16);
            m_Timer.Tick += (sender, e) =>
            {
                m_Frame++;
                Invalidate();
            };
        }

        public ImageList imgList { get; set; }

        /// <summary>
        /// Name of the form the indicator works for.
        /// </summary>
        public string OwningForm { get; set; }

        public int refreshRate
        {
            get { return m_Timer.Interval; }
            set { m_Timer.Interval = value; }
        }

        public void StartAnimation()
        {
            m_Frame = 0;
            Visible = true;
            m_Timer.Start();
        }

        public void StopAnimation()
        {
            m_Timer.Stop();
            Visible = false;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (!m_Timer.Enabled)
                return;

            if (imgList != null && imgList.Images.Count > 0)
            {
                e.Graphics.DrawImage(imgList.Images[m_Frame % imgList.Images.Count], ClientRectangle);
                return;
            }

            using (var pen = new Pen(ForeColor, 2))
            {
                e.Graphics.DrawArc(pen, 2, 2, Width - 5, Height - 5, m_Frame * 45 % 360, 270);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                m_Timer.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
