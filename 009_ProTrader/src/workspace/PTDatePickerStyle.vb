' Holds the colours for a date picker and its calendar parts as public PTXmlColor fields.
' Initialize gives each field that is still Nothing its default colour and leaves any colour
' already set alone. Reset forces every field back to its default. Reset depends on Initialize to
' create any missing objects before it overwrites them. Both routines list the same default for
' each field, so changing a default in one place means changing it in the other.
Imports System.Drawing

Namespace workspace
Public Class PTDatePickerStyle
    Implements IPTStyle

    ''' <summary>
    ''' These fields stay Nothing until Initialize or a loader assigns them, so code that reads them
    ''' before Initialize must allow for Nothing.
    ''' </summary>
    Public datePickerUnselectedBorderColor As PTXmlColor
    Public datePickerSelectedBorderColor as PTXmlColor
    Public datePickerArrowButtonBackColor as PTXmlColor
    Public headerForeColor as PTXmlColor
    Public headerBackColor as PTXmlColor
    Public borderColor as PTXmlColor
    Public dayCellForeColor as PTXmlColor
    Public dayCellHoverBackColor as PTXmlColor
    Public dayCellSelectedBackColor as PTXmlColor
    Public todayCellBorderColor as PTXmlColor
    Public contentBackColor as PTXmlColor
    Public todayButtonForeColor as PTXmlColor
    Public todayButtonBackColor as PTXmlColor
    Public todayButtonUnselectedBorderColor as PTXmlColor
    Public todayButtonSelectedBorderColor as PTXmlColor
    Public footerForeColor as PTXmlColor
    Public footerBackColor as PTXmlColor

    ''' <summary>
    ''' Only fields that are still Nothing get a value, so colours already set, for example from a
    ''' loaded style file, survive. A second call changes nothing.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize
         
        If datePickerUnselectedBorderColor Is Nothing Then
            ' SystemColors values follow the Windows theme in effect when this runs, so this
            ' default can differ between machines, unlike the fixed Color constants.
            datePickerUnselectedBorderColor = New PTXmlColor(SystemColors.ButtonShadow)
        End If

        If datePickerSelectedBorderColor Is Nothing Then
            datePickerSelectedBorderColor = New PTXmlColor(Color.Blue)
        End If
        
        If datePickerArrowButtonBackColor Is Nothing Then
            datePickerArrowButtonBackColor = New PTXmlColor(SystemColors.ControlLight)
        End If

        If headerForeColor Is Nothing Then
            headerForeColor = New PTXmlColor(Color.Black)
        End If

        If headerBackColor Is Nothing Then
            headerBackColor = New PTXmlColor(Color.White)
        End If

        If borderColor Is Nothing Then
            borderColor = New PTXmlColor(Color.Black)
        End If

        If dayCellForeColor Is Nothing Then
            dayCellForeColor = New PTXmlColor(Color.Black)
        End If

        If dayCellHoverBackColor Is Nothing Then
            dayCellHoverBackColor = New PTXmlColor(Color.Green)
        End If

        If dayCellSelectedBackColor Is Nothing Then
            dayCellSelectedBackColor = New PTXmlColor(Color.Red)
        End If
        
        If todayCellBorderColor Is Nothing Then
            todayCellBorderColor = New PTXmlColor(Color.Red)
        End If

        If contentBackColor Is Nothing Then
            contentBackColor = New PTXmlColor(Color.White)
        End If

        If todayButtonForeColor Is Nothing Then
            todayButtonForeColor = New PTXmlColor(Color.Black)
        End If

        If todayButtonBackColor Is Nothing Then
            todayButtonBackColor = New PTXmlColor(SystemColors.ButtonFace)
        End If

        If todayButtonUnselectedBorderColor Is Nothing Then
            todayButtonUnselectedBorderColor = New PTXmlColor(SystemColors.ButtonShadow)
        End If

        If todayButtonSelectedBorderColor Is Nothing Then
            todayButtonSelectedBorderColor = New PTXmlColor(Color.Blue)
        End If

        If footerForeColor Is Nothing Then
            footerForeColor = New PTXmlColor(Color.Black)
        End If
        
        If footerBackColor Is Nothing Then
            footerBackColor = New PTXmlColor(Color.White)
        End If


    End Sub

    ''' <summary>
    ''' Restores every colour to its default, whatever was loaded or edited before.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset

        ' Must run first because SetFrom is called on each field below, and a field still Nothing
        ' would raise a NullReferenceException. For a field that was Nothing, Initialize already
        ' sets the default and SetFrom then applies the same value again.
        Initialize()

        ' The existing PTXmlColor objects are updated through SetFrom instead of being replaced,
        ' so each field keeps the same instance it held before Reset.
        datePickerUnselectedBorderColor.SetFrom(SystemColors.ButtonShadow)
        datePickerSelectedBorderColor.SetFrom(Color.Blue)
        datePickerArrowButtonBackColor.SetFrom(SystemColors.ControlLight)
        headerForeColor.SetFrom(Color.Black)
        headerBackColor.SetFrom(Color.White)
        borderColor.SetFrom(Color.Black)
        dayCellForeColor.SetFrom(Color.Black)
        dayCellHoverBackColor.SetFrom(Color.Green)
        dayCellSelectedBackColor.SetFrom(Color.Red)
        todayCellBorderColor.SetFrom(Color.Red)
        contentBackColor.SetFrom(Color.White)
        todayButtonForeColor.SetFrom(Color.Black)
        todayButtonBackColor.SetFrom(SystemColors.ButtonFace)
        todayButtonUnselectedBorderColor.SetFrom(SystemColors.ButtonShadow)
        todayButtonSelectedBorderColor.SetFrom(Color.Blue)
        footerForeColor.SetFrom(Color.Black)
        footerBackColor.SetFrom(Color.White)

    End Sub

End Class
End Namespace
