' Restyles Telerik dock windows, DevExpress tab controls, WinForms group boxes and tool strips
' from the style settings held in Main.Main.workspace.styles. The public SetDockWindowStyle
' overloads work out the dock state and the active flag, then call a private overload that styles
' the title bar first and the tab strip footer second. Where Telerik keeps the caption or tab fill
' primitives private, they are read by reflection through GetNonPublicFieldByName or found among
' child elements with GetFirstChild. ApplyTextStyle and ApplyFillStyle are the shared end points
' that turn PT style data into fonts, colors and gradients, and both skip a Nothing target.
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab
Imports PTModels
Imports PTStrings
Imports ProTrader.workspace

Namespace Controls
Public Module ControlExtensions

#Region "Docking"

#Region "Method: SetCaption"
    ''' <summary>
    ''' Sets the window Text, then copies the caption to the surface that shows it in the current
    ''' dock state. For AutoHide that is the auto-hide tab, for Docked the tab strip's own Text, and
    ''' for Floating the floating parent form. Any other state only gets Text. Both parameters are
    ''' ByRef but neither is reassigned.
    ''' </summary>
    <Extension()>
    Public Sub SetCaption(ByRef ptDockWindow As Telerik.WinControls.UI.Docking.DockWindow, ByRef windowCaption As String)
        Try
            If ptDockWindow Is Nothing Then
                Return
            End If

            ptDockWindow.Text = windowCaption
            ' The tab strip layout is forced before the state-specific caption is written.
            ptDockWindow.TabStrip.PerformLayout()

            Select Case ptDockWindow.DockState
                Case Telerik.WinControls.UI.Docking.DockState.AutoHide
                    ptDockWindow.AutoHideTab.Text = windowCaption
                Case Telerik.WinControls.UI.Docking.DockState.Docked
                    CType(ptDockWindow.TabStrip, Telerik.WinControls.RadControl).Text = windowCaption
                Case Telerik.WinControls.UI.Docking.DockState.Floating
                    ptDockWindow.FloatingParent.Text = windowCaption
            End Select

        Catch ex As Exception
            ' An exception ends the call the same way as a Nothing window, so a caller cannot tell
            ' whether only part of the caption was set.
            Return
        End Try
    End Sub
#End Region 'Method: SetCaption

#Region "Method: SetDockWindowStyle"
    ''' <summary>
    ''' Styles the window for its current DockState and takes the active flag from its DockManager
    ''' through the private overload below.
    ''' </summary>
    <Extension()>
    Public Sub SetDockWindowStyle(ptDockWindow As Telerik.WinControls.UI.Docking.DockWindow)
        If ptDockWindow Is Nothing Then
            Return
        End If
        SetDockWindowStyle(ptDockWindow, ptDockWindow.DockState)
    End Sub
#End Region 'Method: SetDockWindowStyle

