/*
 * Holds five date colors for the strategy optimizer view, stored as XML under the element name
 * that both XmlRoot and XmlElement give. Initialize and Reset use the same default for each color.
 */
using System.Drawing;
using System.Xml.Serialization;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.StrategyOptimizer.View;

[XmlRoot("tools.strategyOptimizer")]
public class StrategyOptimizerStyle : IStyle
{
    public XmlColor date1Color { get; set; }

    public XmlColor date3Color { get; set; }

    public XmlColor date5Color { get; set; }

    public XmlColor date7Color { get; set; }

    public XmlColor date9Color { get; set; }

    public string XmlElement
    {
        get { return "tools.strategyOptimizer"; }
    }

    public void Initialize()
    {
        // The null-coalescing keeps any color already loaded and sets a default only where one is
        // missing.
        date1Color = date1Color ?? new XmlColor(Color.Red);
        date3Color = date3Color ?? new XmlColor(Color.Blue);
        date5Color = date5Color ?? new XmlColor(Color.Pink);
        date7Color = date7Color ?? new XmlColor(Color.Gray);
        date9Color = date9Color ?? new XmlColor(Color.Green);
    }

    public void Reset()
    {
        Initialize();

        // Unlike Initialize, these assignments do not check for null, so every color goes back to
        // its default.
        date1Color = new XmlColor(Color.Red);
        date3Color = new XmlColor(Color.Blue);
        date5Color = new XmlColor(Color.Pink);
        date7Color = new XmlColor(Color.Gray);
        date9Color = new XmlColor(Color.Green);
    }
}
