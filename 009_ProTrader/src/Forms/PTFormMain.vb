Imports ProTrader.Controls
Imports ProTrader.workspace
Imports Telerik.WinControls.Primitives
Imports Telerik.WinControls.UI.Docking

Namespace Forms

    ''' <summary>
    ''' The program's main window: the menu, the thirteen tool strips, the tabs, each with its own
    ''' dock for the windows opened in it, and the status bar. Its place, tool strips and tabs are
    ''' kept in the workspace's main window record. A menu or tool strip item whose screen is not
    ''' in the program yet stays disabled.
    ''' </summary>
    Public Class PTFormMain
        Inherits Form

        Friend ReadOnly MainFormMenuStrip As New PTMainFormMenuStrip
        Friend ReadOnly FileToolStrip, QuotesToolStrip, HistoryToolStrip, DealerToolStrip, DealFlowToolStrip, SettingsToolStrip,
            AccountsToolStrip, AdjustmentsToolStrip, ReportsToolStrip, ChartsToolStrip, ToolsToolStrip, ContractSpecToolStrip,
            OrdersToolStrip As New PTMainFormToolStrip
        Public FileMenuItem As ToolStripMenuItem
        Public ReadOnly StatusBar As New StatusStrip
        Public ReadOnly ActivityControl As New PTActivityControl
        ''' <summary>The trading site and the user logged in to it.</summary>
        Public ReadOnly ConnectionLabel As New ToolStripStatusLabel With {.Spring = True, .TextAlign = ContentAlignment.MiddleLeft}
        Public WithEvents MainTabStrip As New PTRadTabStrip With {.Dock = DockStyle.Fill}
        ''' <summary>Shown by the tab headers only: the docks and grids inside the tabs clear it for their own menus.</summary>
        Public ReadOnly MainTabContextMenuStrip As New PTContextMenuStrip
        Public WithEvents AddNewTabMenuItem As ToolStripMenuItem
        Public WithEvents RenameTabMenuItem As ToolStripMenuItem
        ''' <summary>The bounds of the window when it last stood neither maximised nor minimised.</summary>
        Public normalWindowRect As Rectangle

        ''' <summary>Raised every minute, for the option quotes to count their days to expiry again.</summary>
        Public Event OptionQuoteDaysToExpiryTimerTick As EventHandler

        Private WithEvents mDaysToExpiryTimer As New Timer With {.Interval = 60000}
        Private ReadOnly mToolStripPanel As New ToolStripPanel With {.Dock = DockStyle.Top}

        Public Sub New()
            Text = Application.ProductName
            Size = New Size(1024, 720)
            normalWindowRect = Bounds
            DealFlowToolStrip.Name = "menu.deal.flow"
            AdjustmentsToolStrip.Name = "menu.adjustments"
            ContractSpecToolStrip.Name = "ttip.tool.bar.button.report.contract.spec"
            FileMenuItem = AddMenu("menu.file", FileToolStrip)
            AddCommand(FileMenuItem, FileToolStrip, Main.Main.Strings.GetValue("title.new.workspace"), AddressOf NewWorkspace)
            FileMenuItem.DropDownItems.Add(New ToolStripSeparator)
            AddCommand(FileMenuItem, Nothing, Main.Main.Strings.GetValue("menu.exit"), Sub() Close())
            Dim quotes As ToolStripMenuItem = AddMenu("menu.quotes", QuotesToolStrip)
            AddCommand(quotes, QuotesToolStrip, Main.Main.Strings.GetValue("title.cash.quotes"),
                       Sub() OpenPTFormInWorkspace(New PTFormCashQuotes(False, True), GetType(PTWorkspaceWinCashQuotes)))
            AddCommand(quotes, QuotesToolStrip, Main.Main.Strings.GetValue("title.option.quotes"),
                       Sub() OpenPTFormInWorkspace(New PTFormOptionQuotes(False, True), GetType(PTWorkspaceWinOptionQuotes)))
            AddCommand(quotes, QuotesToolStrip, Main.Main.Strings.GetValue("title.option.quotes.sheet"),
                       Sub() OpenPTFormInWorkspace(New PTFormOptionQuotesSheet(False, True), GetType(PTWorkspaceWinOptionQuotesSheet)))
            ' Shown where the server's switch lets the user see the map, as its workspace window is.
            Dim showMap As Boolean = Main.Main.ptApplication IsNot Nothing AndAlso Main.Main.ptApplication.running AndAlso New PTWorkspaceWinOptionMap().IsWindowEnabled
            AddProductCommand(quotes, QuotesToolStrip, Main.Main.Strings.GetValue("title.option.map"), If(showMap, New Action(Of String)(AddressOf ShowOptionMap), Nothing))
            Dim history As ToolStripMenuItem = AddMenu("menu.history", HistoryToolStrip)
            AddCommand(history, HistoryToolStrip, Main.Main.Strings.GetValue("title.close.cancelled.positions"),
                       Sub() OpenPTFormInWorkspace(New PTFormClosedCancelledPositions(False, True), GetType(PTWorkspaceWinAccountsGrid)))
            AddCommand(history, HistoryToolStrip, Main.Main.Strings.GetValue("title.historic.cash.quotes"),
                       Sub() OpenPTFormInWorkspace(New PTFormHistoricalCashQuote(False, True), GetType(PTWorkspaceWinHistoricalCashQuotes)))
            AddCommand(history, HistoryToolStrip, Main.Main.Strings.GetValue("title.historic.option.quotes"),
                       Sub() OpenPTFormInWorkspace(New PTFormHistoricalOptionQuotes(False, True), GetType(PTWorkspaceWinHistoricalOptionQuotes)))
            Dim accounts As ToolStripMenuItem = AddMenu("menu.accounts", AccountsToolStrip)
            AddCommand(accounts, AccountsToolStrip, Main.Main.Strings.GetValue("title.accounts"), Sub() OpenPTFormInWorkspace(New PTFormAccounts(False, True), GetType(PTWorkspaceWinAccountsGrid)))
            AddCommand(accounts, AccountsToolStrip, Main.Main.Strings.GetValue("title.account.summary"), Sub() OpenPTFormInWorkspace(New PTFormAccountSummary(False, True), GetType(PTWorkspaceWinAccountsGrid)))
            AddCommand(accounts, AccountsToolStrip, Main.Main.Strings.GetValue("title.open.positions"), Sub() OpenPTFormInWorkspace(New PTFormOpenPositions(False, True), GetType(PTWorkspaceWinOpenPositions)))
            Dim orders As ToolStripMenuItem = AddMenu("menu.orders", OrdersToolStrip)
            AddCommand(orders, OrdersToolStrip, Main.Main.Strings.GetValue("title.order.form"), AddressOf ShowOrderForm)
            AddCommand(orders, OrdersToolStrip, Main.Main.Strings.GetValue("title.alerts"),
                       Sub() OpenPTFormInWorkspace(New PTFormAlerts(False, True), GetType(PTWorkspaceWinAlerts)))
            Dim reports As ToolStripMenuItem = AddMenu("menu.reports", ReportsToolStrip)
            AddCommand(reports, ReportsToolStrip, Main.Main.Strings.GetValue("title.reports"),
                       Sub() OpenPTFormInWorkspace(New PTFormReports(False, True), GetType(PTWorkspaceWinReports)))
            AddCommand(reports, ContractSpecToolStrip, Main.Main.Strings.GetValue("ttip.tool.bar.button.report.contract.spec"),
                       Sub() OpenPTFormInWorkspace(New PTFormReports(False, True) With {.contractSpecification = True}, GetType(PTWorkspaceWinReports)))
            AddProductCommand(AddMenu("menu.charts", ChartsToolStrip), ChartsToolStrip, Main.Main.Strings.GetValue("menu.show.chart.titlecase"),
                              Sub(product) Utilities.PTChartManager.LaunchChart(product, Models.PriceBarDurationCommandIDs.Daily))
            Dim tools As ToolStripMenuItem = AddMenu("menu.tools", ToolsToolStrip)
            Dim toolKeys As String() = {"label.option.calculator.titlecase", "label.margin.calculator.titlecase",
                                        "label.volatility.pricing.model.titlecase", "label.risk.manager.titlecase", "label.strategy.optimizer.titlecase"}
            For Each toolType As PTFormFXTools.FXToolTypes In [Enum].GetValues(GetType(PTFormFXTools.FXToolTypes))
                Dim tool As PTFormFXTools.FXToolTypes = toolType
                Dim open As EventHandler = Nothing
                ' A tool the user may not see stays disabled.
                If Main.Main.ptApplication IsNot Nothing AndAlso Main.Main.ptApplication.running AndAlso Main.Main.ptApplication.FXToolTypeVisible(tool) Then
                    open = Sub() OpenPTFormInWorkspace(New PTFormFXTools(False, True, tool, String.Empty), GetType(PTWorkspaceWinFXTools))
                End If
                AddCommand(tools, ToolsToolStrip, Main.Main.Strings.GetValue(toolKeys(tool)), open)
            Next
            Dim dealer As ToolStripMenuItem = AddMenu("menu.dealer", DealerToolStrip)
            AddCommand(dealer, DealerToolStrip, Main.Main.Strings.GetValue("title.routes"),
                       Sub() OpenPTFormInWorkspace(New PTFormLiquidityProviders(False, True), GetType(PTWorkspaceWinLiquidityProviders)))
            AddCommand(dealer, DealerToolStrip, Main.Main.Strings.GetValue("title.configurations"),
                       Sub() OpenPTFormInWorkspace(New PTFormConfiguration(False, True), GetType(PTWorkspaceWinConfiguration)))
            Dim settings As ToolStripMenuItem = AddMenu("menu.settings", SettingsToolStrip)
            AddCommand(settings, SettingsToolStrip, Main.Main.Strings.GetValue("title.customize.display"),
                       Sub() ShowModal(New PTFormPreferences(False, False) With {.workspaceWindow = Main.Main.workspace.preferencesForm}))
            AddCommand(settings, SettingsToolStrip, Main.Main.Strings.GetValue("title.trading.defaults"), Sub() ShowModal(New PTFormTradingDefaults(False, False)))
            AddCommand(settings, SettingsToolStrip, Main.Main.Strings.GetValue("label.edit.lot.size.titlecase"), Sub() ShowModal(New PTLotSizeEditDialog(False, False)))
            AddToolbarsMenu(settings)
            AddCommand(AddMenu("menu.help", Nothing), Nothing, Main.Main.Strings.AboutTitle(Application.ProductName), Sub() ShowModal(New PTFormAbout(False, False)))
            For Each row As ToolStrip() In {New ToolStrip() {FileToolStrip, QuotesToolStrip, HistoryToolStrip},
                                            New ToolStrip() {AccountsToolStrip, OrdersToolStrip, ReportsToolStrip, ContractSpecToolStrip, ChartsToolStrip},
                                            New ToolStrip() {SettingsToolStrip, DealerToolStrip, DealFlowToolStrip, AdjustmentsToolStrip},
                                            New ToolStrip() {ToolsToolStrip}}
                Dim rowIndex As Integer = mToolStripPanel.Rows.Length
                For Each strip As ToolStrip In row
                    strip.Size = strip.GetPreferredSize(Size.Empty)
                    mToolStripPanel.Join(strip, rowIndex)
                Next
            Next

            AddNewTabMenuItem = New ToolStripMenuItem(Main.Main.Strings.GetValue("menu.add.new.tab"))
            RenameTabMenuItem = New ToolStripMenuItem(Main.Main.Strings.GetValue("title.tab.title.edit.dialog"))
            MainTabContextMenuStrip.Items.AddRange({AddNewTabMenuItem, RenameTabMenuItem})
            AddHandler MainTabContextMenuStrip.Closed, Sub() MainTabStrip.ContextMenuStrip = Nothing

            ActivityControl.SetImages(TrafficImages())
            Dim trading As Base.PTApplication = Main.Main.ptApplication
            If trading IsNot Nothing AndAlso trading.running Then
                ConnectionLabel.Text = Main.Main.Strings.GetValueWithParms("status.connected", New Object() {trading.siteName, DirectCast(trading.bridgeTrader, CBridgeTrader).FullName})
            End If
            StatusBar.Items.Add(ConnectionLabel)
            StatusBar.Items.Add(New ToolStripControlHost(ActivityControl) With {.AutoSize = False, .Size = New Size(16, 16)})
            AddHandler Base.PTInternet.OnBeforeGetURL, AddressOf Internet_OnBeforeGetURL
            AddHandler Base.PTInternet.OnAfterGetURL, AddressOf Internet_OnAfterGetURL

            MainMenuStrip = MainFormMenuStrip
            Controls.AddRange(New Control() {MainTabStrip, StatusBar, mToolStripPanel, MainFormMenuStrip})
        End Sub

        ''' <summary>Whether the deal flow tool strip is shown, which makes the deal feed's style worth editing.</summary>
        Public Shared Function DealFeedToolbarIsVisible() As Boolean
            Return Main.Main.mainForm IsNot Nothing AndAlso Main.Main.mainForm.DealFlowToolStrip.Visible
        End Function

#Region "Menus"

        Private Function AddMenu(ByVal key As String, ByVal toolStrip As ToolStrip) As ToolStripMenuItem
            Dim menu As New ToolStripMenuItem(Main.Main.Strings.GetValue(key))
            MainFormMenuStrip.Items.Add(menu)
            If toolStrip IsNot Nothing Then toolStrip.Name = key
            Return menu
        End Function

        ''' <summary>An item of the menu and a button of the tool strip; with no click they stay disabled.</summary>
        Private Sub AddCommand(ByVal menu As ToolStripMenuItem, ByVal toolStrip As ToolStrip, ByVal text As String, ByVal click As EventHandler)
            Dim item As New ToolStripMenuItem(text) With {.Enabled = click IsNot Nothing}
            menu.DropDownItems.Add(item)
            If click IsNot Nothing Then AddHandler item.Click, click
            If toolStrip Is Nothing Then Return
            Dim button As New ToolStripButton(item.Text) With {.Enabled = item.Enabled, .DisplayStyle = ToolStripItemDisplayStyle.Text}
            toolStrip.Items.Add(button)
            If click IsNot Nothing Then AddHandler button.Click, click
        End Sub

        ''' <summary>A new order ticket, to be set up (IOrderForm.InitializeForm) and shown (DisplayForm) in the workspace.</summary>
        Public Function GetOrderForm() As Base.IOrderForm
            Return New PTFormOrder(False, True)
        End Function

        ''' <summary>A ticket for any product, cash or option, buying or selling.</summary>
        Private Sub ShowOrderForm(ByVal sender As Object, ByVal e As EventArgs)
            Dim ticket As Base.IOrderForm = GetOrderForm()
            ticket.InitializeForm(Models.PTOrderOperationType.CashBuySellJump)
            ticket.DisplayForm()
        End Sub

        ''' <summary>
        ''' An item of the menu and a drop-down of the tool strip listing the company's products, each
        ''' opening its screen (Show chart: its daily chart); with no open they stay disabled.
        ''' </summary>
        Private Sub AddProductCommand(ByVal menu As ToolStripMenuItem, ByVal toolStrip As ToolStrip, ByVal text As String, ByVal open As Action(Of String))
            Dim item As New ToolStripMenuItem(text) With {.Enabled = open IsNot Nothing}
            Dim button As New ToolStripDropDownButton(text) With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .Enabled = item.Enabled}
            Dim trading As Base.PTApplication = Main.Main.ptApplication
            If trading IsNot Nothing AndAlso open IsNot Nothing Then
                For Each symbol As Models.PTListItem(Of String) In trading.companySymbols
                    Dim product As String = symbol.value
                    Dim click As EventHandler = Sub() open(product)
                    item.DropDownItems.Add(symbol.display, Nothing, click)
                    button.DropDownItems.Add(symbol.display, Nothing, click)
                Next
            End If
            menu.DropDownItems.Add(item)
            toolStrip.Items.Add(button)
        End Sub

        ''' <summary>The option map of the product, for the user's tickets, in the workspace.</summary>
        Private Sub ShowOptionMap(ByVal product As String)
            Dim map As New PTFormOptionMap(False, True)
            map.InitializeForm(Main.Main.GetUserOperationType(), product)
            map.DisplayForm()
        End Sub

        ''' <summary>Shows the dialog over the main window, then disposes of it; how it was closed.</summary>
        Private Function ShowModal(ByVal dialog As Form) As DialogResult
            Using dialog
                Return dialog.ShowDialog(Me)
            End Using
        End Function

        ''' <summary>
        ''' The template the user picks in the new workspace dialog replaces the workspace's windows.
        ''' A dialog that cannot be made (its wizards are WPF, which Mono lacks) is shown as an error.
        ''' </summary>
        Private Sub NewWorkspace(ByVal sender As Object, ByVal e As EventArgs)
            Try
                Dim dialog As PTFormNew = NewWorkspaceDialog()
                If ShowModal(dialog) = DialogResult.OK Then LoadTemplate(dialog.selectedTemplate)
            Catch ex As Exception
                Models.Application.ApplicationModel.AppMsgBox.ErrorMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Apart from NewWorkspace: where the dialog's type cannot load (Mono, no WPF hosts), the
        ''' method that makes it fails as it is compiled, so this one fails inside NewWorkspace's Try.
        ''' </summary>
        Private Shared Function NewWorkspaceDialog() As PTFormNew
            Return New PTFormNew(False, False)
        End Function

        ''' <summary>
        ''' Closes the workspace's windows and opens the template's instead (a blank one has none), as
        ''' a workspace load opens its group, the group marked as from the template.
        ''' </summary>
        Public Sub LoadTemplate(ByVal template As PTWorkspaceTemplate)
            Main.Main.workspace.mainGroup.CloseForms()
            Main.Main.workspace.mainGroup = template.NewGroup()
            Main.Main.workspace.mainGroup.OpenForms(AddressOf DisplayForm)
            Main.Main.workspace.changed = True
        End Sub

        ''' <summary>One checked item a tool strip: unchecking it hides the strip.</summary>
        Private Sub AddToolbarsMenu(ByVal menu As ToolStripMenuItem)
            Dim toolbars As New ToolStripMenuItem(Main.Main.Strings.GetValue("menu.toolbars"))
            menu.DropDownItems.Add(toolbars)
            For Each strip As ToolStrip In ToolStrips()
                Dim item As New ToolStripMenuItem(Main.Main.Strings.GetValue(strip.Name)) With {.CheckOnClick = True, .Tag = strip}
                AddHandler item.Click, Sub() strip.Visible = item.Checked
                toolbars.DropDownItems.Add(item)
            Next
            AddHandler toolbars.DropDownOpening, Sub()
                                                     For Each item As ToolStripMenuItem In toolbars.DropDownItems
                                                         item.Checked = CType(item.Tag, ToolStrip).Visible
                                                     Next
                                                 End Sub
        End Sub

        Friend Function ToolStrips() As PTMainFormToolStrip()
            Return {FileToolStrip, QuotesToolStrip, HistoryToolStrip, DealerToolStrip, DealFlowToolStrip, SettingsToolStrip, AccountsToolStrip,
                    AdjustmentsToolStrip, ReportsToolStrip, ChartsToolStrip, ToolsToolStrip, ContractSpecToolStrip, OrdersToolStrip}
        End Function

#End Region

#Region "Tabs and windows"

        ''' <summary>Adds a tab at the end and returns it.</summary>
        Public Function AddTab(ByVal title As String) As PTTabItem
            Dim tab As New PTTabItem(title)
            AddHandler tab.DockManager.EditWindowCaptionClick, AddressOf Dock_EditWindowCaptionClick
            AddHandler tab.DockManager.Changed, Sub() Main.Main.workspace.changed = True
            MainTabStrip.Items.Add(tab)
            ApplyTabStyles()
            Return tab
        End Function

        ''' <summary>
        ''' Shows the form in the tab that held its window when the workspace was saved, else in
        ''' the selected tab.
        ''' </summary>
        Public Sub DisplayForm(ByVal form As Form, ByVal id As Guid)
            Dim index As Integer = Main.Main.workspace.mainWindow.tabs.FindIndex(Function(t) t.windows.Contains(id))
            If index >= 0 AndAlso index < MainTabStrip.Items.Count Then MainTabStrip.SelectedTab = MainTabStrip.Items(index)
            CType(MainTabStrip.SelectedTab, PTTabItem).Positioner.DisplayForm(form, id)
        End Sub

        ''' <summary>Opens a form the user asked for as a new window of the workspace.</summary>
        Public Sub OpenPTFormInWorkspace(ByVal form As Form, ByVal windowType As Type)
            Dim group As PTWorkspaceWindowGroup = Main.Main.workspace.mainGroup
            Dim id As Guid = group.GetNewFormId()
            group.AddForm(form, windowType, id)
            Main.Main.workspace.changed = True
            DisplayForm(form, id)
        End Sub

        Private Sub MainTabStrip_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MainTabStrip.MouseDown
            If e.Button = MouseButtons.Right Then MainTabStrip.ContextMenuStrip = MainTabContextMenuStrip
        End Sub

        Private Sub MainTabStrip_TabSelected(ByVal sender As Object, ByVal args As Telerik.WinControls.UI.TabEventArgs) Handles MainTabStrip.TabSelected
            ApplyTabStyles()
        End Sub

        Private Sub AddNewTabMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AddNewTabMenuItem.Click
            MainTabStrip.SelectedTab = AddTab(Main.Main.Strings.GetValue("title.new.tab"))
            Main.Main.workspace.changed = True
        End Sub

        Private Sub RenameTabMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RenameTabMenuItem.Click
            Dim tab As PTTabItem = CType(MainTabStrip.SelectedTab, PTTabItem)
            Using dialog As New PTTabTitleEditDialog(PTTabTitleEditDialog.TargetType.Tab)
                dialog.Title = tab.Text
                If dialog.ShowDialog(Me) = DialogResult.OK AndAlso dialog.Title.Trim().Length > 0 Then
                    tab.Text = dialog.Title.Trim()
                    Main.Main.workspace.changed = True
                End If
            End Using
        End Sub

        ''' <summary>Renames a docked window; the title then stays when the language changes.</summary>
        Private Sub Dock_EditWindowCaptionClick(ByVal sender As Object, ByVal e As EventArgs)
            Dim window As DockWindow = TryCast(sender, DockWindow)
            If window Is Nothing OrElse Not window.HasChildren Then Return
            Dim form As Control = window.Controls(0)
            Using dialog As New PTTabTitleEditDialog(PTTabTitleEditDialog.TargetType.Window, window)
                dialog.Title = form.Text
                If dialog.ShowDialog(Me) = DialogResult.OK AndAlso dialog.Title.Trim().Length > 0 Then
                    form.Text = dialog.Title.Trim()
                    window.SetCaption(form.Text)
                    Dim settings As FormSettings = TryCast(form.Tag, FormSettings)
                    If settings IsNot Nothing Then settings.TitleSetByUser = True
                End If
            End Using
        End Sub