#Region "Method: SetDockWindowStyle(ptDockWindow, isWindowActive)"
    ''' <summary>
    ''' The caller supplies the active flag, and the dock state is read from the window.
    ''' </summary>
    <Extension()>
    Public Sub SetDockWindowStyle(ptDockWindow As Telerik.WinControls.UI.Docking.DockWindow, isWindowActive As Boolean)
        If ptDockWindow Is Nothing Then
            Return
        End If
        SetDockWindowStyle(ptDockWindow, isWindowActive, ptDockWindow.DockState)
    End Sub
#End Region 'Method: SetDockWindowStyle(ptDockWindow, isWindowActive)

#Region "Method: SetDockWindowStyle(ptDockWindow, dockState)"
    ''' <summary>
    ''' A window counts as active only when it has a DockManager whose ActiveWindow is this same
    ''' instance, compared by reference. A window with no manager is styled as inactive.
    ''' </summary>
    Private Sub SetDockWindowStyle(ptDockWindow As Telerik.WinControls.UI.Docking.DockWindow, dockState As Telerik.WinControls.UI.Docking.DockState)
        If ptDockWindow Is Nothing Then
            Return
        End If

        Dim isActive As Boolean = False

        If ptDockWindow.DockManager IsNot Nothing Then
            If ptDockWindow.DockManager.ActiveWindow Is ptDockWindow Then

                isActive = True
            End If
        End If

        SetDockWindowStyle(ptDockWindow, isActive, dockState)
    End Sub
#End Region 'Method: SetDockWindowStyle(ptDockWindow, dockState)

#Region "Method: SetDockWindowStyle(ptDockWindow, isWindowActive, dockState)"
    ''' <summary>
    ''' The title bar uses the dockState passed in, but SetDockWindowFooterStyle reads
    ''' ptDockWindow.DockState itself. If the two differ, the caption and the footer are styled for
    ''' different states. This overload does no null check of its own and relies on the checks in
    ''' both callees.
    ''' </summary>
    Private Sub SetDockWindowStyle(ptDockWindow As Telerik.WinControls.UI.Docking.DockWindow, isWindowActive As Boolean, dockState As Telerik.WinControls.UI.Docking.DockState)
        SetTitleBarStyle(ptDockWindow, isWindowActive, dockState)

        SetDockWindowFooterStyle(ptDockWindow, isWindowActive)
    End Sub
#End Region 'Method: SetDockWindowStyle(ptDockWindow, isWindowActive, dockState)

#Region "Method: SetTitlebarStyle(ptDockWindow, isWindowActive)"
    ''' <summary>
    ''' Uses the global dock window style and the window's current DockState.
    ''' </summary>
    <Extension()>
    Public Sub SetTitleBarStyle(ptDockWindow As Telerik.WinControls.UI.Docking.DockWindow, isWindowActive As Boolean)
        If ptDockWindow Is Nothing Then
            Return
        End If
        SetTitleBarStyle(ptDockWindow, Main.Main.workspace.styles.dockWindow, isWindowActive, ptDockWindow.DockState)
    End Sub
#End Region 'Method: SetTitlebarStyle(ptDockWindow, isWindowActive)

