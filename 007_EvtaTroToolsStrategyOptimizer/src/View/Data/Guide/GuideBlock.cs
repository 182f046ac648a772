using System.Drawing;

namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide
{
    public class GuideBlock
    {
        public GuideBlock(string caption, string text)
        {
            Caption = caption;
            Text = text;
        }

        public string Caption { get; }

        public string Text { get; }
    }

    public class GuideData
    {
        public GuideData(Image picture)
        {
            Picture = picture;
        }

        public Image Picture { get; }
    }
}
