Imports EvtaTro.Tools.Common.Services.Style.Data

Namespace workspace

    ''' <summary>
    ''' A font and its text colour as the workspace XML keeps them, with the elements of 003's
    ''' XmlFont. SetFrom takes the font only; the colour is set on foreColor.
    ''' </summary>
    Public Class PTXmlFont
        Implements IXmlFont

        Public fontFamily As String
        Public graphicsUnit As GraphicsUnit = GraphicsUnit.Point
        Public size As Single
        Public style As FontStyle
        Public foreColor As PTXmlColor

        Public Sub SetFrom(ByVal font As Font)
            fontFamily = font.FontFamily.Name
            graphicsUnit = font.Unit
            size = font.Size
            style = font.Style
        End Sub

        Public Function ToFont() As Font Implements IXmlFont.ToFont
            Return New Font(fontFamily, size, style, graphicsUnit)
        End Function

        ''' <summary>
        ''' Compares with the font this one gives, so a family the system replaces by another still
        ''' counts as equal.
        ''' </summary>
        Public Function IsEqual(ByVal font As Font) As Boolean
            If font Is Nothing Then Return False
            Using own As Font = ToFont()
                Return own.FontFamily.Name = font.FontFamily.Name AndAlso own.Size = font.Size AndAlso
                    own.Style = font.Style AndAlso own.Unit = font.Unit
            End Using
        End Function

        Private ReadOnly Property IXmlFont_foreColor As IXmlColor Implements IXmlFont.foreColor
            Get
                Return foreColor
            End Get
        End Property

        Public Shared Operator =(ByVal font As Font, ByVal xmlFont As PTXmlFont) As Boolean
            Return xmlFont IsNot Nothing AndAlso xmlFont.IsEqual(font)
        End Operator

        Public Shared Operator <>(ByVal font As Font, ByVal xmlFont As PTXmlFont) As Boolean
            Return Not font = xmlFont
        End Operator

    End Class

End Namespace