#Region "Method: SetTitleBarStyle(ptDockWindow, isWindowActive, dockState)"
    ''' <summary>
    ''' The null check happens in the four-argument overload.
    ''' </summary>
    <Extension()>
    Public Sub SetTitleBarStyle(ptDockWindow As Telerik.WinControls.UI.Docking.DockWindow, isWindowActive As Boolean, dockState As Telerik.WinControls.UI.Docking.DockState)
        SetTitleBarStyle(ptDockWindow, Main.Main.workspace.styles.dockWindow, isWindowActive, dockState)
    End Sub
#End Region 'Method: SetTitleBarStyle(ptDockWindow, isWindowActive, dockState)

#Region "Method: SetTitlebarStyle(ptDockWindow, wndStyle, isWindowActive, dockState)"
    ''' <summary>
    ''' Chooses the selected or unselected fill style for the dock state and finds the fill and text
    ''' primitives that draw that state's caption: the auto-hide tab, the tool tab strip's private
    ''' captionFill and captionText fields, or the floating window's title bar. For any other state
    ''' fillStyleData stays Nothing, so nothing is applied.
    ''' </summary>
    <Extension()>
    Private Sub SetTitleBarStyle(ptDockWindow As Telerik.WinControls.UI.Docking.DockWindow, wndStyle As PTDockWindowStyle, isWindowActive As Boolean, dockState As Telerik.WinControls.UI.Docking.DockState)
        If ptDockWindow Is Nothing Then Return

        Dim fp As Telerik.WinControls.Primitives.FillPrimitive = Nothing
        Dim tp As Telerik.WinControls.Primitives.TextPrimitive = Nothing
        Dim fillStyleData As PTRadControlFillStyleData = Nothing

        Select Case dockState
            Case Telerik.WinControls.UI.Docking.DockState.AutoHide
                ' With no auto-hide tab, fillStyleData stays Nothing and the window is left
                ' unstyled.
                Dim tabStripTabItem As Telerik.WinControls.UI.TabStripItem = ptDockWindow.AutoHideTab
                If tabStripTabItem IsNot Nothing Then
                    If isWindowActive Then
                        fillStyleData = wndStyle.autoHideSelectedStyle
                    Else
                        fillStyleData = wndStyle.autoHideUnselectedStyle
                    End If

                    tp = tabStripTabItem.TextPrimitive
                    ' Takes the first FillPrimitive child whose Class is "TabFill". If none
                    ' matches, fp is Nothing and only the text is styled.
                    fp = GetChildByTypeAndClass(Of Telerik.WinControls.Primitives.FillPrimitive)(tabStripTabItem, "TabFill")
                End If
            Case Telerik.WinControls.UI.Docking.DockState.Docked

                If isWindowActive Then
                    fillStyleData = wndStyle.dockedSelectedStyle 'windowSelectedBack
                Else
                    fillStyleData = wndStyle.dockedUnselectedStyle 'windowUnselectedBack
                End If

                ' If the tab strip is not a ToolTabStrip, fp and tp stay Nothing even though a
                ' style was chosen, so both Apply calls below do nothing.
                Dim tabStrip As Telerik.WinControls.UI.Docking.ToolTabStrip = TryCast(ptDockWindow.TabStrip, Telerik.WinControls.UI.Docking.ToolTabStrip)
                If tabStrip IsNot Nothing Then
                    ' These names must match Telerik's private field names. If a field is not
                    ' found the result is Nothing, and that part of the styling is skipped without
                    ' an error.
                    fp = GetNonPublicFieldByName(Of Telerik.WinControls.Primitives.FillPrimitive)(tabStrip, "captionFill")
                    tp = GetNonPublicFieldByName(Of Telerik.WinControls.Primitives.TextPrimitive)(tabStrip, "captionText")
                End If
            Case Telerik.WinControls.UI.Docking.DockState.Floating
                If isWindowActive Then
                    fillStyleData = wndStyle.floatingSelectedStyle 'windowSelectedBack
                Else
                    fillStyleData = wndStyle.floatingUnselectedStyle 'windowUnselectedBack
                End If

                Dim floatingWindow As Telerik.WinControls.UI.Docking.FloatingWindow = ptDockWindow.FloatingParent
                If floatingWindow IsNot Nothing Then
                    fp = floatingWindow.FormElement.TitleBar.FillPrimitive
                    tp = floatingWindow.FormElement.TitleBar.TitlePrimitive
                End If
        End Select

        ' The caption font comes from the same fill style record as the background.
        If fillStyleData IsNot Nothing Then
            ApplyTextStyle(tp, fillStyleData.font)
            ApplyFillStyle(fp, fillStyleData)
        End If
    End Sub
#End Region 'Method: SetTitlebarStyle(ptDockWindow, wndStyle, isWindowActive, dockState)

#Region "Method: SetDockWindowFooterStyle(ptDockWindow, isWindowActive)"
    ''' <summary>
    ''' Applies only in the Docked and Floating states. The tab strip head fill follows the window's
    ''' active flag, and each tab follows whether it is the strip's SelectedTab. For example, with
    ''' the window active and three tabs where the second is selected, the head and tab 2 get the
    ''' selected style and tabs 1 and 3 get the unselected one. AutoHide and other states are left
    ''' untouched.
    ''' </summary>
    Private Sub SetDockWindowFooterStyle(ptDockWindow As Telerik.WinControls.UI.Docking.DockWindow, isWindowActive As Boolean)
        If ptDockWindow Is Nothing Then Return

        Dim wndStyle As PTDockWindowStyle = Main.Main.workspace.styles.dockWindow

        Dim tabStrip As Telerik.WinControls.UI.Docking.DockTabStrip = Nothing
        Dim selectedFillStyle As PTRadControlFillStyleData = Nothing
        Dim unselectedFillStyle As PTRadControlFillStyleData = Nothing

        Select Case ptDockWindow.DockState
            Case Telerik.WinControls.UI.Docking.DockState.Docked
                selectedFillStyle = wndStyle.dockedSelectedStyle
                unselectedFillStyle = wndStyle.dockedUnselectedStyle
                tabStrip = ptDockWindow.DockTabStrip
            Case Telerik.WinControls.UI.Docking.DockState.Floating
                selectedFillStyle = wndStyle.floatingSelectedStyle
                unselectedFillStyle = wndStyle.floatingUnselectedStyle
                tabStrip = ptDockWindow.DockTabStrip
        End Select

        ' Both styles and the tab strip must be present. Otherwise neither the head nor the tabs
        ' are changed.
        If selectedFillStyle IsNot Nothing AndAlso unselectedFillStyle IsNot Nothing AndAlso tabStrip IsNot Nothing Then

            Dim currentWindowStyle As PTRadControlFillStyleData = If(isWindowActive, selectedFillStyle, unselectedFillStyle)
            ApplyFillStyle(tabStrip.TabStripElement.TabStripHeadFill, currentWindowStyle)

            'get all the tabs in the tabStrip and style them accordingly
            For Each tab As Telerik.WinControls.UI.TabPanel In tabStrip.TabPanels
                ' A tab's look follows only which tab is selected, compared by reference, and not
                ' the window's active flag.
                Dim styleToApply As PTRadControlFillStyleData = If(tabStrip.SelectedTab Is tab, selectedFillStyle, unselectedFillStyle)
                ' Reads the tab item's private "fill" field. If it is missing, ApplyFillStyle
                ' skips the fill while the text below is still styled.
                Dim tabFillPrimitive As Telerik.WinControls.Primitives.FillPrimitive = GetNonPublicFieldByName(Of Telerik.WinControls.Primitives.FillPrimitive)(tab.TabStripItem, "fill")
                ' The font and fore color are set on the tab item element itself rather than on a
                ' separate text primitive.
                ApplyTextStyle(tab.TabStripItem, styleToApply.font)
                ApplyFillStyle(tabFillPrimitive, styleToApply)
            Next
        End If

    End Sub

