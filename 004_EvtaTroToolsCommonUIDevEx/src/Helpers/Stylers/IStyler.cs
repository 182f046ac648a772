using System;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    /// <summary>
    /// Interfejs IStyler
    /// </summary>
    internal interface IStyler
    {
        /// <summary>
        /// Właściwość CommonStyle
        /// </summary>
        CommonStyle CommonStyle { set; }

        /// <summary>
        /// Właściwość ToolsCommonDevExStyle
        /// </summary>
        ToolsCommonStyle ToolsCommonDevExStyle { set; }

        /// <summary>
        /// Właściwość ToolsCommonStyle
        /// </summary>
        EvtaTro.Tools.Common.Services.Style.Data.ToolsCommonStyle ToolsCommonStyle { set; }

        /// <summary>
        /// Właściwość ControlType
        /// </summary>
        Type ControlType { get; }

        /// <summary>
        /// Właściwość ParentStyleHelper
        /// </summary>
        StyleHelper ParentStyleHelper { set; }

        /// <summary>
        /// Metoda ApplyStyle
        /// </summary>
        void ApplyStyle(object control);
    }
}
