Imports FxBPricesInterfaces
Imports ProTrader.Controls

Namespace Forms

    ''' <summary>
    ''' The option map of a product: a row a strike, a column an expiry, each cell the middle of the
    ''' bid and offer of the call there (of the put, when a ticket for puts set it up), following
    ''' the prices. A click on a price opens the ticket for that option. Quotes > Option map opens
    ''' it and the workspace restores it (PTWorkspaceWinOptionMap) where the trading server shows the
    ''' map to the user.
    ''' </summary>
    Public Class PTFormOptionMap
        Inherits PTFormPrices
        Implements Base.IOrderForm

        Friend ReadOnly Grid As New PTGridDE With {.Dock = DockStyle.Fill}
        Friend WithEvents View As New PTGridDEView(Grid, True)
        Private mOperation As Models.PTOrderOperationType
        Private mProduct As String = ""
        Private mOptionType As fxbOptionType = fxbOptionType.Call_
        Private mExpiries As New List(Of Models.PTListItem(Of Models.Application.ExpiryDisplay))

        Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
            MyBase.New(LoadedByWorkspace, dockableWindow)
            Category = workspace.FxbCategory.Quote
            Controls.Add(Grid)
        End Sub

        Protected Overrides ReadOnly Property DefaultTitle As String
            Get
                Return mStrings.GetValue("title.option.map")
            End Get
        End Property

        Public Overrides ReadOnly Property Title As String
            Get
                Return DefaultTitle & " - " & Models.Application.ApplicationModel.SymbolLongName(mProduct)
            End Get
        End Property

        Public ReadOnly Property OperationType As Models.PTOrderOperationType Implements Base.IOrderForm.OperationType
            Get
                Return mOperation
            End Get
        End Property

        ''' <summary>The product shown (its short name).</summary>
        Public ReadOnly Property Product As String Implements Base.IOrderForm.product
            Get
                Return mProduct
            End Get
        End Property

        Public Sub InitializeForm(ByVal operationType As Models.PTOrderOperationType, ByVal requestedPriceSpotLimit As Double, Optional ByVal product As String = "", Optional ByVal customOrderSize As Integer = 0) Implements Base.IOrderForm.InitializeForm
            InitializeForm(operationType, product)
        End Sub

        ''' <summary>The product's map, of its puts for a put, else of its calls.</summary>
        Public Sub InitializeForm(ByVal operationType As Models.PTOrderOperationType, Optional ByVal product As String = "", Optional ByVal customOrderSize As Integer = 0, Optional ByRef position As BridgeTraderInterfaces.IBTOpenPosition = Nothing, Optional ByVal optionType As fxbOptionType = fxbOptionType.fxbOptionCall, Optional ByVal strike As Double = 0, Optional ByVal tenor As String = "") Implements Base.IOrderForm.InitializeForm
            mOperation = operationType
            mProduct = If(Models.Application.ApplicationModel.SymbolShortName(product), product)
            mOptionType = If(optionType = fxbOptionType.Put, fxbOptionType.Put, fxbOptionType.Call_)
            mExpiries = If(Main.Main.ptApplication.ExpiryList(mProduct), mExpiries)
            View.RemoveAllDataColumns()
            View.CreateDataColumn("col.cross.rate", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid)
            View.CreateDataColumn("col.strike", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 0, , , , , "col.cross.rate")
            For Each expiry As Models.PTListItem(Of Models.Application.ExpiryDisplay) In mExpiries
                View.CreateDataColumn(expiry.valueObject.tenor, GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Link, ptGridFormatType.ProductPriceString, , , , , , , "col.cross.rate", "lbl.no.applicable")
            Next
            View.CreateLayout(DockStyle.Fill)
            For Each expiry As Models.PTListItem(Of Models.Application.ExpiryDisplay) In mExpiries
                View.Bands(expiry.valueObject.tenor).Caption = expiry.valueObject.shortTitle
            Next
            View.SetSort("col.strike", DevExpress.Data.ColumnSortOrder.Ascending)
            ShowPrices(Main.Main.ptApplication.GetCurrentPrice(mProduct))
        End Sub

        Public Sub DisplayForm() Implements Base.IOrderForm.DisplayForm
            Main.Main.mainForm.OpenPTFormInWorkspace(Me, GetType(workspace.PTWorkspaceWinOptionMap))
        End Sub

        ''' <summary>Each expiry's strikes with the middle of their bid and offer; strikes no expiry quotes any more go.</summary>
        Private Sub ShowPrices(ByVal companyPrice As ICompanyPrices)
            If companyPrice Is Nothing Then Return
            Dim rows As New SortedDictionary(Of Double, PTGridRow)
            For Each expiry As Models.PTListItem(Of Models.Application.ExpiryDisplay) In mExpiries
                Dim quotes As IOptionQuoteRange = PricesDataProvider.CurrentOptionQuoteRange(mOptionType, expiry.valueObject.tenor, companyPrice)
                For i As Integer = 1 To quotes.Count
                    Dim quote As IOptionQuote = quotes.Item(i)
                    If Not rows.ContainsKey(quote.StrikePrice) Then rows(quote.StrikePrice) = New PTGridRow From {{"col.cross.rate", quote.SymbolLongName}}
                    rows(quote.StrikePrice).Add(expiry.valueObject.tenor, (quote.PriceData(PriceValueTypes.Bid) + quote.PriceData(PriceValueTypes.Ask)) / 2)
                Next
            Next
            Dim changes As New List(Of PTGridDEView.bulkMatchUpdateData)
            For i As Integer = 0 To View.DataRowCount - 1
                Dim strike As Double = CDbl(View.GetRowCellValue(i, "col.strike"))
                If Not rows.ContainsKey(strike) Then changes.Add(New PTGridDEView.bulkMatchUpdateData(New PTGridRow From {{"col.strike", strike}}))
            Next
            For Each strike As KeyValuePair(Of Double, PTGridRow) In rows
                changes.Add(New PTGridDEView.bulkMatchUpdateData(New PTGridRow From {{"col.strike", strike.Key}}, strike.Value, True))
            Next
            View.MergeData(changes, False)
        End Sub

        Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As ISymbol) As Boolean
            Return Symbol.Symbol = mProduct
        End Function

        Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As ICompanyPrices)
            BeginInvoke(New Action(Of ICompanyPrices)(AddressOf ShowPrices), companyPrice)
        End Sub

        ''' <summary>The ticket of the option clicked.</summary>
        Private Sub View_LinkCellClicked(ByVal sender As Object, ByVal e As LinkCellEventArgs) Handles View.LinkCellClicked
            Dim strike As Double = CDbl(View.GetRowCellValue(e.rowHandle, "col.strike"))
            Dim ticket As Base.IOrderForm = Main.Main.mainForm.GetOrderForm()
            ticket.InitializeForm(mOperation, mProduct, 0, Nothing, mOptionType, strike, e.col.FieldName)
            ticket.DisplayForm()
        End Sub

        Public Overrides Sub UpdateStyle()
            MyBase.UpdateStyle()
            View.Style = Main.Main.workspace.styles.grid
        End Sub

    End Class

End Namespace
