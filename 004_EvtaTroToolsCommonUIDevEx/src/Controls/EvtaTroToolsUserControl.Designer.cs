using System;
using System.Drawing;
using System.Windows.Forms;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    partial class EvtaTroToolsUserControl
    {
        /// <summary>
        /// The busy indicator in the top right corner, shown while the tool works.
        /// </summary>
        protected readonly WaitingControl WaitControl = new WaitingControl { Anchor = AnchorStyles.Top | AnchorStyles.Right, Visible = false };

        /// <summary>
        /// The style section the tool reads from the style service; a tool with its own section
        /// names its class.
        /// </summary>
        protected virtual Type StyleType
        {
            get { return typeof(CommonStyle); }
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            if (WaitControl.Parent == null && !WaitControl.IsDisposed)
            {
                WaitControl.Location = new Point(ClientSize.Width - WaitControl.Width - 4, 4);
                Controls.Add(WaitControl);
                WaitControl.BringToFront();
            }
        }
    }
}
