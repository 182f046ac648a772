' Shows the workspace's price alerts in a grid and lets the user add, edit and delete them through
' a context menu or a double-click. The constructor creates the columns once. Rows are rebuilt by
' merging the alert list into the grid, keyed by alert id, whenever the language changes or the
' workspace alert collection raises OnChange. Adding goes through a separate alert dialog, and
' only a confirmed add changes the collection. Both adds and deletes then pass the whole alert
' list to the application's alert manager.
Imports ProTrader.Controls
Imports DevExpress.Utils

Namespace Forms
Public Class PTFormAlerts
    Inherits PTForm

    ''' <summary>
    ''' Counts open forms across the process: OnLoadCore adds one and the FormClosed handler
    ''' subtracts one.
    ''' </summary>
    Public Shared instances As Integer = 0

#Region " Initialize Components "
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        CreateGridColumns()
    End Sub
#End Region

#Region " Properties "
    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.alerts")
        End Get
    End Property
#End Region

#Region " GUI Event Handlers "
    Protected Sub CreateGridColumns()

        ' Without string resources the method returns before any column or layout is created.
        If mStrings Is Nothing Then Return

        Me.PtGridView.OptionsFilter.AllowFilterEditor = True
        ' This hidden id column is the merge key in CreateGridRows and the lookup key for delete,
        ' edit and double-click.
        Me.PtGridView.CreateDataColumn("id", GetType(System.String), Nothing, HorzAlignment.Far, ptGridColumnType.NotShownInGrid)
        Me.PtGridView.CreateDataColumn("col.product", GetType(String), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 0)
        ' Buy/sell and option type store resource keys such as lbl.order.buy rather than display
        ' text, formatted with ResourceDisplayString.
        Me.PtGridView.CreateDataColumn("col.buy.or.sell", GetType(String), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, 1)
        ' The trailing argument names another column in the same row: col.product for the price
        ' here, and the hidden strike_precision column for the strike.
        Me.PtGridView.CreateDataColumn("col.price", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 2, , , , , "col.product")
        Me.PtGridView.CreateDataColumn("col.option.type", GetType(String), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, 5)
        Me.PtGridView.CreateDataColumn("col.expiry", GetType(Date), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 4)
        ' Filled per row only for options, from GetStrikeDecimalPlaces.
        Me.PtGridView.CreateDataColumn("strike_precision", GetType(Object), Nothing, HorzAlignment.Far, ptGridColumnType.NotShownInGrid)
        Me.PtGridView.CreateDataColumn("col.strike", GetType(Decimal), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.StrikePriceString, False, 6, , , , , "strike_precision")
        Me.PtGridView.CreateDataColumn("col.date.created", GetType(DateTime), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.DateFormatWithShortDate, False, 7)

        Me.PtGridView.CreateLayout(Windows.Forms.DockStyle.Fill, DevExpress.Utils.WordWrap.Wrap)

    End Sub

    '
    ' Convert the price alerts from the workspace to grid data and Add
    ' them to the Price Alerts grid.
    '
    Public Sub CreateGridRows(ByVal bestfit As Boolean)

        ' First pass: each id already in the grid maps to a key-only entry. The second loop
        ' overwrites entries for alerts still in the workspace, so any key-only entry left over is
        ' for an alert no longer there.
        Dim existingRows As New Dictionary(Of String, PTGridDEView.bulkMatchUpdateData)
        For i As Integer = 0 To Me.PtGridView.DataRowCount - 1
            Dim row As New PTGridRow
            row.Item("id") = Me.PtGridView.GetRowCellValue(i, "id").ToString
            existingRows.Item(row.Item("id").ToString) = New PTGridDEView.bulkMatchUpdateData(row)
        Next

        ' Second pass: one full row per workspace alert.
        For Each alert As ProTrader.Base.PTPriceAlert In Main.Main.workspace.priceAlerts.items
            Dim row_key As New PTGridRow
            row_key.Item("id") = alert.alertID
            Dim row As New PTGridRow
            row.Item("id") = alert.alertID
            row.Item("col.product") = alert.productLongName
            ' Defaults to buy and switches to sell only when isSell is set.
            row.Item("col.buy.or.sell") = "lbl.order.buy"
            row.Item("col.price") = alert.price
            row.Item("col.date.created") = alert.dateCreated

            If alert.isSell Then
                row.Item("col.buy.or.sell") = "lbl.order.sell"
            End If

            ' For non-option alerts, strike, expiry, option type and strike_precision are left
            ' unset in the row.
            If alert.isOption Then
                row.Item("strike_precision") = Models.Application.ApplicationModel.GetStrikeDecimalPlaces(alert.productLongName, alert.expiry)
                row.Item("col.strike") = alert.strike
                row.Item("col.option.type") = "lbl.order.type.call"
                If alert.isPut Then
                    row.Item("col.option.type") = "lbl.order.type.put"
                End If

                row.Item("col.expiry") = alert.expiry
            End If

            ' Insert or update?
            existingRows.Item(alert.alertID) = New PTGridDEView.bulkMatchUpdateData(row_key, row, True)
        Next

        ' bestfit is True from UpdateLanguage and False from the OnChange handler.
        Me.PtGridView.MergeData(existingRows.Values.ToList, bestfit)

    End Sub

    '
    ' This form is loaded.
    '
    Dim mWaveFile As New Base.PTWaveFile
    Protected Overrides Sub OnLoadCore()

        Forms.PTFormAlerts.instances += 1

        ' UpdateLanguage also fills the grid, so rows exist before the change handler is attached.
        UpdateLanguage()

        AddHandler Main.Main.workspace.priceAlerts.OnChange, AddressOf WorkspacePriceAlerts_OnChange

        PtGridView.ContextMenu = ContextMenuGrid
    End Sub

    Dim mLabelAbove As String
    Dim mLabelBelow As String
    Public Overrides Sub UpdateLanguage()

        mLabelAbove = mStrings.GetValue("title.above")
        mLabelBelow = mStrings.GetValue("title.below")

        ' Re-merges rows with best-fit on every language change as well as at load.
        Me.CreateGridRows(True)

        MenuItemAdd.Text = mStrings.GetValue("menu.add")
        MenuItemDelete.Text = mStrings.GetValue("menu.delete")
        MenuItemEdit.Text = mStrings.GetValue("menu.edit")
        MyBase.UpdateLanguage()
    End Sub

    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        Me.PtGridView.Style = Main.Main.workspace.styles.grid
    End Sub
