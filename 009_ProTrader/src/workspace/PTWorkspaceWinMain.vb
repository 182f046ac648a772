' Captures and restores the state of the application's main window: its normal bounds, the main
' form style, the visibility and position of its thirteen tool strips, and its tabs with the
' selected one. SetFrom reads the form into these fields and into the workspace-wide style object.
' CopyToCore applies them back, and IsEqual compares the style and tool strips with a live form.
' Tool strip state sits in a PTWorkspaceWinMainToolbars holder whose Initialize fills in missing
' entries and records whether all of them were present. CopyToCore uses that flag to choose
' between moving the strips to their saved places and reading their current ones.
Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports ProTrader.Forms

Namespace workspace
Public Class PTWorkspaceWinMain
    Inherits PTWorkspaceWindow

    ''' <summary>
    ''' Stays Nothing until Initialize creates it. CopyToCore treats Nothing as having no saved tool
    ''' strip state and leaves the form's strips where they are.
    ''' </summary>
    Public toolBars As PTWorkspaceWinMainToolbars
    ''' <summary>
    ''' Exchanged as is with the form's normalWindowRect field in both directions.
    ''' </summary>
    Public normalWindowRect As Rectangle
    ''' <summary>The main window's tabs in their order, and the index of the selected one.</summary>
    <Xml.Serialization.XmlArrayItem("tab")> Public tabs As New List(Of PTWorkspaceWinMainTab)
    ''' <summary>
    ''' An index into MainTabStrip.Items. SetFrom stores the result of IndexOf, which is -1 when no
    ''' tab is selected, and CopyToCore ignores any value outside the item range.
    ''' </summary>
    Public selectedTab As Integer

    ''' <summary>
    ''' Sorts tool strips top to bottom, and left to right within the same Y. Example: strips at
    ''' (0,25) and (120,0) compare on Y first, 25 against 0, so the second strip sorts first. At
    ''' (50,0) and (10,0) the Y values tie, so X decides and (10,0) sorts first.
    ''' </summary>
    Private Function CompareLocation(ByVal toolStrip1 As ToolStrip, ByVal toolStrip2 As ToolStrip) As Integer
        If (toolStrip1.Location.Y.CompareTo(toolStrip2.Location.Y) = 0) Then
            Return toolStrip1.Location.X.CompareTo(toolStrip2.Location.X)
        Else
            Return toolStrip1.Location.Y.CompareTo(toolStrip2.Location.Y)
        End If
    End Function

    Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
        ' The base window state is applied first, then the style, the tool strips and the tabs, in
        ' that order.
        MyBase.CopyToCore(target)
        Dim mainForm As PTFormMain = CType(target, PTFormMain)
        With mainForm
            .normalWindowRect = Me.normalWindowRect

            ' The style comes from the workspace-wide styles and not from fields of this class.
            ' SetFrom writes into the same object, so the last capture decides what is applied
            ' here.
            Dim mainFormStyle As PTMainFormStyle = Main.Main.workspace.styles.mainForm

            .Font = mainFormStyle.font.ToFont
            .ForeColor = mainFormStyle.font.foreColor.ToColor
            .BackColor = mainFormStyle.backColor.ToColor
            .MainFormMenuStrip.Font = mainFormStyle.menuStyle.font.ToFont
            .MainFormMenuStrip.ForeColor = mainFormStyle.menuStyle.font.foreColor.ToColor
            .MainFormMenuStrip.BackColor = mainFormStyle.menuStyle.backColor.ToColor
            CType(.MainTabContextMenuStrip, System.Windows.Forms.ContextMenuStrip).Font = mainFormStyle.menuStyle.font.ToFont
            CType(.MainTabContextMenuStrip, System.Windows.Forms.ContextMenuStrip).ForeColor = mainFormStyle.menuStyle.font.foreColor.ToColor
            .StatusBar.BackColor = mainFormStyle.statusBarBackColor.ToColor
            .StatusBar.Font = mainFormStyle.statusBarFont.ToFont
            .StatusBar.ForeColor = mainFormStyle.statusBarFont.foreColor.ToColor

            ' With no saved tool strip state, default entries are created (all visible at 0,0 and
            ' flagged incomplete), and none of them is applied to the form in this call.
            If Me.toolBars Is Nothing Then
                Me.Initialize()
            Else
                With Me.toolBars
                    ' This must run before the entries are read. It replaces each missing entry
                    ' with a default one (visible, at 0,0), so none of the lines below meets
                    ' Nothing, and it sets bAllToolStripsAvailable. Visibility is applied in both
                    ' branches, so a strip whose entry was missing is made visible.
                    .Initialize()
                    mainForm.FileToolStrip.Visible = .file.visible
                    mainForm.QuotesToolStrip.Visible = .quotes.visible
                    mainForm.HistoryToolStrip.Visible = .historical.visible
                    mainForm.DealerToolStrip.Visible = .dealer.visible
                    mainForm.DealFlowToolStrip.Visible = .dealfeed.visible
                    mainForm.SettingsToolStrip.Visible = .settings.visible
                    mainForm.AccountsToolStrip.Visible = .accounts.visible
                    mainForm.AdjustmentsToolStrip.Visible = .adjustments.visible
                    mainForm.ReportsToolStrip.Visible = .reports.visible
                    mainForm.ChartsToolStrip.Visible = .charts.visible
                    mainForm.ToolsToolStrip.Visible = .tools.visible
                    mainForm.ContractSpecToolStrip.Visible = .contractspec.visible
                    mainForm.OrdersToolStrip.Visible = .orders.visible
                End With
                'copy toolbox location
                If Me.toolBars.bAllToolStripsAvailable Then
                    With Me.toolBars
                        ' Strips move to their saved places only when all thirteen entries were
                        ' present before Initialize; a default entry would otherwise put its strip
                        ' at (0,0). CopyTo sets visibility again along with the location.
                        .file.CopyTo(mainForm.FileToolStrip)
                        .quotes.CopyTo(mainForm.QuotesToolStrip)
                        .historical.CopyTo(mainForm.HistoryToolStrip)
                        .dealer.CopyTo(mainForm.DealerToolStrip)
                        .dealfeed.CopyTo(mainForm.DealFlowToolStrip)
                        .settings.CopyTo(mainForm.SettingsToolStrip)
                        .accounts.CopyTo(mainForm.AccountsToolStrip)
                        .adjustments.CopyTo(mainForm.AdjustmentsToolStrip)
                        .reports.CopyTo(mainForm.ReportsToolStrip)
                        .charts.CopyTo(mainForm.ChartsToolStrip)
                        .tools.CopyTo(mainForm.ToolsToolStrip)
                        .contractspec.CopyTo(mainForm.ContractSpecToolStrip)
                        .orders.CopyTo(mainForm.OrdersToolStrip)
                    End With
                    'set tabIndexes according to toolstrips location
                    Dim toolStrips As New System.Collections.Generic.List(Of System.Windows.Forms.ToolStrip)
                    ' The inner With has ended, so these members belong to mainForm, the outer
                    ' With target.
                    toolStrips.Add(.FileToolStrip)
                    toolStrips.Add(.QuotesToolStrip)
                    toolStrips.Add(.HistoryToolStrip)
                    toolStrips.Add(.DealerToolStrip)
                    toolStrips.Add(.DealFlowToolStrip)
                    toolStrips.Add(.SettingsToolStrip)
                    toolStrips.Add(.AccountsToolStrip)
                    toolStrips.Add(.AdjustmentsToolStrip)
                    toolStrips.Add(.ReportsToolStrip)
                    toolStrips.Add(.ChartsToolStrip)
                    toolStrips.Add(.ToolsToolStrip)
                    toolStrips.Add(.ContractSpecToolStrip)
                    toolStrips.Add(.OrdersToolStrip)

                    ' After sorting, TabIndex follows the on-screen order, row by row. Example:
                    ' strips at (0,0), (200,0) and (0,25) get TabIndex 0, 1 and 2.
                    toolStrips.Sort(AddressOf CompareLocation)
                    For index As Integer = 0 To toolStrips.Count - 1
                        toolStrips(index).TabIndex = index
                    Next
                    ' Only the local list is emptied; the strips stay on the form.
                    toolStrips.Clear()
                Else
                    With Me.toolBars
                        ' Some entries were missing, so no strip is moved. Every entry instead
                        ' takes the form's current visibility and location, which makes
                        ' bAllToolStripsAvailable true on the next Initialize, and a later restore
                        ' then moves the strips.
                        .file.SetFrom(mainForm.FileToolStrip)
                        .quotes.SetFrom(mainForm.QuotesToolStrip)
                        .historical.SetFrom(mainForm.HistoryToolStrip)
                        .dealer.SetFrom(mainForm.DealerToolStrip)
                        .dealfeed.SetFrom(mainForm.DealFlowToolStrip)
                        .settings.SetFrom(mainForm.SettingsToolStrip)
                        .accounts.SetFrom(mainForm.AccountsToolStrip)
                        .adjustments.SetFrom(mainForm.AdjustmentsToolStrip)
                        .reports.SetFrom(mainForm.ReportsToolStrip)
                        .charts.SetFrom(mainForm.ChartsToolStrip)
                        .tools.SetFrom(mainForm.ToolsToolStrip)
                        .contractspec.SetFrom(mainForm.ContractSpecToolStrip)
                        .orders.SetFrom(mainForm.OrdersToolStrip)
                    End With
                End If
            End If

            ' The tabs come back with their titles and order, the selected one selected.
            For Each tab As PTWorkspaceWinMainTab In Me.tabs
                .AddTab(tab.title)
            Next
            ' The range check keeps a stale index, or -1, from throwing; in that case the
            ' selection is left as it is.
            If Me.selectedTab >= 0 AndAlso Me.selectedTab < .MainTabStrip.Items.Count Then .MainTabStrip.SelectedTab = .MainTabStrip.Items(Me.selectedTab)
        End With
    End Sub

    Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
        ' The base state is captured first; the remaining steps fill the normal bounds, the shared
        ' style, the tool strips and the tabs.
        MyBase.SetFrom(source)
        Dim mainForm As ProTrader.Forms.PTFormMain = CType(source, ProTrader.Forms.PTFormMain)
        With mainForm
            Me.normalWindowRect = .normalWindowRect


            ' The captured style is stored in the workspace-wide styles object, which CopyToCore
            ' and IsEqual read back. Initialize is called on it before its nested font and color
            ' entries are set.
            Dim mainFormStyle As PTMainFormStyle = Main.Main.workspace.styles.mainForm
            mainFormStyle.Initialize()
            mainFormStyle.font.SetFrom(.Font)
            mainFormStyle.font.foreColor.SetFrom(.ForeColor)
            mainFormStyle.backColor.SetFrom(.BackColor)
            mainFormStyle.menuStyle.font.SetFrom(.MainFormMenuStrip.Font)
            mainFormStyle.menuStyle.font.foreColor.SetFrom(.MainFormMenuStrip.ForeColor)
            mainFormStyle.menuStyle.backColor.SetFrom(.MainFormMenuStrip.BackColor)

            ' Menu item font and colors are sampled from FileMenuItem alone, and the context menu
            ' item back color from AddNewTabMenuItem alone, as the values for all such items.
            mainFormStyle.menuStyle.itemFont.SetFrom(.FileMenuItem.Font)
            mainFormStyle.menuStyle.itemFont.foreColor.SetFrom(.FileMenuItem.ForeColor)
            mainFormStyle.menuStyle.itemBackColor.SetFrom(.FileMenuItem.BackColor)

            mainFormStyle.contextMenuItemBackColor.SetFrom(.AddNewTabMenuItem.BackColor)
            mainFormStyle.statusBarBackColor.SetFrom(.StatusBar.BackColor)
            mainFormStyle.statusBarFont.SetFrom(.StatusBar.Font)
            mainFormStyle.statusBarFont.foreColor.SetFrom(.StatusBar.ForeColor)


            With Me.toolBars
                ' Expects toolBars to exist already, created by Initialize or by CopyToCore. Its
                ' Initialize fills any missing entry, so every SetFrom below has a target, and
                ' after this block all thirteen entries are set.
                .Initialize()
                .file.SetFrom(mainForm.FileToolStrip)
                .quotes.SetFrom(mainForm.QuotesToolStrip)
                .historical.SetFrom(mainForm.HistoryToolStrip)
                .dealer.SetFrom(mainForm.DealerToolStrip)
                .dealfeed.SetFrom(mainForm.DealFlowToolStrip)
                .settings.SetFrom(mainForm.SettingsToolStrip)
                .accounts.SetFrom(mainForm.AccountsToolStrip)
                .adjustments.SetFrom(mainForm.AdjustmentsToolStrip)
                .reports.SetFrom(mainForm.ReportsToolStrip)
                .charts.SetFrom(mainForm.ChartsToolStrip)
                .tools.SetFrom(mainForm.ToolsToolStrip)
                .contractspec.SetFrom(mainForm.ContractSpecToolStrip)
                .orders.SetFrom(mainForm.OrdersToolStrip)
            End With

            ' The tab list is rebuilt from scratch on every capture. Only PTTabItem entries become
            ' tabs, in strip order, each with its text as title and the ids from WindowIds.
            Me.tabs.Clear()
            For Each tab As Controls.PTTabItem In .MainTabStrip.Items.OfType(Of Controls.PTTabItem)()
                Me.tabs.Add(New PTWorkspaceWinMainTab With {.title = tab.Text, .windows = tab.WindowIds()})
            Next
            ' IndexOf runs over all items of the tab strip; it returns -1 when nothing is
            ' selected.
            Me.selectedTab = .MainTabStrip.Items.IndexOf(.MainTabStrip.SelectedTab)
        End With

    End Sub

    Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
        If Not MyBase.IsEqual(source) Then
            Return False
        End If
        Dim mainForm As ProTrader.Forms.PTFormMain = CType(source, ProTrader.Forms.PTFormMain)
        With mainForm

            ' Compares against the shared style object, so the result depends on what the last
            ' main window capture wrote there. The first mismatch returns False and skips the
            ' remaining checks.
            Dim mainFormStyle As PTMainFormStyle = Main.Main.workspace.styles.mainForm
            If Not mainFormStyle.font.IsEqual(.Font) Then
                Return False
            End If
            If Not mainFormStyle.font.foreColor.IsEqual(.ForeColor) Then
                Return False
            End If
            If Not mainFormStyle.backColor.IsEqual(.BackColor) Then
                Return False
            End If
            If Not mainFormStyle.menuStyle.font.IsEqual(.MainFormMenuStrip.Font) Then
                Return False
            End If
            If Not mainFormStyle.menuStyle.font.foreColor.IsEqual(.MainFormMenuStrip.ForeColor) Then
                Return False
            End If
            If Not mainFormStyle.menuStyle.backColor.IsEqual(.MainFormMenuStrip.BackColor) Then
                Return False
            End If

            If Not mainFormStyle.menuStyle.itemFont.IsEqual(.FileMenuItem.Font) Then
                Return False
            End If
            If Not mainFormStyle.menuStyle.itemFont.foreColor.IsEqual(.FileMenuItem.ForeColor) Then
                Return False
            End If
            If Not mainFormStyle.menuStyle.itemBackColor.IsEqual(.FileMenuItem.BackColor) Then
                Return False
            End If

            If Not mainFormStyle.contextMenuItemBackColor.IsEqual(.AddNewTabMenuItem.BackColor) Then
                Return False
            End If
            If Not mainFormStyle.statusBarBackColor.IsEqual(.StatusBar.BackColor) Then
                Return False
            End If

            If (Not mainFormStyle.statusBarFont.IsEqual(.StatusBar.Font)) Then
                Return False
            End If
            If Not mainFormStyle.statusBarFont.foreColor.IsEqual(.StatusBar.ForeColor) Then
                Return False
            End If

            'compare toolbox position
            With Me.toolBars
                ' Each entry's IsEqual checks visibility, then Y, then X. toolBars must exist and
                ' be filled, as SetFrom or CopyToCore leave it.
                If Not .file.IsEqual(mainForm.FileToolStrip) Then
                    Return False
                End If
                If Not .quotes.IsEqual(mainForm.QuotesToolStrip) Then
                    Return False
                End If
                If Not .historical.IsEqual(mainForm.HistoryToolStrip) Then
                    Return False
                End If
                If Not .dealer.IsEqual(mainForm.DealerToolStrip) Then
                    Return False
                End If
                If Not .dealfeed.IsEqual(mainForm.DealFlowToolStrip) Then
                    Return False
                End If
                If Not .settings.IsEqual(mainForm.SettingsToolStrip) Then
                    Return False
                End If
                If Not .accounts.IsEqual(mainForm.AccountsToolStrip) Then
                    Return False
                End If
                If Not .adjustments.IsEqual(mainForm.AdjustmentsToolStrip) Then
                    Return False
                End If
                If Not .reports.IsEqual(mainForm.ReportsToolStrip) Then
                    Return False
                End If
                If Not .charts.IsEqual(mainForm.ChartsToolStrip) Then
                    Return False
                End If
                If Not .tools.IsEqual(mainForm.ToolsToolStrip) Then
                    Return False
                End If
                If Not .contractspec.IsEqual(mainForm.ContractSpecToolStrip) Then
                    Return False
                End If
                If Not .orders.IsEqual(mainForm.OrdersToolStrip) Then
                    Return False
                End If
            End With

        End With
        Return True
    End Function

    ''' <summary>
    ''' Creates toolBars with all-default entries only when it is missing. An existing holder, even
    ''' a partly filled one, is left as it is; CopyToCore's call to its Initialize fills the gaps.
    ''' </summary>
    Public Sub Initialize()
        If (Me.toolBars Is Nothing) Then
            Me.toolBars = New PTWorkspaceWinMainToolbars
            Me.toolBars.Initialize()
        End If
    End Sub

    ''' <summary>One tab of the main window: its title and the ids of the windows docked in it.</summary>
    Public Class PTWorkspaceWinMainTab
        Public title As String
        ''' <summary>
        ''' Filled from the tab's WindowIds when the window is captured; each id is written as an
        ''' "id" element.
        ''' </summary>
        <Xml.Serialization.XmlArrayItem("id")> Public windows As New List(Of Guid)
    End Class

    ''' <summary>
    ''' Saved visibility and position of one tool strip; a new entry is visible at (0,0).
    ''' </summary>
    Public Class PTWorkspaceWinMainToolbar
        Public visible As Boolean = True
        Public top As Integer = 0
        Public left As Integer

        ''' <summary>
        ''' Sets both visibility and location; CopyLocation below sets only the location.
        ''' </summary>
        Public Sub CopyTo(ByVal ptToolStrip As System.Windows.Forms.ToolStrip)
            ptToolStrip.Visible = Me.visible
            ptToolStrip.Location = New Point(Me.left, Me.top)
        End Sub

        Public Sub CopyLocation(ByRef ptToolStrip As System.Windows.Forms.ToolStrip)
            ptToolStrip.Location = New Point(Me.left, Me.top)
        End Sub

        ''' <summary>
        ''' Gives the same point that CopyTo and CopyLocation apply, built from left as X and top as
        ''' Y.
        ''' </summary>
        Public Function GetLocation() As System.Drawing.Point
            Return New Point(Me.left, Me.top)
        End Function
        ''' <summary>
        ''' Reads Visible from the live strip, which can differ from the value last assigned to it
        ''' if the strip's parent is hidden.
        ''' </summary>
        Public Sub SetFrom(ByVal ptToolStrip As System.Windows.Forms.ToolStrip)
            Me.visible = ptToolStrip.Visible()
            Me.top = ptToolStrip.Location.Y
            Me.left = ptToolStrip.Location.X
        End Sub
        ''' <summary>
        ''' Checks visibility, then top against Y, then left against X; the first difference returns
        ''' False.
        ''' </summary>
        Public Function IsEqual(ByVal ptToolStrip As System.Windows.Forms.ToolStrip) As Boolean
            If (Me.visible <> ptToolStrip.Visible()) Then
                Return False
            ElseIf (Me.top <> ptToolStrip.Location.Y) Then
                Return False
            ElseIf (Me.left <> ptToolStrip.Location.X) Then
                Return False
            End If
            Return True
        End Function

    End Class
    ''' <summary>
    ''' Holds one entry per main form tool strip, plus a flag telling whether all of them came in
    ''' already set.
    ''' </summary>
    Public Class PTWorkspaceWinMainToolbars
        ''' <summary>
        ''' Meaningful only after Initialize has run. It is True only when Initialize found all
        ''' thirteen entries present.
        ''' </summary>
        Public bAllToolStripsAvailable As Boolean = False
        Public file As PTWorkspaceWinMainToolbar
        Public quotes As PTWorkspaceWinMainToolbar
        Public historical As PTWorkspaceWinMainToolbar
        Public dealer As PTWorkspaceWinMainToolbar
        Public dealfeed As PTWorkspaceWinMainToolbar
        Public settings As PTWorkspaceWinMainToolbar
        Public accounts As PTWorkspaceWinMainToolbar
        Public adjustments As PTWorkspaceWinMainToolbar
        Public reports As PTWorkspaceWinMainToolbar
        Public charts As PTWorkspaceWinMainToolbar
        Public tools As PTWorkspaceWinMainToolbar
        Public contractspec As PTWorkspaceWinMainToolbar
        Public orders As PTWorkspaceWinMainToolbar

        ''' <summary>
        ''' The first pass starts the flag from whether file exists, and the AndAlso chain stops
        ''' checking once it turns False. The second pass creates a default for each missing entry.
        ''' Example: with only file and quotes set, the flag ends False and eleven defaults are
        ''' created; a second call then finds every entry set and returns True.
        ''' </summary>
        Public Sub Initialize()
            If file Is Nothing Then
                bAllToolStripsAvailable = False
            Else
                bAllToolStripsAvailable = True
            End If
            If bAllToolStripsAvailable AndAlso quotes Is Nothing Then
                bAllToolStripsAvailable = False
            End If
            If bAllToolStripsAvailable AndAlso historical Is Nothing Then
                bAllToolStripsAvailable = False
            End If
            If bAllToolStripsAvailable AndAlso dealer Is Nothing Then
                bAllToolStripsAvailable = False
            End If
            If bAllToolStripsAvailable AndAlso dealfeed Is Nothing Then
                bAllToolStripsAvailable = False
            End If
            If bAllToolStripsAvailable AndAlso settings Is Nothing Then
                bAllToolStripsAvailable = False
            End If
            If bAllToolStripsAvailable AndAlso accounts Is Nothing Then
                bAllToolStripsAvailable = False
            End If
            If bAllToolStripsAvailable AndAlso adjustments Is Nothing Then
                bAllToolStripsAvailable = False
            End If
            If bAllToolStripsAvailable AndAlso reports Is Nothing Then
                bAllToolStripsAvailable = False
            End If
            If bAllToolStripsAvailable AndAlso charts Is Nothing Then
                bAllToolStripsAvailable = False
            End If
            If bAllToolStripsAvailable AndAlso tools Is Nothing Then
                bAllToolStripsAvailable = False
            End If
            If bAllToolStripsAvailable AndAlso contractspec Is Nothing Then
                bAllToolStripsAvailable = False
            End If
            If bAllToolStripsAvailable AndAlso orders Is Nothing Then
                bAllToolStripsAvailable = False
            End If
            If Not bAllToolStripsAvailable Then
                If Me.file Is Nothing Then
                    Me.file = New PTWorkspaceWinMainToolbar
                End If
                If Me.quotes Is Nothing Then
                    Me.quotes = New PTWorkspaceWinMainToolbar
                End If
                If Me.historical Is Nothing Then
                    Me.historical = New PTWorkspaceWinMainToolbar
                End If
                If Me.dealer Is Nothing Then
                    Me.dealer = New PTWorkspaceWinMainToolbar
                End If
                If Me.dealfeed Is Nothing Then
                    Me.dealfeed = New PTWorkspaceWinMainToolbar
                End If
                If Me.settings Is Nothing Then
                    Me.settings = New PTWorkspaceWinMainToolbar
                End If
                If Me.accounts Is Nothing Then
                    Me.accounts = New PTWorkspaceWinMainToolbar
                End If
                If Me.adjustments Is Nothing Then
                    Me.adjustments = New PTWorkspaceWinMainToolbar
                End If
                If Me.reports Is Nothing Then
                    Me.reports = New PTWorkspaceWinMainToolbar
                End If
                If Me.charts Is Nothing Then
                    Me.charts = New PTWorkspaceWinMainToolbar
                End If
                If Me.tools Is Nothing Then
                    Me.tools = New PTWorkspaceWinMainToolbar
                End If
                If Me.contractspec Is Nothing Then
                    Me.contractspec = New PTWorkspaceWinMainToolbar
                End If
                If Me.orders Is Nothing Then
                    Me.orders = New PTWorkspaceWinMainToolbar
                End If
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Orders toolbar entries by their saved top, then left, the same order CompareLocation gives
    ''' for live strips. Equal positions return 0. Example: top 0 and left 50 against top 0 and left
    ''' 10 returns 1.
    ''' </summary>
    Private Class PTToolbarCompare
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            If (CType(x, PTWorkspaceWinMainToolbar).top > CType(y, PTWorkspaceWinMainToolbar).top) Then
                Return 1
            ElseIf (CType(x, PTWorkspaceWinMainToolbar).top < CType(y, PTWorkspaceWinMainToolbar).top) Then
                Return -1
            ElseIf (CType(x, PTWorkspaceWinMainToolbar).left > CType(y, PTWorkspaceWinMainToolbar).left) Then
                Return 1
            ElseIf (CType(x, PTWorkspaceWinMainToolbar).left < CType(y, PTWorkspaceWinMainToolbar).left) Then
                Return -1
            Else
                Return 0
            End If
        End Function

    End Class
End Class
End Namespace
