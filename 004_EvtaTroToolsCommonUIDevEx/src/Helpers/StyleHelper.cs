using System;
using System.Drawing;
using DevExpress.Utils.Drawing;
using DevExpress.XtraCharts;
using DevExpress.XtraEditors;
using DevExpress.XtraGrid;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.Services.Style;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers;
using XmlFont = EvtaTro.Tools.Common.Services.Style.Data.XmlFont;
using Control = System.Windows.Forms.Control;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
    /// <summary>
    /// Helper class for applying styles to DevEx controls.
    /// </summary>
    public class StyleHelper
    {
        private readonly IStyleService m_StyleService;
        private readonly CommonStyle m_CommonStyle;
        private readonly ToolsCommonStyle m_ToolsCommonDevExStyle;
        private readonly Services.Style.Data.ToolsCommonStyle m_ToolsCommonStyle;

        private readonly bool m_CommonStyleCreated;

        private readonly StylerFactory m_StylerFactory;

        #region Constructor

        /// <summary>
        /// Initializes a new instance of <see cref="StyleHelper"/>.
        /// </summary>
        /// <param name="styleService">The style service to use.</param>
        public StyleHelper(IStyleService styleService)
        {
            m_StyleService = styleService;

            try
            {
                // Any exception from the style service or the font patch is logged and swallowed,
                // so the helper is still built; m_CommonStyleCreated then stays false and every
                // ApplyStyles call does nothing.
                m_CommonStyle = m_StyleService.CreateStyle<CommonStyle>();
                m_ToolsCommonDevExStyle = m_StyleService.CreateStyle<ToolsCommonStyle>();
                m_ToolsCommonStyle = m_StyleService.CreateStyle<Services.Style.Data.ToolsCommonStyle>();

                // The grid fonts are capped before the styler factory receives the style objects,
                // so every styler sees the capped sizes.
                ApplyCommonStyleFontPatch();

                m_StylerFactory = new StylerFactory(m_CommonStyle, m_ToolsCommonStyle, m_ToolsCommonDevExStyle, this);

                // Set last, so it is true only when every style and the factory were created
                // without an exception.
                m_CommonStyleCreated = true;
            }
            catch (Exception e)
            {
                LoggingService.Instance.Log(e);
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the common style.
        /// </summary>
        public CommonStyle CommonStyle
        {
            get
            {
                return m_CommonStyle;
            }
        }

        #endregion
        #region Public Methods

        /// <summary>
        /// Applies the style to the user control.
        /// </summary>
        /// <param name="control">The control to style.</param>
        public void ApplyStyles(XtraUserControl control)
        {
            // Returns without touching the control when construction failed or the theme is
            // switched off through applyStyles.
            if (!CanApplyStyles())
            {
                return;
            }

            // This is a static setting, so it affects every control painted afterwards, not only
            // this user control.
            BackgroundPaintHelper.DefaultDisabledColor = m_ToolsCommonDevExStyle.defaultDisabledColor.ToCLRColor();

            // The window style goes on the container first, then each child is styled on its own.
            ApplyWindowStyle(control);
            ApplyControlStyles(control.Controls);
        }

        /// <summary>
        /// Applies the style to the <paramref name="chartControl"/>.
        /// </summary>
        /// <param name="chartControl">The chart control.</param>
        public void ApplyStyleToChart(ChartControl chartControl)
        {
            // Unlike the ApplyStyles overloads, this does not consult CanApplyStyles, so
            // applyStyles does not stop the chart style from being applied.
            if (!m_CommonStyleCreated)
            {
                return;
            }

            m_StylerFactory.CreateStyler(chartControl).ApplyStyle(chartControl);
        }

        /// <summary>
        /// Applies the style to the form.
        /// </summary>
        /// <param name="form">The form to style.</param>
        public void ApplyStyles(XtraForm form)
        {
            // Same guard as the user control overload; the form overload does not set the default
            // disabled colour.
            if (!CanApplyStyles())
            {
                return;
            }

            ApplyWindowStyle(form);
            ApplyControlStyles(form.Controls);
        }
        #endregion

        #region Private Methods

        private void ApplyWindowStyle(Control control)
        {
            control.BackColor = m_CommonStyle.styles.window.backColor.ToCLRColor();
            control.Font = m_CommonStyle.styles.window.font.ToCLRFont();
            control.ForeColor = m_CommonStyle.styles.window.font.foreColor.ToCLRColor();
        }

        /// <summary>
        /// Walks the whole control tree depth-first, styling each control before its children, so a
        /// child's own styler runs after its container's.
        /// </summary>
        private void ApplyControlStyles(Control.ControlCollection controls)
        {
            foreach (Control controlContainer in controls)
            {
                ApplyStyleToControl(controlContainer);
                // this is used for control containers, such as group or panel controls.
                // The nested control need to have the same style applied.
                ApplyControlStyles(controlContainer.Controls);
            }
        }

        /// <summary>
        /// Apply style to a single control.
        /// </summary>
        /// <param name="control">The control to style.</param>
        internal void ApplyStyleToControl(Control control)
        {
            // The factory picks a styler by control type; the shown Styler base ignores controls
            // that are not of its type.
            m_StylerFactory.CreateStyler(control).ApplyStyle(control);
        }

        /// <summary>
        /// Limits the grid fonts of the common style to the maximum font size in points.
        /// </summary>
        private void ApplyCommonStyleFontPatch()
        {
            ApplyCommonStyleFontPatch(m_CommonStyle.styles.grid.fontHeader);
            ApplyCommonStyleFontPatch(m_CommonStyle.styles.grid.fontRow);
        }

        /// <summary>
        /// The size is compared in points whatever unit the font uses, so the unit is forced to
        /// points when capping. For example, a 20 px font at 96 DPI is 15 pt; with a cap of 12 it
        /// becomes size 12 in points.
        /// </summary>
        private void ApplyCommonStyleFontPatch(XmlFont font)
        {
            // Fonts at or under the cap are left with their own size and unit.
            if (font.ToCLRFont().SizeInPoints > m_ToolsCommonStyle.maxFontSizeInPoints)
            {
                font.size = m_ToolsCommonStyle.maxFontSizeInPoints;
                font.graphicsUnit = GraphicsUnit.Point;
            }
        }

        /// <summary>
        /// False when construction failed; otherwise follows the applyStyles setting.
        /// </summary>
        private bool CanApplyStyles()
        {
            if (!m_CommonStyleCreated)
            {
                return false;
            }

            return m_ToolsCommonDevExStyle.applyStyles;
        }

        #endregion
    }
}
