Imports FxBPricesInterfaces
Imports ProTrader.Controls

Namespace Forms

    ''' <summary>
    ''' The live cash quotes: a row a product (picked in its first cell; opened by the user, a row
    ''' for each of the company's products) with its bid, offer and the rest of the quote grid's
    ''' columns, updated as the prices move. A click on a price opens the ticket; the menu adds or
    ''' deletes a row, adds an alert on the row's product and shows its chart.
    ''' </summary>
    Public Class PTFormCashQuotes
        Inherits PTFormCashQuoteGrid

        Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
            MyBase.New(LoadedByWorkspace, dockableWindow, False)
            Category = workspace.FxbCategory.Quote
        End Sub

        Protected Overrides ReadOnly Property DefaultTitle As String
            Get
                Return mStrings.GetValue("title.cash.quotes")
            End Get
        End Property

        ''' <summary>The long names of the rows' products, in order; set before the form loads, they replace the company's products.</summary>
        Public Property Products As String()
            Get
                Return Enumerable.Range(0, PTQuoteGridView.DataRowCount).Select(Function(i) PTQuoteGridView.GetRowCellDisplayText(i, "col.cross.rate")).ToArray()
            End Get
            Set(ByVal value As String())
                mProducts = value
            End Set
        End Property
        Private mProducts As String()

        Protected Overrides Sub OnLoadCore()
            PTQuoteGridView.ContextMenuCreateAddRowItem()
            PTQuoteGridView.ContextMenuCreateDeleteRowItem()
            AddAlertMenuItem(PTQuoteGridView, AddressOf AlertItem_Click)
            AddShowChartMenuItem()
            For Each product As String In If(mProducts, mApplication.companySymbols.Select(Function(s) s.display).ToArray())
                Dim row As New PTGridRow
                row.Add("col.cross.rate", product)
                PTQuoteGridView.AddData(row, False)
                ShowPrices(product)
            Next
            PTQuoteGrid.Visible = True
            PTQuoteGridView.BestFitColumns()
            MyBase.OnLoadCore()
        End Sub

        Private Sub ShowPrices(ByVal product As String)
            If String.IsNullOrEmpty(product) Then Return
            Dim prices As ICompanyPrices = mApplication.GetCurrentPrice(Models.Application.ApplicationModel.SymbolShortName(product))
            If prices IsNot Nothing Then UpdateRowsWithPrice(prices)
        End Sub

        Private Sub PTQuoteGridView_SymbolComboValueChanged(ByVal sender As Object, ByVal e As PTGridDEView.SymbolComboEventArgs) Handles PTQuoteGridView.SymbolComboValueChanged
            Try
                ShowPrices(e.NewSymbol)
                NotifyWorkspaceChanged()
            Catch ex As Exception
                mMsgBox.ErrorMsg(ex)
            End Try
        End Sub

        ''' <summary>Every symbol: whether a row shows it is asked on the form's thread.</summary>
        Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As ISymbol) As Boolean
            Return True
        End Function

        Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As ICompanyPrices)
            BeginInvoke(New MethodInvoker(Sub() If Products.Contains(companyPrice.Prices.SymbolLongName) Then UpdateRowsWithPrice(companyPrice)))
        End Sub

        ''' <summary>An alert on the product of the row the menu was opened on, at its offer (on the offer's cell) or its bid.</summary>
        Private Sub PTFormCashQuotes_OnBeforeAddAlert(ByVal sender As Object, ByRef alert As Base.PTPriceAlert) Handles Me.OnBeforeAddAlert
            Dim row As Integer = PTQuoteGridView.MenuShownForRowHandle
            If row = DevExpress.XtraGrid.GridControl.InvalidRowHandle Then Return
            Dim product As String = PTQuoteGridView.GetRowCellDisplayText(row, "col.cross.rate")
            If String.IsNullOrEmpty(product) Then Return
            Dim column As String = If(PTQuoteGridView.FocusedColumn?.FieldName = "col.ask", "col.ask", "col.bid")
            With alert
                .productLongName = product
                .productShortName = Models.Application.ApplicationModel.SymbolShortName(product)
                .isCash = True
                .isBuy = column = "col.ask"
                .price = Utilities.Conversion.StrToDouble(If(PTQuoteGridView.GetRowCellValue(row, column), 0).ToString())
            End With
        End Sub

    End Class

End Namespace
