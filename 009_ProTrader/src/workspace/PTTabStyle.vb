' Holds the background colours and fonts for selected and unselected tabs. Initialize fills any
' field that is Nothing: both backgrounds become SystemColors.Control, the unselected font becomes
' 8.25-point Arial, and the selected font becomes the same face in bold. Reset calls Initialize so
' every field exists, then overwrites each one in place. Reset uses Silver and Gray for the
' backgrounds, not the system colour, so a reset style and a newly filled style look different.
Imports System.Xml.Serialization
Imports System.Drawing
Imports System.Windows.Forms

Namespace workspace

Public Class PTTabStyle

    Implements IPTStyle
    Public backColorUnselectedTab As PTXmlColor
    Public backColorSelectedTab As PTXmlColor
    Public fontUnselectedTab As PTXmlFont
    Public fontSelectedTab As PTXmlFont

    ''' <summary>
    ''' Initialize.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize

        If (backColorUnselectedTab Is Nothing) Then
            Me.backColorUnselectedTab = New PTXmlColor(SystemColors.Control)
        End If

        If (backColorSelectedTab Is Nothing) Then
            Me.backColorSelectedTab = New PTXmlColor(SystemColors.Control)
        End If

        ' initialize font unselected tab
        If (fontUnselectedTab Is Nothing) Then
            fontUnselectedTab = New PTXmlFont()
            Using defaultFont As New Font("Arial", 8.25)
                fontUnselectedTab.SetFrom(defaultFont)
            End Using
        End If

        ' Checked apart from the font, so a font that exists without a colour still gets black
        ' text.
        If (fontUnselectedTab.foreColor Is Nothing) Then
            fontUnselectedTab.foreColor = New PTXmlColor(Color.Black)
        End If

        ' initialize font selected tab 
        If (fontSelectedTab Is Nothing) Then
            fontSelectedTab = New PTXmlFont()
            ' The selected tab differs from the unselected one only by FontStyle.Bold.
            Using defaultFont As New Font("Arial", 8.25, FontStyle.Bold)
                fontSelectedTab.SetFrom(defaultFont)
            End Using
        End If

        If (fontSelectedTab.foreColor Is Nothing) Then
            fontSelectedTab.foreColor = New PTXmlColor(Color.Black)
        End If

    End Sub

    ''' <summary>
    ''' Reset.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset

        ' Must run before the SetFrom calls below, which need every field to be non-null.
        Initialize()
        Me.backColorUnselectedTab.SetFrom(Color.Silver)
        Me.backColorSelectedTab.SetFrom(Color.Gray)
        Using defaultFont As New Font("Arial", 8.25)
            Me.fontUnselectedTab.SetFrom(defaultFont)
        End Using
        Me.fontUnselectedTab.foreColor.SetFrom(Color.Black)
        Using defaultFont As New Font("Arial", 8.25, FontStyle.Bold)
            Me.fontSelectedTab.SetFrom(defaultFont)
        End Using
        Me.fontSelectedTab.foreColor.SetFrom(Color.Black)

    End Sub

End Class

End Namespace
