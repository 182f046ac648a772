using System;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Style;

namespace EvtaTro.Tools.Common.Interfaces
{
    /// <summary>
    /// A tool that the host program shows in its tools window.
    /// </summary>
    public interface IEvtaTroToolsUserControl
    {
        event EventHandler Loaded;

        IEvtaTroTraderService EvtaTroTraderService { set; }

        ILanguageService LanguageService { get; }

        IStyleService StyleService { set; }

        void HideContents();

        void ShowContents();

        void OnBeforeClose();
    }
}