#End Region 'Method: SetDockWindowFooterStyle(ptDockWindow, isWindowActive)

#Region "Method: GetFirstChildByType(Of T)"
    ''' <summary>
    ''' Returns the first child of type T of any class, or Nothing.
    ''' </summary>
    <Extension()>
    Public Function GetFirstChildByType(Of T As Telerik.WinControls.RadElement)(radElement As Telerik.WinControls.RadElement) As T
        Return GetFirstChild(Of T)(radElement, Nothing)
    End Function
#End Region 'Method: GetFirstChildByType(Of T)

#Region "Method: GetChildByTypeAndClass(Of T)"
    ''' <summary>
    ''' Returns the first child of type T whose Class equals className. An empty or Nothing
    ''' className matches any class.
    ''' </summary>
    <Extension()>
    Public Function GetChildByTypeAndClass(Of T As Telerik.WinControls.RadElement)(radElement As Telerik.WinControls.RadElement, className As String) As T
        Return GetFirstChild(Of T)(radElement, className)
    End Function
#End Region 'Method: GetChildByTypeAndClass(Of T)

#End Region 'Docking

#Region "Method: GetFirstChild(Of T)"
    ''' <summary>
    ''' Gets the children of type T from GetChildrenByType, then filters them by Class only when
    ''' className is not empty. It returns Nothing when the element is Nothing, has no such
    ''' children, or none matches. For example, FillPrimitive children with classes "A" and
    ''' "TabFill", searched for "TabFill", return the second one.
    ''' </summary>
    <Extension()>
    Private Function GetFirstChild(Of T As Telerik.WinControls.RadElement)(radElement As Telerik.WinControls.RadElement, className As String) As T
        Dim retVal As T = Nothing

        If radElement IsNot Nothing Then
            Dim retControls As IEnumerable(Of T) = radElement.GetChildrenByType(GetType(T))?.Cast(Of T)

            If retControls IsNot Nothing AndAlso retControls.Any Then

                If Not String.IsNullOrEmpty(className) Then
                    retVal = retControls.FirstOrDefault(Function(c) c.Class = className)
                Else
                    retVal = retControls.FirstOrDefault()
                End If


            End If
        End If

        Return retVal
    End Function
#End Region 'Method: GetFirstChild(Of T)

#Region "Method: GetNonPublicFieldByName(Of T)"
    ''' <summary>
    ''' Finds an instance non-public field by name on the runtime type and then on each base type in
    ''' turn. The walk is needed because GetField with NonPublic does not return private fields
    ''' declared on a base type. The search stops at the first type that declares the field. The
    ''' value is TryCast to T, so a field of another type gives Nothing just like a missing field.
    ''' source must not be Nothing, because its type is read first.
    ''' </summary>
    <Extension()>
    Public Function GetNonPublicFieldByName(Of T As Class)(source As Object, fieldName As String) As T
        Dim retVal As T = Nothing

        Dim sourceType As Type = source.GetType()
        Dim fieldInfo As Reflection.FieldInfo
        Dim foundField As Boolean = False

        Do

            fieldInfo = sourceType.GetField(fieldName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)

            If fieldInfo IsNot Nothing Then
                retVal = TryCast(fieldInfo.GetValue(source), T)
                foundField = True
            Else
                ' Object's BaseType is Nothing, which ends the loop when no type declares the
                ' field.
                sourceType = sourceType.BaseType
            End If

        Loop Until foundField OrElse sourceType Is Nothing

        Return retVal
    End Function
