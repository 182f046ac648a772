using System;
using System.Linq;
using System.Collections.Generic;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    class StylerFactory
    {
        private readonly IList<IStyler> m_Stylers = new List<IStyler>();
        private readonly IStyler m_DefaultStyler;

        private readonly CommonStyle m_CommonStyle;
        private readonly ToolsCommonStyle m_ToolsCommonDevExStyle;
        private readonly Services.Style.Data.ToolsCommonStyle m_ToolsCommonStyle;
        private readonly StyleHelper m_styleHelper;

        public StylerFactory(CommonStyle commonStyle, Services.Style.Data.ToolsCommonStyle toolsCommonStyle, ToolsCommonStyle toolsCommonDevExStyle, StyleHelper styleHelper)
        {
            m_CommonStyle = commonStyle;
            m_ToolsCommonStyle = toolsCommonStyle;
            m_ToolsCommonDevExStyle = toolsCommonDevExStyle;
            m_styleHelper = styleHelper;

            RegisterStyler<LabelStyler>();
            RegisterStyler<GroupStyler>();
            RegisterStyler<PanelStyler>();
            RegisterStyler<GridStyler>();
            RegisterStyler<RadioStyler>();
            RegisterStyler<TabStyler>();
            RegisterStyler<ChartStyler>();
            RegisterStyler<ButtonStyler>();
            RegisterStyler<CheckStyler>();
            RegisterStyler<TextEditStyler>();
            RegisterStyler<ListBoxStyler>();
            RegisterStyler<HScrollBarStyler>();
            RegisterStyler<HCrkScrollBarStyler>();
            RegisterStyler<VScrollBarStyler>();
            RegisterStyler<VCrkScrollBarStyler>();
            //Keep this one last so it's the one that gets hooked up as the default adapter.
            m_DefaultStyler = new DefaultStyler();
            RegisterStyler(m_DefaultStyler);
        }

        private void RegisterStyler(IStyler styler)
        {
            styler.ParentStyleHelper = m_styleHelper;
            styler.CommonStyle = m_CommonStyle;
            styler.ToolsCommonDevExStyle = m_ToolsCommonDevExStyle;
            styler.ToolsCommonStyle = m_ToolsCommonStyle;
            m_Stylers.Add(styler);
        }

        private void RegisterStyler<TStyler>() where TStyler : IStyler
        {
            TStyler styler = (TStyler)Activator.CreateInstance(typeof(TStyler));
            RegisterStyler(styler);
        }

        public IStyler CreateStyler(object o)
        {
            IStyler styler = m_Stylers.Where(s => s.ControlType.IsInstanceOfType(o)).FirstOrDefault();
            return styler ?? m_DefaultStyler;
        }
    }
}
