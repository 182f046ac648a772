/*
 * Holds the fill and font settings for an item in its unselected and its selected state, under the
 * radItem element. Initialize fills only the parts that are null, so values already loaded are
 * kept. Reset calls Initialize so that both state objects exist, then overwrites every setting
 * with the defaults. The two states share the font, gradient angle, colour count and first two
 * back colours. They differ in gradient style, gradient percentages and the last two back colours.
 */
namespace EvtaTro.Tools.Common.Services.Style.Data
{
    using System.Drawing;
    using System.Xml.Serialization;

    public class RadItemStyle : IStyle
    {
        public RadControlFillData unselectedStyle { get; set; }

        public RadControlFillData selectedStyle { get; set; }

        public string XmlElement
        {
            get { return "radItem"; }
        }

        public void Initialize()
        {
            if (unselectedStyle == null)
            {
                unselectedStyle = new RadControlFillData();
            }

            // Each check depends on the one before it: the font is reached only after
            // unselectedStyle exists, and its foreColor only after the font exists.
            if (unselectedStyle.font == null)
            {
                unselectedStyle.font =
                    new XmlFont("Arial", 8.25f, FontStyle.Regular, GraphicsUnit.Point);
            }

            if (unselectedStyle.font.foreColor == null)
            {
                unselectedStyle.font.foreColor = new XmlColor(SystemColors.ControlText);
            }

            // These settings can be null, so ?? keeps a loaded value and fills only missing ones.
            // For example, a loaded gradientAngle of 45 stays 45, while a missing one becomes 90.
            unselectedStyle.gradientStyle =
                unselectedStyle.gradientStyle ?? GradientStyles.Solid;
            unselectedStyle.gradientAngle = unselectedStyle.gradientAngle ?? 90.0d;
            unselectedStyle.numberOfColors = unselectedStyle.numberOfColors ?? 2;
            unselectedStyle.gradientPercentage = unselectedStyle.gradientPercentage ?? 0.5;
            unselectedStyle.gradientPercentage2 = unselectedStyle.gradientPercentage2 ?? 0.666;

            if (unselectedStyle.backColor == null)
            {
                unselectedStyle.backColor = new XmlColor(255, 224, 223, 227);
            }

            if (unselectedStyle.backColor2 == null)
            {
                unselectedStyle.backColor2 = new XmlColor(255, 249, 249, 249);
            }

            if (unselectedStyle.backColor3 == null)
            {
                unselectedStyle.backColor3 = new XmlColor(Color.Transparent);
            }

            if (unselectedStyle.backColor4 == null)
            {
                unselectedStyle.backColor4 = new XmlColor(Color.Transparent);
            }

            // The selected state is completed the same way, but with a Linear gradient,
            // percentages of 0.3 and 0.5, and WhiteSmoke plus a grey for the third and fourth back
            // colours.
            if (selectedStyle == null)
            {
                selectedStyle = new RadControlFillData();
            }

            if (selectedStyle.font == null)
            {
                selectedStyle.font = new XmlFont("Arial", 8.25f, FontStyle.Regular, GraphicsUnit.Point);
            }

            if (selectedStyle.font.foreColor == null)
            {
                selectedStyle.font.foreColor = new XmlColor(SystemColors.ControlText);
            }

            selectedStyle.gradientStyle = selectedStyle.gradientStyle ?? GradientStyles.Linear;
            selectedStyle.gradientAngle = selectedStyle.gradientAngle ?? 90.0d;
            selectedStyle.numberOfColors = selectedStyle.numberOfColors ?? 2;
            selectedStyle.gradientPercentage = selectedStyle.gradientPercentage ?? 0.3;
            selectedStyle.gradientPercentage2 = selectedStyle.gradientPercentage2 ?? 0.5;

            if (selectedStyle.backColor == null)
            {
                selectedStyle.backColor = new XmlColor(255, 224, 223, 227);
            }

            if (selectedStyle.backColor2 == null)
            {
                selectedStyle.backColor2 = new XmlColor(255, 249, 249, 249);
            }

            if (selectedStyle.backColor3 == null)
            {
                selectedStyle.backColor3 = new XmlColor(Color.WhiteSmoke);
            }

            if (selectedStyle.backColor4 == null)
            {
                selectedStyle.backColor4 = new XmlColor(255, 202, 202, 202);
            }
        }

        public void Reset()
        {
            // This call only ensures that both state objects exist before their members are
            // assigned. Every value it fills is overwritten below.
            Initialize();

            // From here on, loaded values are discarded: each setting gets a new object or value
            // equal to the default Initialize uses. The font constructor takes the fore colour
            // directly, so no separate foreColor step is needed.
            unselectedStyle.font = new XmlFont("Arial", 8.25f, FontStyle.Regular, GraphicsUnit.Point, SystemColors.ControlText);
            unselectedStyle.gradientStyle = GradientStyles.Solid;
            unselectedStyle.gradientAngle = 90;
            unselectedStyle.numberOfColors = 2;
            unselectedStyle.gradientPercentage = 0.5;
            unselectedStyle.gradientPercentage2 = 0.666;
            unselectedStyle.backColor = new XmlColor(255, 224, 223, 227);
            unselectedStyle.backColor2 = new XmlColor(255, 249, 249, 249);
            unselectedStyle.backColor3 = new XmlColor(Color.Transparent);
            unselectedStyle.backColor4 = new XmlColor(Color.Transparent);

            selectedStyle.font = new XmlFont("Arial", 8.25f, FontStyle.Regular, GraphicsUnit.Point, SystemColors.ControlText);
            selectedStyle.gradientStyle = GradientStyles.Linear;
            selectedStyle.gradientAngle = 90;
            selectedStyle.numberOfColors = 2;
            selectedStyle.gradientPercentage = 0.3;
            selectedStyle.gradientPercentage2 = 0.5;
            selectedStyle.backColor = new XmlColor(255, 224, 223, 227);
            selectedStyle.backColor2 = new XmlColor(255, 249, 249, 249);
            selectedStyle.backColor3 = new XmlColor(Color.WhiteSmoke);
            selectedStyle.backColor4 = new XmlColor(255, 202, 202, 202);
        }
    }
}