#End Region 'Method: GetNonPublicFieldByName(Of T)

#Region "Method: ApplyTextStyle"
    ''' <summary>
    ''' Does nothing when either the element or the font is Nothing. Otherwise it sets the font and
    ''' uses the font record's foreColor as the element's text color.
    ''' </summary>
    <Extension()>
    Public Sub ApplyTextStyle(tp As Telerik.WinControls.VisualElement, fontToApply As PTXmlFont)
        If tp Is Nothing OrElse fontToApply Is Nothing Then
            Return
        End If

        tp.Font = fontToApply.ToFont()
        tp.ForeColor = fontToApply.foreColor.ToColor
    End Sub
#End Region 'Method: ApplyTextStyle

#Region "Method: ApplyFillStyle"
    ''' <summary>
    ''' Does nothing when either argument is Nothing. backColor is always applied. The other three
    ''' colors are first reset to Transparent, so colors from a previously applied style do not
    ''' remain when the new style leaves them out.
    ''' </summary>
    <Extension()>
    Public Sub ApplyFillStyle(fp As Telerik.WinControls.Primitives.FillPrimitive, styleToApply As PTRadControlFillStyleData)
        If fp Is Nothing OrElse styleToApply Is Nothing Then
            Return
        End If

        fp.BackColor = styleToApply.backColor.ToColor
        fp.BackColor2 = System.Drawing.Color.Transparent
        fp.BackColor3 = System.Drawing.Color.Transparent
        fp.BackColor4 = System.Drawing.Color.Transparent
        If styleToApply.backColor2 IsNot Nothing Then
            fp.BackColor2 = styleToApply.backColor2.ToColor
        End If
        If styleToApply.backColor3 IsNot Nothing Then
            fp.BackColor3 = styleToApply.backColor3.ToColor
        End If
        If styleToApply.backColor4 IsNot Nothing Then
            fp.BackColor4 = styleToApply.backColor4.ToColor
        End If

        ' All five gradient settings are read through .Value on every call, whichever colors were
        ' supplied.
        fp.GradientStyle = styleToApply.gradientStyle.Value
        fp.GradientAngle = styleToApply.gradientAngle.Value
        fp.NumberOfColors = styleToApply.numberOfColors.Value
        fp.GradientPercentage = styleToApply.gradientPercentage.Value
        fp.GradientPercentage2 = styleToApply.gradientPercentage2.Value
    End Sub
#End Region 'Method: ApplyFillStyle

#Region "Method: ApplyXtraTabStyle"
    ''' <summary>
    ''' Sets the unselected style on the page's Header appearance and the selected style on
    ''' HeaderActive, each with font, text color and two back colors. There are no null checks, so
    ''' every sub-style and its font and colors must be filled in.
    ''' </summary>
    <Extension>
    Public Sub ApplyXtraTabStyle(tabPage As DevExpress.XtraTab.XtraTabPage, tabStyle As PTRadItemStyle)
        With tabPage.Appearance
            .Header.Font = tabStyle.unselectedStyle.font.ToFont
            .Header.ForeColor = tabStyle.unselectedStyle.font.foreColor.ToColor
            .Header.BackColor = tabStyle.unselectedStyle.backColor.ToColor
            .Header.BackColor2 = tabStyle.unselectedStyle.backColor2.ToColor

            .HeaderActive.Font = tabStyle.selectedStyle.font.ToFont
            .HeaderActive.ForeColor = tabStyle.selectedStyle.font.foreColor.ToColor
            .HeaderActive.BackColor = tabStyle.selectedStyle.backColor.ToColor
            .HeaderActive.BackColor2 = tabStyle.selectedStyle.backColor2.ToColor
        End With
    End Sub

    ''' <summary>
    ''' Applies the same header mapping to the control's page appearance as a whole. It also takes
    ''' the page client border color from the workspace window style rather than from tabStyle.
    ''' </summary>
    <Extension()>
    Public Sub ApplyXtraControlPageStyle(tabCtrl As DevExpress.XtraTab.XtraTabControl, tabStyle As PTRadItemStyle)
        With tabCtrl.AppearancePage
            .Header.Font = tabStyle.unselectedStyle.font.ToFont
            .Header.ForeColor = tabStyle.unselectedStyle.font.foreColor.ToColor
            .Header.BackColor = tabStyle.unselectedStyle.backColor.ToColor
            .Header.BackColor2 = tabStyle.unselectedStyle.backColor2.ToColor

            .HeaderActive.Font = tabStyle.selectedStyle.font.ToFont
            .HeaderActive.ForeColor = tabStyle.selectedStyle.font.foreColor.ToColor
            .HeaderActive.BackColor = tabStyle.selectedStyle.backColor.ToColor
            .HeaderActive.BackColor2 = tabStyle.selectedStyle.backColor2.ToColor

            .PageClient.BorderColor = Main.Main.workspace.styles.window.controlBorderColor.ToColor
        End With
    End Sub

