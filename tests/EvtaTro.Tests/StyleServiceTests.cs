using System.Drawing;
using System.IO;
using System.Xml;
using EvtaTro.Tools.Common.Services.Position;
using EvtaTro.Tools.Common.Services.Style;
using EvtaTro.Tools.Common.Services.Style.Data;
using Xunit;

namespace EvtaTro.Tests
{
    public class StyleServiceTests
    {
        private const string Workspace =
            "<PTWorkspace><styles><tools.common><chartColor1><A>255</A><R>10</R><G>20</G><B>30</B></chartColor1>" +
            "<maxFontSizeInPoints>11</maxFontSizeInPoints></tools.common></styles></PTWorkspace>";

        [Fact]
        public void LoadsASectionFromAFileAndSavesItBack()
        {
            var path = Path.GetTempFileName();
            File.WriteAllText(path, Workspace);
            var service = new StyleService(path);

            var style = service.CreateStyle<ToolsCommonStyle>();
            Assert.Equal(Color.FromArgb(255, 10, 20, 30), ((IXmlColor)style.chartColor1).ToColor());
            Assert.Equal(11f, style.maxFontSizeInPoints);

            style.maxFontSizeInPoints = 14f;
            service.SaveStyle(style);

            var document = new XmlDocument();
            document.Load(path);
            Assert.Equal("14", document.SelectSingleNode("/PTWorkspace/styles/tools.common/maxFontSizeInPoints").InnerText);
            Assert.Equal(14f, new StyleService(path).CreateStyle<ToolsCommonStyle>().maxFontSizeInPoints);
        }

        [Fact]
        public void AnUnreadableFileOrAMissingSectionGivesTheDefaults()
        {
            var path = Path.GetTempFileName();
            File.WriteAllText(path, "<PTWorkspace><styles>");
            Assert.Equal(8.25f, new StyleService(path).CreateStyle<ToolsCommonStyle>().maxFontSizeInPoints);

            File.WriteAllText(path, "<PTWorkspace><styles /></PTWorkspace>");
            var style = new StyleService(path).CreateStyle<ToolsCommonStyle>();
            Assert.Equal(8.25f, style.maxFontSizeInPoints);
            Assert.NotNull(style.chartColor1);
        }

        [Fact]
        public void PositionServiceSavesAndReadsAControlSize()
        {
            var path = Path.GetTempFileName();
            File.WriteAllText(path,
                "<PTConfiguration><accountWorkspaces><Accounts xmlns=\"http://www.settings-ns.example\" /></accountWorkspaces></PTConfiguration>");
            var service = new PositionService(path);

            Assert.Equal(Size.Empty, service.GetControlSize("riskManager"));
            service.SaveControlSize("riskManager", new Size(640, 480));

            Assert.Equal(new Size(640, 480), new PositionService(path).GetControlSize("riskManager"));
        }
    }
}
