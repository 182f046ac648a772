using System.Xml.Serialization;

namespace EvtaTro.Tools.Common.Services.Style.Data
{
    /// <summary>
    /// Every member is nullable, so a value left out of the XML can stay unset instead of taking a
    /// type default.
    /// </summary>
    public class RadControlFillData
    {
        public XmlFont font { get; set; }
        public XmlColor backColor { get; set; }
        public XmlColor backColor2 { get; set; }
        public XmlColor backColor3 { get; set; }
        public XmlColor backColor4 { get; set; }

        /// <summary>
        /// Describes different types of gradient fill styles.
        /// </summary>
        public GradientStyles? gradientStyle { get; set; }

        /// <summary>
        /// A nullable value that stays null when the element is absent, so callers must check
        /// HasValue before use.
        /// </summary>
        public int? numberOfColors { get; set; }

        /// <summary>
        /// Specifies the angle of gradient is linear style (2-color gradient) The default value is 90
        /// degrees. Positive values are allowed. The default values for glass effect are 180 for primary
        /// and 0 for secondary gradients.
        /// </summary>
        public double? gradientAngle { get; set; }

        /// <summary>
        /// From Telerik Description
        /// Gets or sets the gradient end percentage, used in FillPrimitive and ShapePrimitive The
        /// default value is based on the parent fill style
        /// </summary>
        public double? gradientPercentage { get; set; }

        /// <summary>
        /// Second gradient end percentage; null when absent, like the other optional fill values.
        /// </summary>
        public double? gradientPercentage2 { get; set; }
    }
}
