using System;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    /// <summary>
    /// Base styler for a <see cref="Control"/>.
    /// </summary>
    /// <typeparam name="T">The affected control type.</typeparam>
    internal abstract class Styler<T> : IStyler
    {
        /// <summary>
        /// Each controller is created lazily on first use and then reused by every control this
        /// styler instance styles.
        /// </summary>
        private StyleController m_MainStyleController;
        private StyleController m_BasicStyleController;
        private StyleController m_EditorStyleController;
        private StyleController m_EditorNoBorderStyleController;

        #region Properties

        /// <summary>
        /// Gets or sets the parent style helper for the DevEx STYLERS
        /// </summary>
        public StyleHelper ParentStyleHelper { get; private set; }

        /// <summary>
        /// Gets or sets the common style.
        /// </summary>
        public CommonStyle CommonStyle { protected get; set; }

        /// <summary>
        /// Gets or sets the tools common style.
        /// </summary>
        public ToolsCommonStyle ToolsCommonDevExStyle { protected get; set; }

        /// <summary>
        /// Gets or sets the tools common style.
        /// </summary>
        public Services.Style.Data.ToolsCommonStyle ToolsCommonStyle { protected get; set; }

        /// <see cref="IStyler.ControlType" />
        public Type ControlType
        {
            get
            {
                return typeof(T);
            }
        }
        /// <see cref="IStyler.ParentStyleHelper" />
        StyleHelper IStyler.ParentStyleHelper
        {
            set
            {
                ParentStyleHelper = value;
            }
        }
        #endregion

        #region Implemented abstract members of Styler
        /// <summary>
        /// Applies the style to a control.
        /// </summary>
        /// <param name="control">The control that receives the style.</param>
        /// <see cref="IStyler.ApplyStyle" />
        public void ApplyStyle(object control)
        {
            // Objects of another type are ignored silently, so passing the wrong control does
            // nothing.
            if (control is T tControl)
            {
                ApplyStyleCore(tControl);
            }
        }

        /// <summary>
        /// Applies the style to a control.
        /// </summary>
        /// <param name="control">The control that receives the style.</param>
        /// <see cref="IStyler.ApplyStyle" />
        protected abstract void ApplyStyleCore(T control);

        #endregion

        #region Protected block

        /// <summary>
        /// Gets the instance of the main StyleController to be shared by all controls.
        /// </summary>
        protected StyleController MainStyleController
        {
            get
            {
                // Built once from the style values at first access; later changes to CommonStyle
                // are not picked up by this controller.
                if (m_MainStyleController == null)
                {
                    m_MainStyleController = CreateMainStyleController();
                }

                return m_MainStyleController;
            }
        }

        /// <summary>
        /// Gets the instance of the BasicStyleController to be shared by all controls.
        /// </summary>
        protected StyleController BasicStyleController
        {
            get
            {
                if (m_BasicStyleController == null)
                {
                    m_BasicStyleController = CreateBasicStyleController();
                }

                return m_BasicStyleController;
            }
        }

        /// <summary>
        /// Gets the instance of the EditorStyleController to be shared by all editor controls.
        /// </summary>
        protected StyleController EditorStyleController
        {
            get
            {
                if (m_EditorStyleController == null)
                {
                    m_EditorStyleController = CreateEditorStyleController(true);
                }

                return m_EditorStyleController;
            }
        }

        /// <summary>
        /// Gets the instance of the EditorStyleController with no border to be shared by all editor controls.
        /// </summary>
        protected StyleController EditorNoBorderStyleController
        {
            get
            {
                if (m_EditorNoBorderStyleController == null)
                {
                    m_EditorNoBorderStyleController = CreateEditorStyleController(false);
                }

                return m_EditorNoBorderStyleController;
            }
        }

        /// <summary>
        /// Sets the look and feel style to the control.
        /// </summary>
        /// <param name="supportLookAndFeel">The control to set the look and feel of.</param>
        /// <param name="useWindowsXPTheme">Whether or not to use the Windows XP theme.</param>
        protected void SetLookAndFeel(ISupportLookAndFeel supportLookAndFeel, bool useWindowsXPTheme)
        {
            // The choice of default look and feel and the style come from the tools settings; only
            // the XP-theme flag varies by control type.
            supportLookAndFeel.LookAndFeel.UseDefaultLookAndFeel = ToolsCommonDevExStyle.useDefaultLookAndFeel;
            supportLookAndFeel.LookAndFeel.UseWindowsXPTheme = useWindowsXPTheme;
            supportLookAndFeel.LookAndFeel.Style = ToolsCommonDevExStyle.lookAndFeelStyle;
        }

        /// <summary>
        /// Applies the style to any <see cref="AppearanceObject"/>.
        /// </summary>
        /// <param name="appearance">The common window style.</param>
        protected void ApplyStyleToAppearance(AppearanceObject appearance)
        {
            // Font is assigned without setting Options.UseFont, unlike the back and fore colours.
            appearance.BackColor = CommonStyle.styles.window.backColor.ToCLRColor();
            appearance.Options.UseBackColor = true;
            appearance.Font = CommonStyle.styles.window.font.ToCLRFont();
            appearance.ForeColor = CommonStyle.styles.window.font.foreColor.ToCLRColor();
            appearance.Options.UseForeColor = true;
        }

        #endregion

        #region Private Methods

        private StyleController CreateMainStyleController()
        {
            var styleController = new StyleController();
            ApplyStyleToAppearance(styleController.Appearance);
            return styleController;
        }

        private StyleController CreateBasicStyleController()
        {
            var styleController = new StyleController();
            // Only font and fore colour are set, so controls using this controller keep their own
            // back colour.
            styleController.Appearance.Options.UseFont = true;
            styleController.Appearance.Font = CommonStyle.styles.window.font.ToCLRFont();
            styleController.Appearance.ForeColor = CommonStyle.styles.window.font.foreColor.ToCLRColor();
            styleController.AppearanceDropDown.Options.UseFont = true;
            styleController.AppearanceDropDown.Font = CommonStyle.styles.window.font.ToCLRFont();
            styleController.AppearanceDropDown.ForeColor = CommonStyle.styles.window.font.foreColor.ToCLRColor();

            return styleController;
        }

        /// <summary>
        /// colorBorder set to false leaves BorderColor untouched; this is the variant used for
        /// disabled memo edits.
        /// </summary>
        private StyleController CreateEditorStyleController(bool colorBorder)
        {
            var styleController = new StyleController();

            styleController.Appearance.Options.UseFont = true;
            styleController.Appearance.Font = CommonStyle.styles.window.textBoxFont.ToCLRFont();
            styleController.Appearance.ForeColor = CommonStyle.styles.window.textBoxFont.foreColor.ToCLRColor();
            styleController.Appearance.BackColor = CommonStyle.styles.window.textBoxBackColor.ToCLRColor();
            if (colorBorder)
            {
                styleController.Appearance.BorderColor = CommonStyle.styles.window.controlBorderColor.ToCLRColor();
            }

            styleController.AppearanceDropDown.Options.UseFont = true;
            styleController.AppearanceDropDown.Font = CommonStyle.styles.window.textBoxFont.ToCLRFont();
            styleController.AppearanceDropDown.ForeColor = CommonStyle.styles.window.textBoxFont.foreColor.ToCLRColor();
            styleController.AppearanceDropDown.BackColor = CommonStyle.styles.window.textBoxBackColor.ToCLRColor();

            // Read-only and disabled editors share the read-only back colour but keep the normal
            // text colour.
            styleController.AppearanceReadOnly.Options.UseFont = true;
            styleController.AppearanceReadOnly.Font = CommonStyle.styles.window.textBoxFont.ToCLRFont();
            styleController.AppearanceReadOnly.ForeColor = CommonStyle.styles.window.textBoxFont.foreColor.ToCLRColor();
            styleController.AppearanceReadOnly.BackColor = CommonStyle.styles.window.textBoxReadOnlyBackColor.ToCLRColor();

            styleController.AppearanceDisabled.Font = CommonStyle.styles.window.textBoxFont.ToCLRFont();
            styleController.AppearanceDisabled.ForeColor = CommonStyle.styles.window.textBoxFont.foreColor.ToCLRColor();
            styleController.AppearanceDisabled.BackColor = CommonStyle.styles.window.textBoxReadOnlyBackColor.ToCLRColor();

            return styleController;
        }

        #endregion
    }
}
