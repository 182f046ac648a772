' Holds the fonts and colors used to draw the main menu bar and its items, in the persisted types
' PTXmlFont and PTXmlColor. Initialize fills only the fields that are still Nothing, so values
' already present are kept. Reset first calls Initialize so that every field holds an object, then
' writes the default values into those existing objects instead of replacing them.
Option Strict Off

Imports System.Drawing
Imports System.Xml.Serialization
Namespace workspace
Public Class PTMainMenuStyle
    Implements IPTStyle

    'persistent objects - follow a naming convention suffixing with type i.e. font -> PTXmlFont and color -> PTXmlColor
    Public font As PTXmlFont
    Public backColor As PTXmlColor

    Public itemFont As PTXmlFont
    Public itemBackColor As PTXmlColor
    Public itemSelectedForeColor As PTXmlColor
    Public itemSelectedBackColor As PTXmlColor
    Public itemCheckBackColor As PTXmlColor
    Public itemCheckSelectedBackColor As PTXmlColor
    Public itemCheckPressedBackColor As PTXmlColor

    ''' <summary>
    ''' This is created during construction, before Initialize has run, so at that point the style
    ''' fields may still be Nothing.
    ''' </summary>
    Friend colorTable As New ProTrader.Controls.PTMainMenuColorTable(Me)

    ''' <summary>
    ''' A font that is already set but has no foreColor still gets one, because the color is checked
    ''' separately from the font.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize

        If font Is Nothing Then
            font = New PTXmlFont()
            ' The Font is disposed as soon as SetFrom returns, so it serves only as the source for
            ' SetFrom.
            Using defaultFont As New Font("Segoe UI", 9)
                font.SetFrom(defaultFont)
            End Using
        End If
        If font.foreColor Is Nothing Then
            font.foreColor = New PTXmlColor(SystemColors.ControlText)
        End If

        If itemFont Is Nothing Then
            itemFont = New PTXmlFont()
            Using defaultFont As New Font("Segoe UI", 9)
                itemFont.SetFrom(defaultFont)
            End Using
        End If
        If itemFont.foreColor Is Nothing Then
            itemFont.foreColor = New PTXmlColor(SystemColors.ControlText)
        End If

        If backColor Is Nothing Then
            backColor = New PTXmlColor(Color.Transparent)
        End If
        If itemBackColor Is Nothing Then
            itemBackColor = New PTXmlColor(Color.Transparent)
        End If

        If itemSelectedForeColor Is Nothing Then
            itemSelectedForeColor = New PTXmlColor(Color.Black)
        End If

        If itemSelectedBackColor Is Nothing Then
            ' Each default here must equal the value Reset applies, so that both paths give the
            ' same look.
            itemSelectedBackColor = New PTXmlColor(255, 253, 248, 225)
        End If

        If itemCheckBackColor Is Nothing Then
            itemCheckBackColor = New PTXmlColor(255, 181, 215, 243)
        End If
        If itemCheckSelectedBackColor Is Nothing Then
            itemCheckSelectedBackColor = New PTXmlColor(255, 128, 188, 235)
        End If
        ' The pressed check color uses the same default as the selected check color.
        If itemCheckPressedBackColor Is Nothing Then
            itemCheckPressedBackColor = New PTXmlColor(255, 128, 188, 235)
        End If
    End Sub

    ''' <summary>
    ''' Calling Initialize first means none of the SetFrom calls below can run on Nothing. Because
    ''' the existing objects are changed in place, anything holding a reference to them sees the
    ''' reset values.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset
        Initialize()

        Using defaultFont As New Font("Segoe UI", 9)
            font.SetFrom(defaultFont)
        End Using
        font.foreColor.SetFrom(SystemColors.ControlText)
        backColor.SetFrom(Color.Transparent)

        Using defaultFont As New Font("Segoe UI", 9)
            itemFont.SetFrom(defaultFont)
        End Using
        itemFont.foreColor.SetFrom(SystemColors.ControlText)
        itemBackColor.SetFrom(Color.Transparent)
        itemSelectedForeColor.SetFrom(Color.Black)
        itemSelectedBackColor.SetFrom(255, 253, 248, 225)
        itemCheckBackColor.SetFrom(255, 181, 215, 243)
        itemCheckSelectedBackColor.SetFrom(255, 128, 188, 235)
        itemCheckPressedBackColor.SetFrom(255, 128, 188, 235)

    End Sub

End Class
End Namespace
