using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.Properties;
using EvtaTro.Tools.StrategyOptimizer.View.Data;
using EvtaTro.Tools.StrategyOptimizer.View.Data.Guide;

namespace EvtaTro.Tools.StrategyOptimizer.View.ViewModel
{
    /// <summary>
    /// The guide of a strategy: its picture and its text blocks (outlook, description, risk,
    /// reward, break-even) in the current language.
    /// </summary>
    public class GuideViewModel : INotifyPropertyChanged
    {
        private static readonly string[] Parts = { "outlook", "description", "risk", "reward", "breakeven" };
        private StrategyData m_Strategy;

        public event PropertyChangedEventHandler PropertyChanged;

        public ILanguageService LanguageService { get; set; }

        public StrategyOptimizerViewModel ParentViewModel { get; set; }

        public StrategyData Strategy
        {
            get { return m_Strategy; }
            set
            {
                m_Strategy = value;
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("Strategy"));
            }
        }

        public GuideData Data
        {
            get { return new GuideData((Image)Resources.ResourceManager.GetObject(Strategy.Value.ToString(), Resources.Culture)); }
        }

        public IEnumerable<GuideBlock> Blocks
        {
            get
            {
                string name = Strategy.Value.ToString().ToLowerInvariant();
                return Parts.Select(p => new GuideBlock(LanguageService.GetString("label.strategy.guide." + p), LanguageService.GetString("text.strategy." + name + "." + p))).ToList();
            }
        }

        public void OnClosed()
        {
            ParentViewModel.Guide = null;
        }
    }
}
