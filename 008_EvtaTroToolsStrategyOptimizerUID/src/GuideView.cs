/*
 * Tool window that shows a guide for an option strategy, with a picture at the top and a stacked
 * list of GuideTextItem blocks in a one-column table below it. The constructor applies the style
 * and builds a GuideViewModel from the parent view model, the strategy and the language service,
 * then subscribes to that model's PropertyChanged. The content is built on Load and rebuilt
 * whenever the model reports a "Strategy" change. Closing the form forwards to the model's
 * OnClosed.
 */
namespace EvtaTro.Tools.StrategyOptimizer.UI.DevEx.Controls
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    using DevExpress.XtraEditors;
    using DevExpress.XtraEditors.Controls;

    using EvtaTro.Tools.Common.Services.Language;
    using EvtaTro.Tools.Common.Services.Style.Data;
    using EvtaTro.Tools.Common.UI.DevEx.Helpers;
    using EvtaTro.Tools.StrategyOptimizer.View.Data;
    using EvtaTro.Tools.StrategyOptimizer.View.Data.Guide;
    using EvtaTro.Tools.StrategyOptimizer.View.ViewModel;

    public class GuideView : XtraForm
    {
        private GuideViewModel m_GuideViewModel;

        private readonly ILanguageService m_LanguageService;
        private readonly CommonStyle m_CommonStyle;

        private IContainer components;
        private PictureEdit picture;
        private TableLayoutPanel tableLayout;

        private readonly Font SiteTextFont = new Font("Tahoma", 8.25f, FontStyle.Italic);
        private readonly Size SiteTextSize = new Size(254, 40);

        public GuideView(StrategyOptimizerViewModel parentViewModel, StrategyData strategy, ILanguageService languageService, CommonStyle commonStyle)
        {
            InitializeComponent();
            m_LanguageService = languageService;
            m_CommonStyle = commonStyle;

            // No text items exist yet at this point, so this call only colors the form and the
            // picture.
            ResetStyle(commonStyle);

            m_GuideViewModel = new GuideViewModel
                                   {
                                       LanguageService = languageService,
                                       Strategy = strategy,
                                       ParentViewModel = parentViewModel
                                   };

            // Attach event
            m_GuideViewModel.PropertyChanged += m_GuideViewModel_PropertyChanged;
        }

        private void m_GuideViewModel_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // Only a "Strategy" change rebuilds the content; other property names are ignored.
            if (e.PropertyName == "Strategy")
            {
                // In case of change strateg
                LoadGuide();
            }
        }

        public GuideViewModel GuideViewModel
        {
            get
            {
                return m_GuideViewModel;
            }

            set
            {
                // Assigning a new model here leaves the PropertyChanged subscription on the model
                // created in the constructor.
                m_GuideViewModel = value;
            }
        }

        private void GuidView_Load(object sender, EventArgs e)
        {
            LoadGuide();
        }

        /// <summary>
        /// Rebuilds the text blocks, the picture and the caption from the current view model. It
        /// runs both on Load and on each Strategy change.
        /// </summary>
        private void LoadGuide()
        {
            AddGuideTextItems();
            AddPicture();

            // Set the guide form caption
            SetGuideCaption();
        }

        private void SetGuideCaption()
        {
            // The localized title string and the strategy's value are joined with no separator
            // added here.
            Text = m_LanguageService.GetString("label.option.strategy.guide.dash.dash.titlecase") + m_GuideViewModel.Strategy.GetValue();   
        }

        private void AddPicture()
        {
            picture.EditValue = m_GuideViewModel.Data.Picture;
        }

        private void AddGuideTextItems()
        {
            SuspendLayout();

            // Clearing first keeps a rebuild from appending blocks after those of the previous
            // strategy.
            tableLayout.Controls.Clear();

            foreach (GuideBlock block in m_GuideViewModel.Blocks)
            {
                // Only Text that is exactly string.Empty is skipped; a null Text does not match
                // and still produces an item.
                if (block.Text != string.Empty)
                {
                    // Items are styled with the style stored at construction, not with a style
                    // passed to a later ResetStyle call.
                    var item = new GuideTextItem(block.Caption, block.Text, m_CommonStyle);
                    tableLayout.Controls.Add(item);
                }
            }

            // Layout stays suspended while items are added, so the auto-sized table and form are
            // laid out in a single pass here.
            ResumeLayout(false);
            PerformLayout();
        }

        internal void ResetStyle(CommonStyle commonStyle)
        {
            var windowStyle = commonStyle.styles.window.GetWindowStyle();
            ForeColor = windowStyle.textBoxFont.foreColor.ToColor();
            BackColor = windowStyle.textBoxReadOnlyBackColor.ToColor();

            picture.BackColor = windowStyle.textBoxReadOnlyBackColor.ToColor();

            // Only GuideTextItem children are restyled; any other control in the table keeps its
            // colors.
            foreach (var cntrl in tableLayout.Controls)
            {
                var item = cntrl as GuideTextItem;
                if (item != null)
                {
                    item.ResetStyle(commonStyle);
                }
            }
        }

        public void GuideView_Closed(object sender, EventArgs e)
        {
            m_GuideViewModel.OnClosed();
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
            this.picture = new PictureEdit();
            this.tableLayout = new TableLayoutPanel();
            ((ISupportInitialize)this.picture.Properties).BeginInit();
            this.SuspendLayout();

            // picture
            this.picture.Location = new Point(12, 12);
            this.picture.Name = "picture";
            this.picture.Properties.PictureStoreMode = PictureStoreMode.Image;
            this.picture.Properties.ReadOnly = true;
            this.picture.Properties.ShowMenu = false;
            this.picture.Properties.SizeMode = PictureSizeMode.Squeeze;
            this.picture.Size = new Size(254, 194);
            this.picture.TabIndex = 0;

            // tableLayout
            this.tableLayout.AutoSize = true;
            this.tableLayout.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.tableLayout.ColumnCount = 1;
            this.tableLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
            this.tableLayout.Location = new Point(12, 212);
            this.tableLayout.Name = "tableLayout";
            this.tableLayout.RowCount = 1;
            this.tableLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
            this.tableLayout.Size = new Size(0, 0);
            this.tableLayout.TabIndex = 1;

            // GuideView
            this.Appearance.BackColor = Color.White;
            this.Appearance.Options.UseBackColor = true;
            this.AutoScaleDimensions = new SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.AutoSize = true;
            this.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.ClientSize = new Size(277, 220);
            this.Controls.Add(this.tableLayout);
            this.Controls.Add(this.picture);
            this.DoubleBuffered = true;
            this.FormBorderStyle = FormBorderStyle.FixedToolWindow;
            this.Name = "GuideView";
            this.Text = "Option Strategy Guid";
            this.Load += new EventHandler(this.GuidView_Load);
            this.Closed += new EventHandler(this.GuideView_Closed);
            ((ISupportInitialize)this.picture.Properties).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
