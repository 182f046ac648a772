/*
 * Shows one captioned, read-only block of text: a bold header label above a borderless,
 * non-focusable memo with no scroll bars. The constructor fills in both texts, sizes the memo to
 * fit its content, and then applies colors from the shared window style. ResetStyle can be called
 * again later to recolor the label, the memo and the control background.
 */
namespace EvtaTro.Tools.StrategyOptimizer.UI.DevEx.Controls
{
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    using DevExpress.Utils.Drawing;
    using DevExpress.XtraEditors;
    using DevExpress.XtraEditors.Controls;
    using DevExpress.XtraEditors.Repository;
    using DevExpress.XtraEditors.ViewInfo;

    using EvtaTro.Tools.Common.Services.Style.Data;
    using EvtaTro.Tools.Common.UI.DevEx.Helpers;
    using EvtaTro.Tools.Common.Utilities.Extensions;

    public class GuideTextItem : UserControl
    {
        private IContainer components;
        private MemoEdit memText;
        private LabelControl lblHeader;

        public GuideTextItem(string header, string text, CommonStyle commonStyle)
        {
            InitializeComponent();
            lblHeader.Text = header;
            memText.Text = text;
            // Sizing has to follow the text assignment because the height is measured from the
            // memo's current content.
            ResizeMemoEdit();
            ResetStyle(commonStyle);
        }

        internal void ResetStyle(CommonStyle commonStyle)
        {
            var windowStyle = commonStyle.styles.window.GetWindowStyle();

            BackColor = windowStyle.textBoxReadOnlyBackColor.ToColor();

            lblHeader.Appearance.ForeColor = windowStyle.textBoxFont.foreColor.ToColor();
            lblHeader.Appearance.BackColor = windowStyle.textBoxReadOnlyBackColor.ToColor();

            memText.Properties.AppearanceReadOnly.ForeColor = windowStyle.textBoxFont.foreColor.ToColor();
            memText.Properties.AppearanceReadOnly.BackColor = windowStyle.textBoxReadOnlyBackColor.ToColor();
        }

        private void ResizeMemoEdit()
        {
            // Measures the wrapped text height at the mask box's current width. The border painter
            // then turns that client height into full editor bounds, so the memo shows all lines
            // without needing scroll bars.
            var viewInfo = (MemoEditViewInfo)memText.GetViewInfo();

            // Calculation view height.
            var graphicsCache = new GraphicsCache(memText.CreateGraphics());
            var viewHeight = viewInfo.CalcHeight(graphicsCache, viewInfo.MaskBoxRect.Width);

            // Calculation of edit rectangle.
            var objectInfoArgs = new ObjectInfoArgs { Bounds = new Rectangle(0, 0, viewInfo.ClientRect.Width, viewHeight) };
            var editRect = viewInfo.BorderPainter.CalcBoundsByClientRectangle(objectInfoArgs);
            // The cache wraps a Graphics created just for this measurement, so it is released once
            // the bounds are known.
            graphicsCache.Dispose();

            // If the calculated height and the current memo height matches it does not need to sleep the resizing.
            if (editRect.Height != memText.Height)
            {
                memText.Height = editRect.Height;
            }

            // This runs after the height was measured at the narrower width, and it adds 10 on
            // every call.
            memText.Width += 10;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.memText = new MemoEdit();
            this.lblHeader = new LabelControl();
            ((ISupportInitialize)this.memText.Properties).BeginInit();
            this.SuspendLayout();

            // memText
            this.memText.EditValue = "";
            this.memText.Location = new Point(3, 23);
            this.memText.Margin = new Padding(0);
            this.memText.Name = "memText";
            this.memText.Properties.AccessibleRole = AccessibleRole.None;
            this.memText.Properties.AllowFocused = false;
            this.memText.Properties.Appearance.BackColor = Color.White;
            this.memText.Properties.Appearance.Options.UseBackColor = true;
            this.memText.Properties.AppearanceReadOnly.BackColor = Color.White;
            this.memText.Properties.AppearanceReadOnly.ForeColor = Color.Black;
            this.memText.Properties.AppearanceReadOnly.Options.UseBackColor = true;
            this.memText.Properties.AppearanceReadOnly.Options.UseForeColor = true;
            this.memText.Properties.BorderStyle = BorderStyles.NoBorder;
            this.memText.Properties.ReadOnly = true;
            this.memText.Properties.ScrollBars = ScrollBars.None;
            this.memText.Size = new Size(252, 43);
            this.memText.TabIndex = 4;
            this.memText.TabStop = false;

            // lblHeader
            this.lblHeader.Appearance.Font = new Font("Tahoma", 8.25f, FontStyle.Bold);
            this.lblHeader.Appearance.Options.UseFont = true;
            this.lblHeader.AutoSizeMode = LabelAutoSizeMode.Vertical;
            this.lblHeader.Location = new Point(3, 3);
            this.lblHeader.Name = "lblHeader";
            this.lblHeader.Size = new Size(251, 13);
            this.lblHeader.TabIndex = 3;
            this.lblHeader.Text = "lblStrategyViewHeader";

            // GuideTextItem
            this.AutoScaleDimensions = new SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.AutoSize = true;
            this.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.BackColor = Color.White;
            this.Controls.Add(this.memText);
            this.Controls.Add(this.lblHeader);
            this.Name = "GuideTextItem";
            this.Size = new Size(257, 66);
            ((ISupportInitialize)this.memText.Properties).EndInit();
            this.ResumeLayout(false);
        }
    }
}
