' Shows a batch of trading orders in a grid, lets the user set one lot size for every open order,
' submits the whole batch and then writes each order's outcome back into its row. The constructor
' stores the orders and sizes them, and createGrid builds columns that depend on the kinds of
' orders present, adding one row per order through getRowData. Until submission, price ticks pass
' through HasSymbolForUpdate and OnFormUpdatePriceCore, which rewrite each matching order's
' RequestedPrice and its grid cell. btnPlaceOrder_Click hands the batch to a PTOrder, whose
' BTLPlaceOrderStatus event feeds AddUpdateRow for every result. Every grid update locates its row
' by the hidden "orderID" key produced by GetOrderID.
Imports ProTrader.Base
Imports ProTrader.Controls
Imports ProTrader.Config
Imports ProTrader.Utilities
Imports ProTrader.Models
Imports ProTrader.Models.Application
Imports PTModels.workspace
Imports ProTrader.Controls.PTGridDE
Imports ProTrader.Base.PTOrder
Imports PTPresentation.extensions
Imports ProTrader.Main.Main
Imports DevExpress.Utils

Namespace Forms
Public Class PTFormOrderResult
   Inherits PTFormPrices

#Region "Local Variables"

   ''' <summary>
   ''' Created only when the user submits; declared WithEvents so that its BTLPlaceOrderStatus event
   ''' reaches m_order_BTLPlaceOrderStatus. It is disposed when the form is disposed.
   ''' </summary>
   Private WithEvents m_order As PTOrder

#End Region

#Region "Contructors and Public Interface"

   Public Sub New()
      ' Passes Nothing as the orders, so outside design mode the main constructor reaches its
      ' Close branch.
      MyClass.New(False, False, Nothing, False, PTOrder.orderMethods.unspecified, "")
   End Sub

   ''' <summary>
   ''' InitializeComponent must run before any control is touched. A Nothing or empty order
   ''' collection closes the form before the grid is built, so the rest of the class can assume
   ''' m_orders holds at least one order once the grid exists.
   ''' </summary>
   Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean, ByVal OrdersToProcess As BridgeTraderInterfaces.IOrders, ByVal allowLotEditing As Boolean, ByVal orderMethod As PTOrder.orderMethods, ByVal AppendTitle As String)
      MyBase.New(LoadedByWorkspace, dockableWindow, False)

      'This call is required by the Windows Form Designer.
      InitializeComponent()

      ' Subscribed before the design-mode check, so the designer instance listens too.
      If (Main.workspace IsNot Nothing) Then AddHandler Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage

      'Add any initialization after the InitializeComponent() call.
      If (DesignMode) Then Exit Sub

      m_orders = OrdersToProcess
      If (m_orders Is Nothing OrElse m_orders.Count = 0) Then Close() : Exit Sub
      ' With 3 orders and AppendTitle "Close all", the suffix becomes " (3) - Close all".
      ' DefaultTitle appends it to the localized title.
      m_titleAppend = " (" & m_orders.Count & ")"

      If (Not String.IsNullOrEmpty(AppendTitle)) Then
         m_titleAppend &= " - " & AppendTitle
      End If

      If (allowLotEditing) Then
         lblLots.Visible = True
         cboLots.Visible = True

         'set up the combo box with popular lot sizes
         PTListItem(Of Long).SetControl(cboLots, Main.ptApplication.GetLotSizeList(False), PTListItemPresent.isDisplayedItem)

         'set up the default lot size: the orders' own (a tool's typed quantity), else the user's default
         Dim lotSize As Integer = m_orders.OfType(Of BridgeTraderInterfaces.IOrderOpen)().Select(Function(o) o.Quantity).FirstOrDefault()
         ' FirstOrDefault yields 0 when there is no open order. In that case, or when the first
         ' open order has no positive quantity, the user's default is used instead.
         If lotSize <= 0 Then lotSize = Main.ptApplication.GetDefaultLotSize()
         ' Guarantees a positive size. For example, an order quantity of 0 and a default of 0 give
         ' 1 lot.
         If lotSize <= 0 Then lotSize = 1

         'set initial lot size on control
         cboLots.Text = lotSize.ToString

         'set initial lot size on orders
         For Each order As BridgeTraderInterfaces.IOrder In m_orders
            ' Every open order gets the same size, even when the orders arrived with different
            ' quantities. Close and cancel orders keep their own.
            If (TypeOf order Is BridgeTraderInterfaces.IOrderOpen) Then DirectCast(order, BridgeTraderInterfaces.IOrderOpen).Quantity = lotSize
         Next
      Else
         lblLots.Visible = False
         cboLots.Visible = False
      End If

      m_orderMethod = orderMethod

      'display the correct buttons
      ButtonOK.Visible = False
      ' ButtonOK stays hidden until submission. It is shown by btnPlaceOrder_Click and only
      ' enabled by ResetFormUI.
      btnPlaceOrder.Visible = True
      btnDismiss.Visible = True

      'init the grid
      createGrid()

   End Sub

   ''' <summary>
   ''' Builds the localized text for the request column. Close and cancel orders get a title
   ''' followed by their open transaction number, and open orders get BUY or SELL in upper case.
   ''' Nothing and any other order type give an empty string. UpdateLanguage calls this again to
   ''' relocalize existing rows.
   ''' </summary>
   Private Function OrderActionString(ByVal order As BridgeTraderInterfaces.IOrder) As String
      Dim orderAction As String = ""
      If Not IsNothing(order) Then
         If TypeOf (order) Is BridgeTraderInterfaces.IOrderClose Then
            orderAction = mStrings.GetValue("title.close.order") & " " & DirectCast(order, BridgeTraderInterfaces.IOrderClose).OpenTransactionNumber
         ElseIf TypeOf (order) Is BridgeTraderInterfaces.IOrderCancel Then
            orderAction = mStrings.GetValue("title.cancel.order") & " " & DirectCast(order, BridgeTraderInterfaces.IOrderCancel).OpenTransactionNumber
         ElseIf TypeOf (order) Is BridgeTraderInterfaces.IOrderOpen Then
            If DirectCast(order, BridgeTraderInterfaces.IOrderOpen).BuyIndicator = BridgeTraderInterfaces.BridgeTraderBuyIndicator.Buy Then
               orderAction = mStrings.GetValue("lbl.buy").ToUpper
            Else
               orderAction = mStrings.GetValue("lbl.sell").ToUpper
            End If
         End If
      End If
      Return orderAction
   End Function

#End Region

#Region "Local Variables"

   Private formShown As Boolean = False
   Private m_orders As BridgeTraderInterfaces.IOrders
   ''' <summary>
   ''' Set only after createGrid has added every row. It keeps the lot combo handler and the
   ''' language refresh from merging into a grid that does not exist yet.
   ''' </summary>
   Private m_gridInitialized As Boolean = False
   Public ReadOnly Property ProcessingOrders() As BridgeTraderInterfaces.IOrders
      Get
         ' Returns the same collection the form mutates, so callers see the lot size and price
         ' changes made here.
         Return m_orders
      End Get
   End Property
   ''' <summary>
   ''' Forwarded to PTOrder.extraDataParams when the batch is placed.
   ''' </summary>
   Private m_orderMethod As PTOrder.orderMethods = orderMethods.unspecified
   Private m_titleAppend As String = ""