#End Region

#Region " Menu Handlers "
    Private Sub MenuItemDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemDelete.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim rowhandle As Integer = Me.PtGridView.MenuShownForRowHandle
            ' Int32.MinValue means the menu was not opened over a data row. ShowRowCellMenu
            ' disables Delete and Edit in that case.
            If rowhandle <> Int32.MinValue Then
                Main.Main.workspace.priceAlerts.Remove(Me.PtGridView.GetDataRow(rowhandle)("id").ToString)
                ' The full remaining list, not just the removed id, is handed to the alert
                ' manager.
                Main.Main.ptApplication.priceAlertMger.Update(Main.Main.workspace.priceAlerts.items)
            End If
        Catch ex As Exception
            ' Resets the cursor before the message box so the error is shown with a normal cursor.
            ' Finally resets it again.
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub MenuItemEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemEdit.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            Dim rowhandle As Integer = Me.PtGridView.MenuShownForRowHandle
            If rowhandle <> Int32.MinValue Then
                ' The dialog is created before the lookup. If no alert has the row's id, it is
                ' never shown.
                Dim dialog As Forms.PTFormAlert = New Forms.PTFormAlert(False, False)

                Dim searchID As String = Me.PtGridView.GetDataRow(rowhandle)("id").ToString
                For Each alert As ProTrader.Base.PTPriceAlert In Main.Main.workspace.priceAlerts.items
                    If alert.alertID = searchID Then
                        dialog.Alert = alert
                        Exit For
                    End If
                Next

                If Not dialog.Alert Is Nothing Then
                    ' No FormClosing handler is attached here, unlike in MenuItemAdd_Click, so
                    ' this method does not call priceAlertMger.Update itself.
                    dialog.ShowNonModalOnTop()
                End If
            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub MenuItemAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemAdd.Click
        Try
            Dim dialog As Forms.PTFormAlert = New Forms.PTFormAlert(False, False)
            dialog.Alert = New ProTrader.Base.PTPriceAlert

            ' The new alert joins the workspace only when this handler sees the dialog close with
            ' OK.
            AddHandler dialog.FormClosing, AddressOf OnPriceAlertDialogClosing

            dialog.ShowNonModalOnTop()
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub OnPriceAlertDialogClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        Try
            Dim dialogOpen As PTFormAlert = CType(sender, PTFormAlert)
            ' Any other result, such as Cancel, discards the new alert.
            If dialogOpen.DialogResult = Windows.Forms.DialogResult.OK Then
                Me.Cursor = Cursors.WaitCursor
                Main.Main.workspace.priceAlerts.Add(dialogOpen.Alert)
                Main.Main.ptApplication.priceAlertMger.Update(Main.Main.workspace.priceAlerts.items)
            End If
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

