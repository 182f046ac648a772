Imports System.Drawing
Imports System.IO
Imports System.Xml.Serialization
Imports EvtaTro.Tools.Common.Services.Style
Imports EvtaTro.Tools.Common.Services.Style.Data
Imports ProTrader.workspace
Imports Xunit

''' <summary>
''' Styles go to the workspace XML and come back unchanged, and 003's style service reads the
''' colours and fonts that 009 wrote.
''' </summary>
Public Class WorkspaceStyleXmlTests

    Private Shared Function ToXml(style As PTChartStyle, Optional root As String = Nothing) As String
        Dim serializer As New XmlSerializer(GetType(PTChartStyle), If(root Is Nothing, Nothing, New XmlRootAttribute(root)))
        Dim names As New XmlSerializerNamespaces()
        names.Add("", "")
        Using writer As New StringWriter()
            serializer.Serialize(writer, style, names)
            Return writer.ToString()
        End Using
    End Function

    Private Shared Function FromXml(xml As String) As PTChartStyle
        Using reader As New StringReader(xml)
            Return CType(New XmlSerializer(GetType(PTChartStyle)).Deserialize(reader), PTChartStyle)
        End Using
    End Function

    Private Shared Function ChangedStyle() As PTChartStyle
        Dim style As New PTChartStyle()
        style.Reset()
        style.plotAreaColor.SetFrom(Color.Red)
        style.gridLineColor.SetFrom(Color.FromArgb(128, 1, 2, 3))
        style.titleFont.SetFrom(New Font(FontFamily.GenericSerif, 11.5F, FontStyle.Bold Or FontStyle.Italic))
        style.titleFont.foreColor.SetFrom(SystemColors.ControlText)
        Return style
    End Function

    <Fact>
    Public Sub StyleSavedToXmlReadsBackEqual()
        Dim style As PTChartStyle = ChangedStyle()

        Dim copy As PTChartStyle = FromXml(ToXml(style))

        Assert.Equal(ToXml(style), ToXml(copy))
        Assert.True(copy.plotAreaColor.ToColor().IsNamedColor)
        Assert.Equal("Red", copy.plotAreaColor.ToColor().Name)
        Assert.False(copy.gridLineColor.ToColor().IsNamedColor)
        Assert.Equal(Color.FromArgb(128, 1, 2, 3).ToArgb(), copy.gridLineColor.ToColor().ToArgb())
        Assert.Equal(SystemColors.ControlText, copy.titleFont.foreColor.ToColor())
        Using font As Font = style.titleFont.ToFont()
            Assert.True(copy.titleFont.IsEqual(font))
            Assert.False(font <> copy.titleFont)
        End Using
        Using other As New Font(FontFamily.GenericSerif, 11.5F, FontStyle.Bold)
            Assert.True(other <> copy.titleFont)
        End Using
    End Sub

    <Fact>
    Public Sub StyleServiceReadsTheColoursAndFontsThe009StylesWrote()
        Dim style As PTChartStyle = ChangedStyle()
        Dim xml As String = "<PTWorkspace><styles>" & ToXml(style, "chart").Substring(ToXml(style, "chart").IndexOf("<chart")) & "</styles></PTWorkspace>"
        Dim service As New StyleService("no-such-file.xml")
        service.SetXMLOverride(xml)

        Dim read As ChartStyle = service.CreateStyle(Of CommonStyle)().styles.chart

        Assert.Equal(Color.Red, read.plotAreaColor.ToCLRColor())
        Assert.Equal(Color.FromArgb(128, 1, 2, 3).ToArgb(), read.gridLineColor.ToCLRColor().ToArgb())
        Using expected As Font = style.titleFont.ToFont(), actual As Font = read.titleFont.ToCLRFont()
            Assert.Equal(expected, actual)
        End Using
        Assert.Equal(SystemColors.ControlText, read.titleFont.foreColor.ToCLRColor())
    End Sub

End Class
