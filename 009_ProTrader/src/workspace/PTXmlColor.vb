Imports EvtaTro.Tools.Common.Services.Style.Data

Namespace workspace

    ''' <summary>
    ''' A colour as the workspace XML keeps it: the ARGB values and, for a named colour, its name.
    ''' The elements are those of 003's XmlColor, which reads the same file.
    ''' </summary>
    Public Class PTXmlColor
        Implements IXmlColor

        Public A As Integer
        Public R As Integer
        Public G As Integer
        Public B As Integer
        Public name As String
        Public isNamedColor As Boolean

        Public Sub New()
        End Sub

        Public Sub New(ByVal color As Color)
            SetFrom(color)
        End Sub

        Public Sub New(ByVal alpha As Integer, ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer)
            SetFrom(alpha, red, green, blue)
        End Sub

        ''' <summary>A named colour keeps its name and is rebuilt from it.</summary>
        Public Sub SetFrom(ByVal color As Color)
            Me.A = color.A
            Me.R = color.R
            Me.G = color.G
            Me.B = color.B
            Me.name = color.Name
            Me.isNamedColor = color.IsNamedColor
        End Sub

        Public Sub SetFrom(ByVal alpha As Integer, ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer)
            Me.A = alpha
            Me.R = red
            Me.G = green
            Me.B = blue
            Me.name = Nothing
            Me.isNamedColor = False
        End Sub

        ''' <summary>A style's default colour: made where the style has none, set again when all are reset.</summary>
        Friend Shared Sub SetDefault(ByRef target As PTXmlColor, ByVal value As Color, ByVal all As Boolean)
            If target Is Nothing Then
                target = New PTXmlColor(value)
            ElseIf all Then
                target.SetFrom(value)
            End If
        End Sub

        Public Function ToColor() As Color Implements IXmlColor.ToColor
            If isNamedColor Then Return Color.FromName(name)
            Return Color.FromArgb(A, R, G, B)
        End Function

        ''' <summary>Equal when both give the same ARGB value, named or not.</summary>
        Public Function IsEqual(ByVal color As Color) As Boolean
            Return ToColor().ToArgb() = color.ToArgb()
        End Function

        Public Shared Operator =(ByVal color As Color, ByVal xmlColor As PTXmlColor) As Boolean
            Return xmlColor IsNot Nothing AndAlso xmlColor.IsEqual(color)
        End Operator

        Public Shared Operator <>(ByVal color As Color, ByVal xmlColor As PTXmlColor) As Boolean
            Return Not color = xmlColor
        End Operator

    End Class

End Namespace