#Region " Application Event Handlers "

    Private Sub WorkspacePriceAlerts_OnChange()
        Try
            ' Exceptions are swallowed, so a failed refresh leaves the grid as it was without a
            ' message.
            CreateGridRows(False)
        Catch ex As Exception
            ' Don't complain about this.
        End Try
    End Sub

    Private Sub PTFormAlerts_FormClosed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.FormClosed
        Try
            ' Decrements the counter and detaches from the shared workspace collection, so later
            ' OnChange events no longer reach this closed form.
            Forms.PTFormAlerts.instances -= 1

            RemoveHandler Main.Main.workspace.priceAlerts.OnChange, AddressOf WorkspacePriceAlerts_OnChange

            MyBase.Dispose()
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub
#End Region

#Region "Grid Events"

    Private Sub PtGridView_ShowRowCellMenu(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Grid.GridMenuEventArgs) Handles PtGridView.ShowRowCellMenu
        ' Delete and Edit are enabled only when the menu opens over a data row.
        If (Me.PtGridView.MenuShownForRowHandle <> Integer.MinValue) Then
            MenuItemDelete.Enabled = True
            MenuItemEdit.Enabled = True
        Else
            MenuItemDelete.Enabled = False
            MenuItemEdit.Enabled = False
        End If
    End Sub

    Private Sub PtGridView_DoubleClickRowCell(ByVal sender As Object, ByVal e As PTGridDEBandedGridViewBase.rowCellClickArgs) Handles PtGridView.DoubleClickRowCell
        Try
            ' e.Row is Nothing when the double-click is not on a data row. Otherwise the same id
            ' lookup as in MenuItemEdit_Click opens the edit dialog.
            If e.Row IsNot Nothing Then
                Dim dialog As Forms.PTFormAlert = New Forms.PTFormAlert(False, False)

                Dim searchID As String = e.Row("id").ToString
                For Each alert As ProTrader.Base.PTPriceAlert In Main.Main.workspace.priceAlerts.items
                    If alert.alertID = searchID Then
                        dialog.Alert = alert
                        Exit For
                    End If
                Next

                If Not dialog.Alert Is Nothing Then
                    dialog.ShowNonModalOnTop()
                End If
            End If

        Catch ex As Exception
            Me.mMsgBox.ErrorMsg(ex)
        End Try
    End Sub
#End Region

End Class
End Namespace