#End Region

#Region "Workspace and style"

        ''' <summary>Restores the window, its tool strips and tabs from the workspace, then opens its windows.</summary>
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            Main.Main.workspace.mainWindow.CopyTo(Me)
            If MainTabStrip.Items.Count = 0 Then AddTab(Main.Main.Strings.GetValue("title.new.tab"))
            UpdateStyle()
            Dim selected As Telerik.WinControls.RadItem = MainTabStrip.SelectedTab
            Main.Main.workspace.mainGroup.OpenForms(AddressOf DisplayForm)
            MainTabStrip.SelectedTab = selected
            mDaysToExpiryTimer.Start()
            MyBase.OnLoad(e)
        End Sub

        Protected Overrides Sub OnShown(ByVal e As EventArgs)
            MyBase.OnShown(e)
            ActivityControl.StartAnimation()
        End Sub

        ''' <summary>Records the window, its tool strips and tabs, then saves the workspace and the configuration.</summary>
        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            MyBase.OnFormClosing(e)
            If e.Cancel Then Return
            Main.Main.workspace.mainWindow.SetFrom(Me)
            Main.Main.workspace.Save(Main.Main.config.userWorkspaceFile)
            Main.Main.config.Save()
            mDaysToExpiryTimer.Stop()
            ActivityControl.StopAnimation()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            If WindowState = FormWindowState.Normal Then normalWindowRect = Bounds
        End Sub

        Protected Overrides Sub OnMove(ByVal e As EventArgs)
            MyBase.OnMove(e)
            If WindowState = FormWindowState.Normal Then normalWindowRect = Bounds
        End Sub

        ''' <summary>Takes the styles saved last (the user's workspace file, else the shipped one) in place of the current ones.</summary>
        Public Sub ReloadWorkspaceStyles()
            Main.Main.workspace.styles = PTWorkspace.Load(Main.Main.config.userWorkspaceFile, Main.Main.config.defaultStylesFile).styles
        End Sub

        ''' <summary>Applies the workspace's main form, menu, tab and dock styles.</summary>
        Public Sub UpdateStyle()
            Dim style As PTMainFormStyle = Main.Main.workspace.styles.mainForm
            Font = style.font.ToFont
            ForeColor = style.font.foreColor.ToColor
            BackColor = style.backColor.ToColor
            MainFormMenuStrip.Font = style.menuStyle.font.ToFont
            MainFormMenuStrip.ForeColor = style.menuStyle.font.foreColor.ToColor
            MainFormMenuStrip.BackColor = style.menuStyle.backColor.ToColor
            MainFormMenuStrip.UpdateStyle()
            For Each item As ToolStripItem In MainFormMenuStrip.Items
                item.Font = style.menuStyle.itemFont.ToFont
                item.ForeColor = style.menuStyle.itemFont.foreColor.ToColor
                item.BackColor = style.menuStyle.itemBackColor.ToColor
            Next
            For Each strip As PTMainFormToolStrip In ToolStrips()
                strip.UpdateStyle()
                strip.Font = style.menuStyle.itemFont.ToFont
            Next
            MainTabContextMenuStrip.Font = style.menuStyle.font.ToFont
            MainTabContextMenuStrip.ForeColor = style.menuStyle.font.foreColor.ToColor
            For Each item As ToolStripItem In MainTabContextMenuStrip.Items
                item.Font = style.contextMenuItemFont.ToFont
                item.BackColor = style.contextMenuItemBackColor.ToColor
            Next
            StatusBar.BackColor = style.statusBarBackColor.ToColor
            StatusBar.Font = style.statusBarFont.ToFont
            StatusBar.ForeColor = style.statusBarFont.foreColor.ToColor
            ApplyTabStyles()
            For Each tab As PTTabItem In MainTabStrip.Items
                tab.DockManager.ApplySplitterStyles()
            Next
        End Sub

        Private Sub ApplyTabStyles()
            Dim styles As PTWorkspaceStyles = Main.Main.workspace.styles
            MainTabStrip.BackColor = styles.radTabStrip.backColor.ToColor
            MainTabStrip.TabStripElement.TabStripHeadFill.ApplyFillStyle(styles.radTabStrip.emptyStyle)
            For Each tab As PTTabItem In MainTabStrip.Items
                Dim style As PTRadControlFillStyleData = If(tab Is MainTabStrip.SelectedTab, styles.radItem.selectedStyle, styles.radItem.unselectedStyle)
                tab.GetChildByTypeAndClass(Of FillPrimitive)("TabFill").ApplyFillStyle(style)
                tab.TextPrimitive.ApplyTextStyle(style.font)
                tab.GetFirstChildByType(Of BorderPrimitive)().ForeColor = styles.radItem.borderColor.ToColor
            Next
            MainTabStrip.Invalidate()
        End Sub

        Private Sub DaysToExpiryTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mDaysToExpiryTimer.Tick
            RaiseEvent OptionQuoteDaysToExpiryTimerTick(Me, e)
        End Sub

