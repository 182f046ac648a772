Option Strict Off

Imports System.Drawing
Imports System.Xml.Serialization
Imports EvtaTro.Tools.Common.Services.Style.Data

Namespace workspace
''' <summary>
''' Defaults for the main window, its context menus and its status bar. The menu bar's defaults live
''' in menuStyle.
''' </summary>
Public Class PTMainFormStyle
    Implements EvtaTro.Tools.Common.Services.Style.Data.IContextMenuStyle, IPTStyle

    'persistent objects - follow a naming convention suffixing with type i.e. Font -> PTXmlFont and Color -> PTXmlColor
    Public font As PTXmlFont
    Public backColor As PTXmlColor
    Public menuStyle As PTMainMenuStyle

    ''' <summary>
    ''' These context menu fields reach menu code through the IContextMenuStyle properties below,
    ''' and each property returns one of them unchanged.
    ''' </summary>
    Public contextMenuBorderColor As PTXmlColor

    ''' <summary>
    ''' A font carries its own foreColor, which Initialize checks apart from the font itself.
    ''' </summary>
    Public contextMenuItemFont As PTXmlFont
    Public contextMenuItemBackColor As PTXmlColor
    Public contextMenuItemSelectedForeColor As PTXmlColor
    Public contextMenuItemSelectedBackColor As PTXmlColor
    Public contextMenuItemCheckBackColor As PTXmlColor
    Public contextMenuItemCheckSelectedBackColor As PTXmlColor
    Public contextMenuItemCheckPressedBackColor As PTXmlColor
    Public contextMenuItemButtonSelectedBorder As PTXmlColor

    ''' <summary>
    ''' The status bar font and back colour get the same defaults as the main window's font and
    ''' backColor: an 8.25 pt Microsoft Sans Serif with ControlText, on SystemColors.Control.
    ''' </summary>
    Public statusBarFont As PTXmlFont
    Public statusBarBackColor As PTXmlColor
    ''' <summary>
    ''' Defaults are Color.FromArgb(150, 237, 166) for the top and (4, 208, 36) for the bottom;
    ''' statusBarProgressForeColor1 and 2 default to Black and White.
    ''' </summary>
    Public progressTopBackColor As PTXmlColor
    Public progressBottomBackColor As PTXmlColor
    Public statusBarProgressForeColor1 As PTXmlColor
    Public statusBarProgressForeColor2 As PTXmlColor

    'to be extended as it is really a quick fix for ToolStrip DropDown menus
    Private ReadOnly Property itemFont1() As IXmlFont Implements IContextMenuStyle.itemFont
        Get
            ' Each getter hands back the field itself. The value is Nothing until Initialize has
            ' run on data that lacked it. After that it is the same instance that Reset later
            ' updates in place.
            Return contextMenuItemFont
        End Get
    End Property

    ''' <summary>
    ''' The interface and field names differ here: borderColor reads contextMenuBorderColor, and
    ''' itemButtonSelectedBorder reads contextMenuItemButtonSelectedBorder, so renaming a field
    ''' means changing its getter too.
    ''' </summary>
    Private ReadOnly Property itemBorder() As IXmlColor Implements IContextMenuStyle.borderColor
        Get
            Return contextMenuBorderColor
        End Get
    End Property

    Private ReadOnly Property itemCheckSelectedBackColor1() As IXmlColor Implements IContextMenuStyle.itemCheckSelectedBackColor
        Get
            Return contextMenuItemCheckSelectedBackColor
        End Get
    End Property

    Private ReadOnly Property itemCheckBackColor1() As IXmlColor Implements IContextMenuStyle.itemCheckBackColor
        Get
            Return contextMenuItemCheckBackColor
        End Get
    End Property

    Private ReadOnly Property itemCheckPressedBackColor1() As IXmlColor Implements IContextMenuStyle.itemCheckPressedBackColor
        Get
            Return contextMenuItemCheckPressedBackColor
        End Get
    End Property

    Private ReadOnly Property itemBorder1() As IXmlColor Implements IContextMenuStyle.itemButtonSelectedBorder
        Get
            Return contextMenuItemButtonSelectedBorder
        End Get
    End Property
    Private ReadOnly Property itemBackColor2() As IXmlColor Implements IContextMenuStyle.itemBackColor
        Get
            Return contextMenuItemBackColor
        End Get
    End Property
    Private ReadOnly Property itemSelectedForeColor3() As IXmlColor Implements IContextMenuStyle.itemSelectedForeColor
        Get
            Return contextMenuItemSelectedForeColor
        End Get
    End Property
    Private ReadOnly Property itemSelectedBackColor4() As IXmlColor Implements IContextMenuStyle.itemSelectedBackColor
        Get
            Return contextMenuItemSelectedBackColor
        End Get
    End Property
    ''' <summary>
    ''' Returns the Friend table, which was created at construction with this style instance passed
    ''' to it.
    ''' </summary>
    Private ReadOnly Property contextMenuColorTable1() As PTContextMenuColorTable Implements IContextMenuStyle.contextMenuColorTable
        Get
            Return contextMenuColorTable
        End Get
    End Property
    ''' <summary>
    ''' Field initialisers run before the constructor body, so this table exists from construction,
    ''' ahead of Initialize.
    ''' </summary>
    Friend contextMenuColorTable As New PTContextMenuColorTable(Me)

    ''' <summary>
    ''' Only members that are Nothing are filled. Values loaded into the public fields are kept, and
    ''' a second call changes nothing that the first one set.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize
        If font Is Nothing Then
            font = New PTXmlFont()
            ' The temporary Font is disposed at End Using, right after SetFrom has read it.
            Using defaultFont As New Font("Microsoft Sans Serif", 8.25F)
                font.SetFrom(defaultFont)
            End Using
        End If
        ' This check sits outside the creation branch. A font that arrived without a fore colour
        ' still gets ControlText, while its other loaded settings are kept.
        If font.foreColor Is Nothing Then
            font.foreColor = New PTXmlColor(SystemColors.ControlText)
        End If
        If backColor Is Nothing Then
            backColor = New PTXmlColor(SystemColors.Control)
        End If

        ' menuStyle.Initialize runs even for a loaded menu style, so its own missing members are
        ' filled too.
        If menuStyle Is Nothing Then
            menuStyle = New PTMainMenuStyle()
        End If
        menuStyle.Initialize()

        If contextMenuBorderColor Is Nothing Then
            contextMenuBorderColor = New PTXmlColor(SystemColors.Control)
        End If

        ' The context menu item font repeats the main font's default pattern: create from an 8.25
        ' pt Font only when missing, then fill a missing fore colour separately.
        If contextMenuItemFont Is Nothing Then
            contextMenuItemFont = New PTXmlFont()
            Using defaultFont As New Font("Microsoft Sans Serif", 8.25F)
                contextMenuItemFont.SetFrom(defaultFont)
            End Using
        End If
        If contextMenuItemFont.foreColor Is Nothing Then
            contextMenuItemFont.foreColor = New PTXmlColor(SystemColors.ControlText)
        End If

        If contextMenuItemBackColor Is Nothing Then
            contextMenuItemBackColor = New PTXmlColor(SystemColors.Control)
        End If

        If contextMenuItemCheckBackColor Is Nothing Then
            ' The check and selection colours match the menu bar's defaults, but the context
            ' menu's base colours use SystemColors.Control rather than Transparent.
            contextMenuItemCheckBackColor = New PTXmlColor(255, 181, 215, 243)
        End If

        If contextMenuItemSelectedForeColor Is Nothing Then
            contextMenuItemSelectedForeColor = New PTXmlColor(Color.Black)
        End If
        If contextMenuItemSelectedBackColor Is Nothing Then
            contextMenuItemSelectedBackColor = New PTXmlColor(255, 253, 248, 225)
        End If

        ' Checked-and-selected and checked-and-pressed share one default value. They only differ
        ' when the data gives them different values.
        If contextMenuItemCheckSelectedBackColor Is Nothing Then
            contextMenuItemCheckSelectedBackColor = New PTXmlColor(255, 128, 188, 235)
        End If
        If contextMenuItemCheckPressedBackColor Is Nothing Then
            contextMenuItemCheckPressedBackColor = New PTXmlColor(255, 128, 188, 235)
        End If
        If contextMenuItemButtonSelectedBorder Is Nothing Then
            ' Same default as the selected item's background.
            contextMenuItemButtonSelectedBorder = New PTXmlColor(255, 253, 248, 225)
        End If

        ' This is the third independent default font block. Each block builds and disposes its own
        ' Font rather than sharing one.
        If statusBarFont Is Nothing Then
            statusBarFont = New PTXmlFont()
            Using defaultFont As New Font("Microsoft Sans Serif", 8.25F)
                statusBarFont.SetFrom(defaultFont)
            End Using
        End If
        If statusBarFont.foreColor Is Nothing Then
            statusBarFont.foreColor = New PTXmlColor(SystemColors.ControlText)
        End If
        If statusBarBackColor Is Nothing Then
            statusBarBackColor = New PTXmlColor(SystemColors.Control)
        End If

        If progressTopBackColor Is Nothing Then
            ' Color.FromArgb with three arguments gives an opaque colour.
            progressTopBackColor = New PTXmlColor(Color.FromArgb(150, 237, 166))
        End If
        If progressBottomBackColor Is Nothing Then
            progressBottomBackColor = New PTXmlColor(Color.FromArgb(4, 208, 36))
        End If


        If statusBarProgressForeColor1 Is Nothing Then
            statusBarProgressForeColor1 = New PTXmlColor(Color.Black)
        End If

        If statusBarProgressForeColor2 Is Nothing Then
            statusBarProgressForeColor2 = New PTXmlColor(Color.White)
        End If
    End Sub

    ''' <summary>
    ''' Initialize first guarantees every member exists, including menuStyle. Values are then
    ''' written into the existing instances, and menuStyle.Reset restores the menu bar as well. The
    ''' defaults here must match those in Initialize, so a change to one list needs the other.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset
        ' Example: if statusBarFont was Nothing, Initialize creates it from the 8.25 pt font, and
        ' the status bar block below then writes the same values again. Both lists must stay in
        ' step, or a missing member would end Reset with a different value from a present one.
        Initialize()

        Using defaultFont As New Font("Microsoft Sans Serif", 8.25F)
            font.SetFrom(defaultFont)
        End Using
        ' Only the values change and font keeps its identity. References obtained earlier through
        ' the interface getters therefore see the restored settings.
        font.foreColor.SetFrom(SystemColors.ControlText)
        backColor.SetFrom(SystemColors.Control)

        ' The menu bar's values are restored by menuStyle's own Reset, which keeps that class's
        ' defaults, not by code in this method.
        menuStyle.Reset()

        ' The context menu values below mirror the Initialize defaults one by one.
        contextMenuBorderColor.SetFrom(SystemColors.Control)

        Using defaultFont As New Font("Microsoft Sans Serif", 8.25F)
            contextMenuItemFont.SetFrom(defaultFont)
        End Using
        contextMenuItemFont.foreColor.SetFrom(SystemColors.ControlText)
        contextMenuItemBackColor.SetFrom(SystemColors.Control)
        contextMenuItemSelectedForeColor.SetFrom(Color.Black)
        contextMenuItemSelectedBackColor.SetFrom(255, 253, 248, 225)
        contextMenuItemSelectedForeColor.SetFrom(Color.Black)
        contextMenuItemSelectedBackColor.SetFrom(255, 253, 248, 225)

        ' These are the same four values that Initialize uses for the check colours; the selected
        ' and pressed check colours are again set to one shared value.
        contextMenuItemCheckBackColor.SetFrom(255, 181, 215, 243)
        contextMenuItemCheckSelectedBackColor.SetFrom(255, 128, 188, 235)
        contextMenuItemCheckPressedBackColor.SetFrom(255, 128, 188, 235)
        contextMenuItemButtonSelectedBorder.SetFrom(255, 253, 248, 225)

        ' As in Initialize, a fresh Font is created and disposed here just to copy its settings
        ' into the existing status bar font.
        Using defaultFont As New Font("Microsoft Sans Serif", 8.25F)
            statusBarFont.SetFrom(defaultFont)
        End Using
        statusBarFont.foreColor.SetFrom(SystemColors.ControlText)
        statusBarBackColor.SetFrom(SystemColors.Control)

        ' These use the three-argument Color.FromArgb again, matching the progress defaults in
        ' Initialize.
        progressTopBackColor.SetFrom(Color.FromArgb(150, 237, 166))
        progressBottomBackColor.SetFrom(Color.FromArgb(4, 208, 36))
        ' The two progress fore colours go back to Black and White, the same pair that Initialize
        ' gives to missing values.
        statusBarProgressForeColor1.SetFrom(Color.Black)
        statusBarProgressForeColor2.SetFrom(Color.White)

    End Sub

End Class
End Namespace
