' Converts stored presentation settings into their WPF equivalents: workspace XML colors, GDI+
' font styles and millisecond counts. GetBrush builds on GetColor. The two font helpers split one
' GDI+ FontStyle into WPF's separate style and weight.
Imports System.Windows.Media

Namespace Utilities

Module PTPresentationStyleMapper

   Public Function GetColor(ByVal xmlColor As workspace.PTXmlColor) As Windows.Media.Color
      ' The alpha channel is copied along with red, green and blue, so transparency survives the
      ' conversion.
      Dim c As System.Drawing.Color = xmlColor.ToColor
      Return Windows.Media.Color.FromArgb(c.A, c.R, c.G, c.B)
   End Function

   ''' <summary>
   ''' WPF keeps slant separate from weight, so only the Italic flag decides the result here, and
   ''' Bold alone gives Normal. Only the four listed values are recognized; any other value gives
   ''' Normal.
   ''' </summary>
   Public Function GetFontStyle(ByVal style As System.Drawing.FontStyle) As Windows.FontStyle
      Select Case style
         Case System.Drawing.FontStyle.Bold
            Return Windows.FontStyles.Normal
         Case System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic
            Return Windows.FontStyles.Italic
         Case System.Drawing.FontStyle.Regular
            Return Windows.FontStyles.Normal
         Case System.Drawing.FontStyle.Italic
            Return Windows.FontStyles.Italic
         Case Else
            Return Windows.FontStyles.Normal
      End Select
   End Function

   ''' <summary>
   ''' Bold and Bold with Italic both give Bold; every other value, including Regular and Italic,
   ''' gives Regular.
   ''' </summary>
   Public Function GetFontWeight(ByVal style As System.Drawing.FontStyle) As Windows.FontWeight
      Select Case style
         Case System.Drawing.FontStyle.Bold
            Return Windows.FontWeights.Bold
         Case System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic
            Return Windows.FontWeights.Bold
         Case Else
            Return Windows.FontWeights.Regular
      End Select
   End Function

   ''' <summary>
   ''' The millisecond count is scaled to 100-nanosecond ticks. For example, 250 becomes 250 ×
   ''' 10,000 = 2,500,000 ticks, a quarter-second duration.
   ''' </summary>
   Public Function GetDuration(ByVal duration As UInteger) As Windows.Duration
      Dim ts As TimeSpan = New Timespan(duration * TimeSpan.TicksPerMillisecond)
      Return New Windows.Duration(ts)
   End Function

   Public Function GetFontFamily(ByVal fontFamilyName As String) As Windows.Media.FontFamily
      Return New System.Windows.Media.FontFamily(fontFamilyName)
   End Function

   Public Function GetBrush(ByVal xmlColor As workspace.PTXmlColor) As System.Windows.Media.Brush
      Return New System.Windows.Media.SolidColorBrush(getColor(xmlColor))
   End Function

   Public Enum FontStyleMapping
      BoldNormal = 0
      BoldItalic = 1
      Normal = 2
      Italics = 3
   End Enum

End Module
End Namespace