#End Region

#Region "Traffic"

        ''' <summary>The traffic light's pictures: grey when idle, green down, amber up, red both ways.</summary>
        Private Function TrafficImages() As ImageList
            Dim images As New ImageList With {.ImageSize = New Size(16, 16)}
            For Each color As Color In {Color.Gray, Color.LimeGreen, Color.Orange, Color.Red}
                Dim image As New Bitmap(16, 16)
                Using g As Graphics = Graphics.FromImage(image), brush As New SolidBrush(color)
                    g.FillEllipse(brush, 3, 3, 10, 10)
                End Using
                images.Images.Add(image)
            Next
            ActivityControl.indexNone = 0
            ActivityControl.indexDonwloadFirst = 1 : ActivityControl.indexDonwloadLast = 1
            ActivityControl.indexUploadFirst = 2 : ActivityControl.indexUploadLast = 2
            ActivityControl.indexUploaDownloadFirst = 3 : ActivityControl.indexUploadDonwloadLast = 3
            Return images
        End Function

        Private Sub Internet_OnBeforeGetURL()
            ActivityControl.TrafficStarts(Base.PTInternet.PTTraffic.downloading)
        End Sub

        Private Sub Internet_OnAfterGetURL()
            ActivityControl.TrafficEnds(Base.PTInternet.PTTraffic.downloading)
        End Sub

#End Region

    End Class

    ''' <summary>The main window's menu, in the workspace's menu style.</summary>
    Friend Class PTMainFormMenuStrip
        Inherits PTMainMenuStripBase

        Public Overrides ReadOnly Property MainMenuStyle As PTMainMenuStyle
            Get
                Return Main.Main.workspace.styles.mainForm.menuStyle
            End Get
        End Property
    End Class

    ''' <summary>A tool strip of the main window, in the workspace's menu style.</summary>
    Friend Class PTMainFormToolStrip
        Inherits PTToolStripBase

        Public Overrides ReadOnly Property MainMenuStyle As PTMainMenuStyle
            Get
                Return Main.Main.workspace.styles.mainForm.menuStyle
            End Get
        End Property
    End Class

End Namespace