#End Region

#Region "Shared grid formatters"

   ''' <summary>
   ''' Columns are created in display order, and optional ones are added only when needed. Group
   ''' columns depend on the collection's type. Closing columns depend on the collection type or on
   ''' any close or cancel order, and option columns on any option order. m_orders must not be
   ''' Nothing here, because the flag loop enumerates it before the later Nothing check.
   ''' </summary>
   Private Sub createGrid()

      If Not DesignMode AndAlso Not PTOrderResultGrid Is Nothing Then

         Dim includeGroupOrders As Boolean = False
         Dim includeClosingOrders As Boolean = False
         Dim includeOptionOrders As Boolean = False
         If TypeOf m_orders Is BridgeTraderInterfaces.IOrdersGroupClose OrElse TypeOf m_orders Is BridgeTraderInterfaces.IOrdersGroupOpen Then includeGroupOrders = True
         If TypeOf m_orders Is BridgeTraderInterfaces.IOrdersClose OrElse TypeOf m_orders Is BridgeTraderInterfaces.IOrdersGroupClose Then includeClosingOrders = True
         For Each order As BridgeTraderInterfaces.IOrder In m_orders
            If TypeOf order Is BridgeTraderInterfaces.IOrderClose OrElse TypeOf order Is BridgeTraderInterfaces.IOrderCancel Then includeClosingOrders = True
            If TypeOf order Is BridgeTraderInterfaces.IOrderOpenOption Then includeOptionOrders = True
         Next

         'set column headers
         PTOrderResultGridView.CreateDataColumn("orderID", GetType(String), Nothing, HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

         If includeClosingOrders Then
            PTOrderResultGridView.CreateDataColumn("col.request", GetType(String), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
         End If
         PTOrderResultGridView.CreateDataColumn("col.buy.or.sell", GetType(String), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
         PTOrderResultGridView.CreateDataColumn("col.product", GetType(String), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
         ' Holds the raw lot count hidden from view. The visible total below is lots times
         ' contract size.
         PTOrderResultGridView.CreateDataColumn("col.quantity", GetType(Integer), Nothing, HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
         ' "{0,0:N0}" shows a whole number with group separators. For example, 3 lots with a
         ' contract size of 100000 display as 300,000 in an en-US culture.
         PTOrderResultGridView.CreateDataColumn("col.qty.total", GetType(String), Nothing, HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.FixedFormatString, False, -1, FormatType.None, Nothing, -1, Nothing, "{0,0:N0}", Nothing, Nothing)

         If includeOptionOrders Then
            ' Hidden per-row decimal places that the col.strike column names as its format
            ' reference.
            PTOrderResultGridView.CreateDataColumn("strike_precision", GetType(Object), Nothing, HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTOrderResultGridView.CreateDataColumn("col.strike", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.StrikePriceString, False, -1, FormatType.None, Nothing, -1, Nothing, "strike_precision", Nothing, Nothing)
            PTOrderResultGridView.CreateDataColumn("col.expiry", GetType(DateTime), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTOrderResultGridView.CreateDataColumn("col.option.type", GetType(String), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
         End If
         ' Both price columns name "col.product" as their format reference, so the product cell
         ' decides how each price is printed.
         PTOrderResultGridView.CreateDataColumn("col.requested.price", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyle, ptGridFormatType.ProductPriceString, False, -1, FormatType.None, Nothing, -1, Nothing, "col.product", Nothing, Nothing)
         PTOrderResultGridView.CreateDataColumn("col.filled", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, -1, FormatType.None, Nothing, -1, Nothing, "col.product", Nothing, Nothing)

         If includeGroupOrders Then
            PTOrderResultGridView.CreateDataColumn("col.group.order.number", GetType(String), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
         End If
         PTOrderResultGridView.CreateDataColumn("col.order.number", GetType(Integer), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
         PTOrderResultGridView.CreateDataColumn("col.result", GetType(String), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
         PTOrderResultGridView.CreateLayout(System.Windows.Forms.DockStyle.Fill, WordWrap.NoWrap)

         'fill grid here
         If Not m_orders Is Nothing Then
            PTOrderResultGridView.BeginDataUpdate()
            ' The button is already hidden. Keeping it disabled means showing it at submission
            ' does not make it clickable before ResetFormUI runs.
            ButtonOK.Enabled = False
            For Each order As BridgeTraderInterfaces.IOrder In m_orders
               setRowData(order)
            Next
            PTOrderResultGridView.BestFitColumns()
            PTOrderResultGridView.EndDataUpdate()
            ' Set last, so lot or language changes can only merge into rows that now exist.
            m_gridInitialized = True
         End If

      End If

   End Sub

   ''' <summary>
   ''' Builds a full row for one order; a Nothing order yields just an empty orderID and an empty
   ''' buy/sell cell. For close orders the direction is inverted: closing a buy position shows the
   ''' sell key. The position lookup and each cell that depends on it sit in separate Try blocks, so
   ''' a position that is already gone only leaves those cells empty. Cancel orders fill just the
   ''' request column.
   ''' </summary>
   Private Function getRowData(ByRef order As BridgeTraderInterfaces.IOrder) As PTGridRow

      Dim OrderStatusString As String = ""
      Dim data As New PTGridRow()

      ' remap the columns
      data("orderID") = GetOrderID(order)

      If TypeOf order Is BridgeTraderInterfaces.IOrderClose OrElse TypeOf order Is BridgeTraderInterfaces.IOrderCancel Then
         data("col.request") = OrderActionString(order)
         If TypeOf (order) Is BridgeTraderInterfaces.IOrderClose Then
            Dim closeOrder As BridgeTraderInterfaces.IOrderClose = DirectCast(order, BridgeTraderInterfaces.IOrderClose)
            data("col.quantity") = closeOrder.Quantity
            Dim openposition As BridgeTraderInterfaces.IBTOpenPosition = Nothing
            Try
               ' If the lookup throws or gives Nothing, openposition stays Nothing. Each later
               ' block that dereferences it then falls into its own Catch.
               openposition = DirectCast(Main.ptApplication.bridgeTrader.Accounts, CBTAccounts).GetOpenPosition(closeOrder.OpenTransactionNumber)
               If openposition.isBuy Then
                  OrderStatusString = "lbl.order.sell"
               Else
                  OrderStatusString = "lbl.order.buy"
               End If
            Catch ex As Exception
               'it is all right.  Position might have been closed already whether sucessuflly or successfully
            End Try
            Try
               data("col.product") = ApplicationModel.SymbolLongName(openposition.Product)
            Catch ex As Exception
               'it is all right.  Position might have been closed already whether sucessuflly or successfully
            End Try
            Try
               ' Uses the close quantity, or the whole position when the close quantity is unset,
               ' times the contract size. For example, an unset quantity on a 4 lot position with
               ' size 1000 gives 4000.
               data("col.qty.total") = closeOrder.Quantity.GetValueOrDefault(CInt(openposition.Quantity)) * openposition.ContractSize
            Catch ex As Exception
               'it is all right.  Position might have been closed already whether sucessuflly or successfully
            End Try
            Try
               data("col.requested.price") = closeOrder.RequestedPrice.GetValueOrDefault
            Catch ex As Exception
               'it is all right.  Position might have been closed already whether sucessuflly or successfully
            End Try
         Else
            'open transaction number is already set
         End If
      ElseIf TypeOf order Is BridgeTraderInterfaces.IOrderOpen Then
         Dim openOrder As BridgeTraderInterfaces.IOrderOpen = DirectCast(order, BridgeTraderInterfaces.IOrderOpen)
         data("col.quantity") = openOrder.Quantity
         data("col.qty.total") = openOrder.Quantity * Main.ptApplication.ContractSize(openOrder.Symbol)
         If openOrder.BuyIndicator = BridgeTraderInterfaces.BridgeTraderBuyIndicator.Buy Then
            OrderStatusString = "lbl.order.buy"
         Else
            OrderStatusString = "lbl.order.sell"
         End If
         data("col.product") = ApplicationModel.SymbolLongName(openOrder.Symbol)
         data("col.requested.price") = openOrder.RequestedPrice.GetValueOrDefault
         If TypeOf openOrder Is BridgeTraderInterfaces.IOrderOpenOption Then
            Dim ot As BridgeTraderInterfaces.IOrderOpenOption = DirectCast(openOrder, BridgeTraderInterfaces.IOrderOpenOption)
            ' Strike precision depends on both the symbol and the expiry. It feeds the hidden
            ' strike_precision column.
            data("strike_precision") = ApplicationModel.GetStrikeDecimalPlaces(ot.Symbol, ot.ExpireDate)
            data("col.strike") = ot.Strike
            data("col.expiry") = ot.ExpireDate
            Dim OptionType As String = ""
            If CBool(ot.OptionType = BridgeTraderInterfaces.BridgeTraderOptionType.Call_) Then
               ' Stores a resource key rather than display text. The column's
               ' ResourceDisplayString format renders it.
               OptionType = "lbl.call"
            Else
               OptionType = "lbl.put"
            End If
            data("col.option.type") = OptionType
         End If
      End If
      ' Assigned after both branches, so every row gets this cell, even if only an empty string.
      data("col.buy.or.sell") = OrderStatusString
      Return data

   End Function

   Private Sub setRowData(ByRef order As BridgeTraderInterfaces.IOrder)

      Dim data As PTGridRow = getRowData(order)
      PTOrderResultGridView.AddData(data, False)

   End Sub

#End Region

   ''' <summary>
   ''' Runs when PTOrder reports the batch outcome. Returned orders are merged with their own
   ''' ExecutionResult. Unknown results are merged with a Nothing order, so their key comes from the
   ''' result's ClientOrderID. Finally makes ResetForm run on success, on a reported message and on
   ''' a thrown error alike.
   ''' </summary>
   Private Sub m_order_BTLPlaceOrderStatus(ByVal sender As Object, ByVal e As PTOrder.BTLPlaceOrderStatusEventArgs) Handles m_order.BTLPlaceOrderStatus

      Try

         If String.IsNullOrEmpty(e.ExceptionMessage) Then
            Try
               'update all the rows that succeeded
               For i As Integer = 0 To e.Orders.Count - 1
                  AddUpdateRow(e.Orders(i), e.Orders(i).ExecutionResult)
               Next

               'update all the ones unknown
               If e.Orders.UnknownResults IsNot Nothing Then
                  For Each orderResult As BridgeTraderInterfaces.IOrderResult In e.Orders.UnknownResults
                     AddUpdateRow(Nothing, orderResult)
                  Next
               End If

            Catch ex As Exception
               AlertException(ex)
            End Try
         Else
            ' Only alerts and updates no row, so every result cell keeps the processing text set
            ' at submission.
            AlertException(New Exception(e.ExceptionMessage))
         End If

      Finally
         ResetForm()
      End Try

   End Sub

#Region "PTFORM Required Interfaces"

   Protected Overrides Sub AlertExceptionUI(ByVal statusToken As String, ByVal exCaught As System.Exception)
      mMsgBox.ErrorMsg(statusToken, exCaught)
   End Sub

   Protected Overrides Sub ResetFormUI()
      MyBase.ResetFormUI()
      ' Stops the busy animation started at submission. ButtonOK is then shown and enabled, which
      ' is the user's way to close the finished summary.
      Me.WaitingControl1.StopAnimation()
      Me.ButtonOK.Visible = True
      Me.ButtonOK.Enabled = True
   End Sub

   ''' <summary>
   ''' Only the request column is rewritten, because it holds already localized text. The buy/sell
   ''' and option type cells store resource keys with a resource display format.
   ''' MyBase.UpdateLanguage runs after the local texts are set.
   ''' </summary>
   Public Overrides Sub UpdateLanguage()

      If Not DesignMode Then
         lblLots.Text = mStrings.GetValue("lbl.lots.titlecase")
         ButtonOK.Text = mStrings.GetValue("button.ok")
         btnPlaceOrder.Text = mStrings.GetValue("action.execute.titlecase")
         btnDismiss.Text = mStrings.GetValue("button.dismiss")

         If Me.m_gridInitialized AndAlso Not m_orders Is Nothing Then
            For Each order As BridgeTraderInterfaces.IOrder In m_orders
               If TypeOf order Is BridgeTraderInterfaces.IOrderClose OrElse TypeOf order Is BridgeTraderInterfaces.IOrderCancel Then
                  'only refresh this data as other updates are driven by price updates
                  Dim key As PTGridRow = New PTGridRow()
                  Dim data As PTGridRow = New PTGridRow()
                  key("orderID") = GetOrderID(order)
                  data("col.request") = OrderActionString(order)
                  PTOrderResultGridView.MergeData(key, data, Nothing, True)
               End If
            Next
         End If

         MyBase.UpdateLanguage()

      End If

   End Sub

   Private Sub PTFormOrderResult_Disposed( _
     ByVal sender As Object, _
     ByVal e As System.EventArgs) _
     Handles Me.Disposed

      ' m_order is Nothing unless the batch was submitted.
      If Not (Me.m_order Is Nothing) Then
         Me.m_order.Dispose()
      End If

   End Sub

   Protected Overrides ReadOnly Property DefaultTitle() As String
      Get
         ' Trim removes stray spaces in the resource before the " (n) - ..." suffix is appended.
         Return mStrings.GetValue("title.multiple.order.summary").Trim() & m_titleAppend
      End Get
   End Property

   Protected Overrides Sub OnLoadCore()
      UpdateLanguage()
      ' Paired with the RemoveHandler in FormClosing. A new delegate for the same target and
      ' method compares equal, so that removal detaches this one.
      AddHandler Main.workspace.OnStyleChange, New workspace.PTWorkspace.OnStyleChangeEventHandler(AddressOf UpdateStyle)

      Me.Focus()
   End Sub

   Public Overrides Sub UpdateStyle()
      MyBase.UpdateStyle()
      ' Applies the workspace grid style after the base form styling.
      Me.PTOrderResultGridView.Style = Main.workspace.styles.grid
   End Sub

   Private Sub PTFormOrderResult_Shown( _
     ByVal sender As Object, _
     ByVal e As System.EventArgs) _
     Handles Me.Shown
      Me.formShown = True
   End Sub

#End Region

   Private Sub PTFormOrderResult_FormClosing( _
     ByVal sender As Object, _
     ByVal e As System.Windows.Forms.FormClosingEventArgs) _
     Handles Me.FormClosing

      ' Undoes the OnStyleChange subscription made in OnLoadCore.
      RemoveHandler Main.workspace.OnStyleChange, New workspace.PTWorkspace.OnStyleChangeEventHandler(AddressOf UpdateStyle)

   End Sub

#Region "PTFormPrices Overrides"

   ''' <summary>
   ''' Tells the base form whether a price tick concerns this batch, and returns on the first match.
   ''' Open orders compare the tick's long name with their symbol's long name. Close orders compare
   ''' it with their position's product, and a failed lookup is treated as no match. A Nothing
   ''' collection or no match returns False.
   ''' </summary>
   Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As FxBPricesInterfaces.ISymbol) As Boolean
      If m_orders Is Nothing Then Return False
      For Each order As BridgeTraderInterfaces.IOrder In m_orders
         If (TypeOf order Is BridgeTraderInterfaces.IOrderOpen) Then
            ' A different symbol moves on to the next order instead of returning False, so later
            ' orders still get checked.
            If Not Symbol.SymbolLongName = ApplicationModel.SymbolLongName(DirectCast(order, BridgeTraderInterfaces.IOrderOpen).Symbol) Then Continue For
            Return True
         ElseIf (TypeOf order Is BridgeTraderInterfaces.IOrderClose) Then
            Try
               Dim openposition As BridgeTraderInterfaces.IBTOpenPosition = DirectCast(Main.ptApplication.bridgeTrader.Accounts, CBTAccounts).GetOpenPosition(DirectCast(order, BridgeTraderInterfaces.IOrderClose).OpenTransactionNumber)
               If Not openposition Is Nothing AndAlso openposition.Product.Trim() = Symbol.SymbolLongName Then
                  Return True
               End If
            Catch ex As Exception
               'it is all right.  Position might have been closed already whether sucessuflly or successfully
            End Try
         End If
      Next
      Return False
   End Function

   ''' <summary>
   ''' Reprices every order that matches the tick. Buys use the offer and sells the bid, and options
   ''' are priced from an option quote for their strike, expiry and type. Close orders take their
   ''' position's Offset. The new price is written into the order's RequestedPrice, so a later
   ''' submission sends it, and into the grid row. A failure inside one order only skips that order,
   ''' but an error outside those blocks ends the loop for this tick.
   ''' </summary>
   Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As FxBPricesInterfaces.ICompanyPrices)
      If Not companyPrice Is Nothing AndAlso Not companyPrice.Prices Is Nothing Then
         Try
            For Each order As BridgeTraderInterfaces.IOrder In m_orders
               ' Reset per order, so one order's price cannot be applied to the next.
               Dim updatedPrice As Double? = Nothing
               If TypeOf (order) Is BridgeTraderInterfaces.IOrderOpen Then
                  Dim o_open As BridgeTraderInterfaces.IOrderOpen = DirectCast(order, BridgeTraderInterfaces.IOrderOpen)
                  Dim openedProduct As String = String.Empty
                  If Not o_open Is Nothing Then openedProduct = ApplicationModel.SymbolLongName(o_open.Symbol.Trim())
                  If openedProduct = companyPrice.Prices.SymbolLongName.Trim() Then
                     Dim isBuy As Boolean
                     If o_open.BuyIndicator = BridgeTraderInterfaces.BridgeTraderBuyIndicator.Buy Then
                        isBuy = True
                     Else
                        isBuy = False
                     End If
                     Try
                        If TypeOf o_open Is BridgeTraderInterfaces.IOrderOpenOption Then
                           Dim o_option As BridgeTraderInterfaces.IOrderOpenOption = DirectCast(o_open, BridgeTraderInterfaces.IOrderOpenOption)
                           Dim isCall As Boolean
                           If o_option.OptionType = BridgeTraderInterfaces.BridgeTraderOptionType.Call_ Then
                              isCall = True
                           Else
                              isCall = False
                           End If
                           updatedPrice = GetCurrentPriceForOrder(companyPrice, isBuy, o_option.Strike, o_option.ExpireDate, isCall, o_option.Strategy, o_option.Barrier)
                        Else
                           updatedPrice = GetCurrentPriceForSpotOrder(companyPrice, isBuy)
                        End If
                     Catch ex As Exception
                        updatedPrice = Nothing
                     End Try
                  End If
                  ' With no value, the order keeps its previous requested price.
                  If updatedPrice.HasValue Then o_open.RequestedPrice = updatedPrice
               ElseIf TypeOf (order) Is BridgeTraderInterfaces.IOrderClose Then
                  Dim o_close As BridgeTraderInterfaces.IOrderClose = DirectCast(order, BridgeTraderInterfaces.IOrderClose)
                  Try
                     Dim openposition As BridgeTraderInterfaces.IBTOpenPosition = DirectCast(Main.ptApplication.bridgeTrader.Accounts, CBTAccounts).GetOpenPosition(o_close.OpenTransactionNumber)
                     If Not openposition Is Nothing AndAlso openposition.Product.Trim() = companyPrice.Prices.SymbolLongName.Trim() Then
                        updatedPrice = openposition.Offset
                     End If
                  Catch ex As Exception
                     updatedPrice = Nothing
                  End Try
                  If updatedPrice.HasValue Then o_close.RequestedPrice = updatedPrice
               End If
               If updatedPrice.HasValue Then
                  Dim key As PTGridRow = New PTGridRow()
                  Dim data As PTGridRow = New PTGridRow()
                  ' Reads ClientOrderID directly. This matches GetOrderID's key whenever the order
                  ' has an ID.
                  key("orderID") = order.ClientOrderID
                  data("col.requested.price") = updatedPrice
                  PTOrderResultGridView.MergeData(key, data, Nothing, False)
               End If
            Next
         Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, "")
         End Try
      End If
   End Sub

   Private Function GetCurrentPriceForSpotOrder(ByRef companyPrice As FxBPricesInterfaces.ICompanyPrices, ByVal isBuy As Boolean) As Double?
      ' A strike of 0 routes to the spot branch of the full overload, so the expiry and option
      ' type are ignored.
      Return GetCurrentPriceForOrder(companyPrice, isBuy, 0, Nothing, True)
   End Function

   Private Overloads Function GetCurrentPriceForOrder(ByRef companyPrice As FxBPricesInterfaces.ICompanyPrices, ByVal isBuy As Boolean, ByVal strike As Double, ByVal expiry As DateTime, ByVal isCall As Boolean) As Double?
      ' Uses a vanilla strategy with no barrier.
      Return GetCurrentPriceForOrder(companyPrice, isBuy, strike, expiry, isCall, BridgeTraderInterfaces.OptionStrategies.Vanilla, Nothing)
   End Function

   ''' <summary>
   ''' A positive strike builds an option quote row for the expiry at the current server time, then
   ''' reads the quote for the option type, strike, strategy and barrier. Any other strike reads the
   ''' tick's own prices. Buying reads the offer and selling reads the bid.
   ''' </summary>
   Private Overloads Function GetCurrentPriceForOrder(ByRef companyPrice As FxBPricesInterfaces.ICompanyPrices, ByVal isBuy As Boolean, ByVal strike As Double, ByVal expiry As DateTime, ByVal isCall As Boolean, ByVal strategy As BridgeTraderInterfaces.OptionStrategies, ByVal barrier As Double?) As Double?
      Dim updatedPrice As Double? = Nothing
      If strike > 0 Then
         Dim pt_optionrow As PTOptionQuoteRow = New PTOptionQuoteRow(Main.ptApplication)
         pt_optionrow.Initialize(expiry.ToString, companyPrice, Main.ptApplication.GetServerTime())
         Dim optionType As FxBPricesInterfaces.fxbOptionType = IIf(isCall, FxBPricesInterfaces.fxbOptionType.Call_, FxBPricesInterfaces.fxbOptionType.Put)
         Dim optionquote As FxBPricesInterfaces.IOptionQuote = pt_optionrow.GetOptionQuote(optionType, strike, False, Nothing, strategy, barrier)
         If (isBuy) Then
            updatedPrice = optionquote.PriceData(FxBPricesInterfaces.PriceValueTypes.Ofr)
         Else
            updatedPrice = optionquote.PriceData(FxBPricesInterfaces.PriceValueTypes.Bid)
         End If
      Else
         If (isBuy) Then
            updatedPrice = companyPrice.Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.Ofr)
         Else
            updatedPrice = companyPrice.Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.Bid)
         End If
      End If
      Return updatedPrice
   End Function

   ''' <summary>
   ''' Merges one result into the row keyed by the order's ID, or by the result's ID when the order
   ''' is Nothing. The result cells go in mergeData, and a full row from getRowData is passed
   ''' alongside. A Nothing result shows the unknown result text and leaves the order numbers empty.
   ''' </summary>
   Public Sub AddUpdateRow(ByVal order As BridgeTraderInterfaces.IOrder, ByVal orderResult As BridgeTraderInterfaces.IOrderResult)

      Dim key As PTGridRow = New PTGridRow()
      Dim mergeData As PTGridRow = New PTGridRow()
      Dim data As PTGridRow = New PTGridRow()

      'set row header
      key("orderID") = GetOrderID(order, orderResult)

      'get the result string to place
      Dim resultString As String = ""
      Dim transNumber As String = ""
      Dim groupTransNumber As String = ""
      If Not orderResult Is Nothing Then
         transNumber = orderResult.TransactionNumber
         groupTransNumber = orderResult.GroupTransactionNumber
         If orderResult.Success Then
            ' A successful cancel has no fill. Only other successful orders report the product and
            ' settled price from the result.
            If Not order Is Nothing AndAlso TypeOf order Is BridgeTraderInterfaces.IOrderCancel Then
               resultString = mStrings.GetValue("status.order.sucess.cancelled")
            Else
               resultString = mStrings.GetValue("status.order.sucess.processed")
               mergeData("col.product") = orderResult.Currency
               mergeData("col.filled") = orderResult.SettledPrice
            End If
         Else
            Dim prepend_text As String = mStrings.GetValue("error.order.failed") & ": "
            Dim reason As String = ""
            ' The specific SuccessCode and ProcessIndicator values are tested in this order, so a
            ' result matching several tests gets the first message. Anything else is translated by
            ' ResultToString.
            If orderResult.SuccessCode = 85 Then
               reason = mStrings.GetValue("error.trading.is.disabled")
            ElseIf orderResult.ProcessIndicator = 2 Then
               reason = mStrings.GetValue("error.cannot.cancel.pending.already.filled")
            ElseIf orderResult.ProcessIndicator = 7 Then
               reason = mStrings.GetValue("error.cannot.place.unmatched.cash.transaction")
            ElseIf orderResult.SuccessCode = 58 Then
               reason = mStrings.GetValue("error.settings.updated")
            ElseIf orderResult.SuccessCode = 2 Then
               reason = mStrings.GetValue("title.price.change.alert")
            Else
               reason = ResultToString(orderResult.SuccessCode, mStrings)
            End If
            ' For this code the failure prefix is dropped and only the reason text is shown.
            If (orderResult.SuccessCode = 77) Then prepend_text = ""
            resultString = prepend_text & reason
            If (orderResult.SuccessCode = 2) Then
               ' For this code the settled price is appended, formatted for the result's currency.
               ' The cell reads "<failed>: <price change alert>: <price>".
               resultString &= ": " & Utilities.Format.FormatPrice(orderResult.SettledPrice, orderResult.Currency, False)
            End If
         End If
      Else
         resultString = mStrings.GetValue("error.unknown.order.result")
      End If

      'set the result and number
      mergeData("col.result") = resultString
      mergeData("col.order.number") = transNumber
      Dim grpOrdNum As Integer
      ' The group number is written only when it parses as a positive integer. An empty string or
      ' "0" leaves the column untouched, including when the column was never created.
      If Integer.TryParse(groupTransNumber, grpOrdNum) AndAlso grpOrdNum > 0 Then
         mergeData("col.group.order.number") = groupTransNumber
      End If
      'set other data already on grid
      data = getRowData(order)

      'add to grid
      PTOrderResultGridView.MergeData(key, mergeData, data, True)

   End Sub

   ''' <summary>
   ''' Prefers the order's ClientOrderID, then the result's. If neither exists it returns "". Rows
   ''' are matched by this value, so an order and its result must carry the same ID to land on one
   ''' row.
   ''' </summary>
   Private Function GetOrderID(ByVal order As BridgeTraderInterfaces.IOrder, Optional ByVal orderResult As BridgeTraderInterfaces.IOrderResult = Nothing) As String
      Dim oid As String = ""

      If Not order Is Nothing AndAlso Not order.ClientOrderID Is Nothing Then
         oid = order.ClientOrderID
      ElseIf Not orderResult Is Nothing AndAlso Not orderResult.ClientOrderID Is Nothing Then
         oid = orderResult.ClientOrderID
      End If
      Return oid
   End Function


#End Region

#Region "Control Events"

   Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
      Close()
   End Sub

   Private Sub btnDismiss_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDismiss.Click
      Close()
   End Sub

   Private Sub btnPlaceOrder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlaceOrder.Click

      ' Both buttons are disabled first so a second click cannot submit the batch twice.
      btnPlaceOrder.Enabled = False
      btnDismiss.Enabled = False

      If Not m_orders Is Nothing Then

         'first let's reset the results column
         For Each order As BridgeTraderInterfaces.IOrder In m_orders
            ' Each row's result cell is set to the processing text. It stays there if the status
            ' event reports only an exception message.
            Dim key As PTGridRow = New PTGridRow()
            Dim data As PTGridRow = New PTGridRow()
            key("orderID") = order.ClientOrderID
            data("col.result") = mStrings.GetValue("status.processing.request")
            PTOrderResultGridView.MergeData(key, data, Nothing, False)
         Next

         WaitingControl1.StartAnimation()

         ' Must be assigned to the WithEvents field before BTLPlaceOrder, or the status event
         ' would not reach this form.
         m_order = New PTOrder(Main.ptApplication)
         m_order.BTLPlaceOrder(m_orders, New PTOrder.extraDataParams(m_orderMethod), True)
         ' ButtonOK is shown here but stays disabled from createGrid until ResetFormUI enables it.
         Me.ButtonOK.Visible = True
         Me.btnPlaceOrder.Visible = False
         Me.btnDismiss.Visible = False

      End If

      ' Dismiss is re-enabled in both cases. Once the batch is submitted it is also hidden, so
      ' this only matters when there were no orders.
      btnDismiss.Enabled = True

   End Sub

   Private Sub cboLots_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboLots.TextChanged

      Try

         ' Ignores the initial Text assignment made in the constructor before the grid exists.
         If Not m_gridInitialized Then Exit Sub

         'get the number of lots
         Dim newqty As Integer
         ' Text that does not parse as an Integer changes nothing.
         If Integer.TryParse(cboLots.Text, newqty) Then

            'check the limit first of all
            Dim maxQty As Integer = Main.ptApplication.QuantityLimit
            ' With a limit of 50 and 80 typed, the text becomes 50. That assignment raises this
            ' handler again, which then applies 50. Clearing SelectedIndex keeps the list from
            ' showing a stale choice.
            If (newqty > maxQty) Then
               newqty = maxQty
               cboLots.Text = maxQty.ToString
               cboLots.SelectedIndex = -1
            End If

            'pop orders
            For Each order As BridgeTraderInterfaces.IOrder In m_orders
               ' Only open orders take the new size. Close and cancel rows keep their own
               ' quantities.
               If (TypeOf order Is BridgeTraderInterfaces.IOrderOpen) Then
                  Dim openOrder As BridgeTraderInterfaces.IOrderOpen = DirectCast(order, BridgeTraderInterfaces.IOrderOpen)
                  openOrder.Quantity = newqty

                  'update the lots and the total notional displayed on the grid
                  Dim key As PTGridRow = New PTGridRow()
                  Dim data As PTGridRow = New PTGridRow()
                  key("orderID") = DirectCast(openOrder, BridgeTraderInterfaces.IOrder).ClientOrderID
                  data("col.quantity") = newqty
                  ' Recomputes the visible total the same way getRowData does, as lots times
                  ' contract size.
                  data("col.qty.total") = newqty * Main.ptApplication.ContractSize(openOrder.Symbol)

                  PTOrderResultGridView.MergeData(key, data, Nothing, False)
               End If
            Next
         End If

      Catch ex As Exception

      End Try

   End Sub

#End Region

End Class
End Namespace