#End Region 'Method: ApplyXtraTabStyle

#Region "Method: ApplyGroupBoxStyle"
    ''' <summary>
    ''' Uses the global workspace window style.
    ''' </summary>
    <Extension()>
    Public Sub ApplyGroupBoxStyle(groupBox As System.Windows.Forms.GroupBox)
        ApplyGroupBoxStyle(groupBox, Main.Main.workspace.styles.window)
    End Sub
#End Region 'Method: ApplyGroupBoxStyle

#Region "Method: ApplyGroupBoxStyle"
    ''' <summary>
    ''' Only the font and text color come from the style, and the text color is taken from the font
    ''' record.
    ''' </summary>
    <Extension()>
    Private Sub ApplyGroupBoxStyle(groupBox As System.Windows.Forms.GroupBox, style As PTWindowStyle)
        With style
            groupBox.Font = .font.ToFont
            groupBox.ForeColor = .font.foreColor.ToColor()
        End With
    End Sub
#End Region 'Method: ApplyGroupBoxStyle

#Region "Method: SetTooltip"
    ''' <summary>
    ''' Replaces the ToolStrip's tooltip by writing into its private property store. It reads the
    ''' "propertyStore" field, gets that object's SetObject method and the static PropToolTip key on
    ''' ToolStrip, then calls SetObject with the key and tt. If any of these cannot be found, the
    ''' method returns without changing the tooltip.
    ''' </summary>
    <Extension()>
    Public Sub SetToolTip(ts As ToolStrip, ByVal tt As PTStylableToolTip)
        ' This is set before the reflection steps, so tt is centered even when the replacement
        ' does not take place.
        tt.TextOptions = TextFormatFlags.HorizontalCenter

        Dim propertyStore As Object = GetNonPublicFieldByName(Of Object)(ts, "propertyStore")
        If propertyStore IsNot Nothing Then

            Dim setObjectMI As Reflection.MethodInfo = propertyStore.GetType.GetMethod("SetObject")
            If setObjectMI IsNot Nothing Then
                Dim toolTipPropFI As Reflection.FieldInfo = GetType(ToolStrip).GetField("PropToolTip", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
                If toolTipPropFI IsNot Nothing Then
                    ' PropToolTip is static, so its value is read with no instance.
                    setObjectMI.Invoke(propertyStore, {toolTipPropFI.GetValue(Nothing), tt})
                End If
            End If
        End If

    End Sub
#End Region

End Module
End Namespace
