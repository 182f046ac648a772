' Connects the application's price feed, account settings and user permissions to quote view
' models and to the shared instrument lists. A QuoteAdapter subscribes to several events when it
' is constructed: view-model actions, trading-property changes, application price updates, the
' module culture event and its host form's visibility. For each price update on its own symbol it
' builds a quote and pushes it into the view model, and Unbind must be called to drop those
' subscriptions. OptionQuoteAdapter adds an option chain of calls and puts merged by strike, and
' refreshes days to expiry on a main-form timer. InstrumentAdapter's shared constructor fills the
' cash instrument list and, once symbols are loaded, adds option instruments. Price updates and
' timer ticks then promote pending options and refresh expiry descriptions, with
' Instrument.SyncRoot and the module flag bSymbolsLoaded as shared state.
Imports System.Globalization
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports EvtaTro.ProTrader.Model.Interfaces
Imports PTJabber.Entities
Imports PTModels.FormControls
Imports PTModels.QuoteView
Imports PTPresentation.ViewModels
Imports ProTrader.Base
Imports ProTrader.Forms
Imports ProTrader.Main
Imports ProTrader.config
Imports ProTrader.Models
Imports ProTrader.Models.Application
Imports ProTrader.Strings.PTStrings
Imports FxBPrices.fxblib
Imports ProTrader.workspace

Namespace Utilities
Module PTPresentationAdapters

#Region "App Member Variables and Events"


   ''' <summary>
   ''' Every QuoteAdapter handles this by re-assigning its current quote, so the quote is shown
   ''' again under the new culture.
   ''' </summary>
   Public Event CultureChaged As EventHandler

   Public Sub OnCultureChanged()
      ' Sender and arguments are both Nothing, so handlers of this event must not read either.
      RaiseEvent CultureChaged(Nothing, Nothing)
   End Sub

#End Region

#Region "UpdateProductList"

   ''' <summary>
   ''' Set to True by InstrumentAdapter when no subscriptions are pending at construction, or when
   ''' price initialization reports 99. The shared constructor only calls LoadOptions after this is
   ''' True.
   ''' </summary>
   Private bSymbolsLoaded As Boolean = False

   Public Sub UpdateProductList()
      ' Hands the application's current company symbols to the Products list so it rebuilds from
      ' them.
      Products.UpdateProductsList(Main.ptApplication.companySymbols)
   End Sub

#End Region

#Region "QuoteViewModel Adapters"

   ''' <summary>
   ''' Binds one QuoteViewModel to live prices and to order entry. Quotes arrive through
   ''' OnUpdatePrices, and the view model's Action_Performed event is routed into order forms or
   ''' direct order submission.
   ''' </summary>
   Public Class QuoteAdapter
#Region "Private Member Variables"

      ''' <summary>
      ''' Serializes writes to ViewModel.Quote. The writers are price events, the culture event, the
      ''' asynchronous refresh on becoming visible and, in OptionQuoteAdapter, the option-chain
      ''' build. SyncLock is reentrant on the same thread, so nested use from overrides does not
      ''' block.
      ''' </summary>
      Protected mMonitorLock As New Object

#End Region

#Region "Public Member Variables"

      ''' <summary>
      ''' Its Visible flag gates price updates, and its VisibleChanged event triggers a catch-up
      ''' refresh.
      ''' </summary>
      Public hostForm As System.Windows.Forms.Form
      Public ReadOnly ViewModel As QuoteViewModel
      ''' <summary>
      ''' Used only on the quick-order path to turn order result success codes into response
      ''' reasons.
      ''' </summary>
      Public ReadOnly ResponseConverter As New PTActivitySuccessEnumToResponseCodeConverter

#End Region 'Public Member Variables

#Region "Public Instance Methods"

      ''' <summary>
      ''' Picks OptionQuoteAdapter when the view model is an OptionQuoteViewModel at run time, so
      ''' option-chain building and expiry-timer wiring happen for it. Any other view model gets a
      ''' plain QuoteAdapter.
      ''' </summary>
      Public Shared Function NewInstance(ByVal quoteViewModel As QuoteViewModel,
                                         ByRef hostForm As System.Windows.Forms.Form) As QuoteAdapter
         If TypeOf quoteViewModel Is OptionQuoteViewModel Then
            Return New OptionQuoteAdapter(quoteViewModel, hostForm)
         Else
            Return New QuoteAdapter(quoteViewModel, hostForm)
         End If
      End Function

      ''' <summary>
      ''' Create new adapter for the given price viewModle
      ''' </summary>
      Public Sub New(ByVal quoteViewModel As QuoteViewModel,
                     ByRef hostForm As System.Windows.Forms.Form)
         ' ViewModel must be assigned before ShortName and AddEventHandlers run, because both read
         ' it.
         Me.ViewModel = quoteViewModel
         Dim symbolName As String = QuoteAdapter.ShortName(quoteViewModel)

         Me.hostForm = hostForm

         ' This is an overridable call, so for an OptionQuoteAdapter the derived override runs
         ' here and attaches its timer and settings handlers from inside this constructor.
         AddEventHandlers()

         ' The current price is pushed synchronously so the view has a quote at once. If the form
         ' is not yet visible, OnUpdatePrices returns early and HostForm_VisibleChanged fills the
         ' quote later. A Nothing price clears the quote.
         Dim currentPrice As ICompanyPrices = ApplicationModel.FxbRemoteCurrent.CompanyPrices(symbolName)
         Me.OnUpdatePrices(currentPrice)

         ' Order mode and amount are seeded from tradingDefaults. Later changes arrive through
         ' PreferencesChanged, which reads TradingProperties instead.
         ViewModel.OrderMode = Main.config.GetAccountInfo(PTUser.currentUser).tradingDefaults.orderMode
         ViewModel.IsCustomer = PTUser.currentUser.isCustomer
         ViewModel.Amount = Main.config.GetAccountInfo(PTUser.currentUser).tradingDefaults.orderSize
         ViewModel.IsChartMenuVisible = Main.ptApplication.CanViewPremiumCharts()

      End Sub

      ''' <summary>
      ''' Detaches every handler attached in the constructor. Until this is called, the application,
      ''' configuration and form events keep a reference to this adapter and keep invoking it.
      ''' </summary>
      Public Sub Unbind()
         Me.RemoveEventHandlers()
      End Sub

      ''' <summary>
      ''' The request's instrument ID doubles as the symbol key for CompanyPrices lookups and for
      ''' order forms.
      ''' </summary>
      Public Shared ReadOnly Property ShortName(ByVal quoteViewModel As QuoteViewModel) As String
         Get
            Return quoteViewModel.QuoteRequest.Instrument.ID
         End Get
      End Property

      ''' <summary>
      ''' Builds a builder from the updated spot bid and ask. Each new PriceTick pairs the new price
      ''' with the matching tick of the quote currently shown, or with an empty PriceTick when no
      ''' quote exists yet. A Nothing price yields Nothing.
      ''' </summary>
      Protected Overridable Function ToQuoteBuilder(ByRef companyPrice As ICompanyPrices) _
         As QuoteFactory.Builder

         If companyPrice IsNot Nothing Then
            Dim buy As PriceTick = New PriceTick
            Dim sell As PriceTick = New PriceTick
            Dim currentQuote As IQuote = Me.ViewModel.Quote

            If currentQuote IsNot Nothing Then
               ' Assumes the displayed quote implements IPricePair; CType throws if it does not.
               buy = CType(currentQuote, IPricePair).Bid
               sell = CType(currentQuote, IPricePair).Offer
            End If

            ' GetUpdatedSpotPrice is called once for the bid side and once for the ask side.
            Return QuoteFactory.ToBuilder(
               New PriceTick(PricesDataProvider.GetUpdatedSpotPrice(companyPrice).Bid, buy),
               New PriceTick(PricesDataProvider.GetUpdatedSpotPrice(companyPrice).Ask, sell))
         Else
            Return Nothing
         End If

      End Function


      ''' <summary>
      ''' Handles every application price event, plus direct calls from the constructor and the
      ''' visibility refresh. A Nothing price clears the quote even while hidden. A real price is
      ''' ignored while the host form is hidden or when its symbol differs from the request's
      ''' instrument ID. For example, a price for symbol A reaches every adapter, but only adapters
      ''' whose request ID is exactly A rebuild.
      ''' </summary>
      Public Sub OnUpdatePrices(ByRef companyPrice As ICompanyPrices)
         SyncLock mMonitorLock


            If companyPrice Is Nothing Then
               ViewModel.Quote = Nothing
            Else
               ' Exit the method if QuoteForm is invisible
               If hostForm.Visible = False Then Return

               Dim symbolName As String = companyPrice.Prices.Symbol
               Dim request As IQuoteRequest = ViewModel.QuoteRequest

               ' String.Equals here is ordinal and case-sensitive, unlike the case-insensitive
               ' matching InstrumentAdapter uses.
               If request.Instrument.ID.Equals(symbolName) Then
                  UpdateQuote(companyPrice, request)
               End If
            End If


         End SyncLock
      End Sub

      ''' <summary>
      ''' Callers hold mMonitorLock. If Build throws, the exception is logged and the previous quote
      ''' stays on screen. ProcessQuote runs only after a new quote has been assigned.
      ''' </summary>
      Protected Sub UpdateQuote(ByVal companyPrice As ICompanyPrices, ByVal request As IQuoteRequest)

         Dim quoteBuilder = ToQuoteBuilder(companyPrice)
         Dim quote As IQuote = Nothing

         Try
            quote = quoteBuilder.Build(request)

         Catch ex As Exception
            ApplicationModel.Logger.WriteToLog(ex.ToString, LoggerConstants.LogLevel.ErrorLogLevel)
         End Try

         If quote IsNot Nothing Then
            ViewModel.Quote = quote
            Me.ProcessQuote()
         End If

      End Sub

      ''' <summary>
      ''' Post-assignment hook that does nothing here; OptionQuoteAdapter overrides it to refresh
      ''' days to expiry.
      ''' </summary>
      Protected Overridable Sub ProcessQuote()

      End Sub


      ''' <summary>
      ''' Each AddHandler here has a matching RemoveHandler in RemoveEventHandlers, and the two
      ''' lists must stay paired. Otherwise Unbind leaves a live subscription behind.
      ''' </summary>
      Protected Overridable Sub AddEventHandlers()

         Dim app As PTApplication = Main.ptApplication

         AddHandler ViewModel.Action_Performed, AddressOf QuoteViewModel_ActionPerformed
         AddHandler Main.config.GetAccountInfo(PTUser.currentUser).TradingProperties.PropertyChanged, AddressOf PreferencesChanged
         AddHandler app.OnApplicationUpdatePrice, AddressOf OnUpdatePrices

         ' CultureChaged is the module-level event, shared by all adapters at once.
         AddHandler CultureChaged, AddressOf OnCultureChanged

         AddHandler hostForm.VisibleChanged, AddressOf HostForm_VisibleChanged
      End Sub

      ''' <summary>
      ''' Updates are skipped while the form is hidden, so on becoming visible the adapter fetches
      ''' the current price. It then runs OnUpdatePrices on a thread-pool thread through the
      ''' delegate's BeginInvoke. Any exception while fetching or starting the call is swallowed.
      ''' </summary>
      Private Sub HostForm_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs)

         If hostForm.IsDisposed = False Then

            If hostForm.Visible Then
               Try
                  Dim currentPrice As ICompanyPrices = ApplicationModel.FxbRemoteCurrent.CompanyPrices(
                     ShortName(ViewModel))
                  Dim updateDelegate As New UpdatePriceDeligate(AddressOf OnUpdatePrices)

                  updateDelegate.BeginInvoke(currentPrice, AddressOf UpdatePriceCallbackMethod,
                                             updateDelegate)
               Catch ex As Exception

               End Try
            End If

         End If

      End Sub

      ''' <summary>
      ''' EndInvoke is what surfaces an exception thrown by OnUpdatePrices on the worker thread, and
      ''' this method logs it. The ByRef argument copied back into currentPrice is discarded.
      ''' </summary>
      Private Sub UpdatePriceCallbackMethod(
         ByVal ar As IAsyncResult)
         Dim deligate As UpdatePriceDeligate = CType(ar.AsyncState, UpdatePriceDeligate)
         Dim currentPrice As ICompanyPrices = Nothing
         Try
            deligate.EndInvoke(currentPrice, ar)
         Catch ex As Exception
            ApplicationModel.Logger.WriteToLog(ex.ToString, LoggerConstants.LogLevel.ErrorLogLevel)
         End Try
      End Sub


      ''' <summary>
      ''' The ByRef parameter matches OnUpdatePrices so AddressOf binds to it. That is also why
      ''' EndInvoke takes the price as an extra argument before the IAsyncResult.
      ''' </summary>
      Private Delegate Sub UpdatePriceDeligate(
         ByRef companyPrice As ICompanyPrices)


      ''' <summary>
      ''' Removes exactly what AddEventHandlers attached, including the override chain in
      ''' OptionQuoteAdapter.
      ''' </summary>
      Protected Overridable Sub RemoveEventHandlers()

         Dim app As PTApplication = Main.ptApplication

         RemoveHandler ViewModel.Action_Performed, AddressOf QuoteViewModel_ActionPerformed
         RemoveHandler Main.config.GetAccountInfo(PTUser.currentUser).TradingProperties.PropertyChanged, AddressOf PreferencesChanged
         RemoveHandler app.OnApplicationUpdatePrice, AddressOf OnUpdatePrices

         RemoveHandler CultureChaged, AddressOf OnCultureChanged
         RemoveHandler hostForm.VisibleChanged, AddressOf HostForm_VisibleChanged

      End Sub

      ''' <summary>
      ''' React to changes in the preferences user cares about.
      ''' </summary>
      Public Sub PreferencesChanged(ByVal source As Object, ByVal e As ComponentModel.PropertyChangedEventArgs)
         ' Only the exact property names orderMode and orderSize are acted on; any other property
         ' change is ignored. New values come from TradingProperties.
         If e.PropertyName.Equals("orderMode") = True Then
            Dim mode As OrderMode = Main.config.GetAccountInfo(PTUser.currentUser).TradingProperties.orderMode
            Me.ViewModel.OrderMode = mode
         ElseIf e.PropertyName.Equals("orderSize") = True Then
            Dim size As Integer = Main.config.GetAccountInfo(PTUser.currentUser).TradingProperties.orderSize
            Me.ViewModel.Amount = size
         End If
      End Sub

      ''' <summary>
      ''' Adapters compare equal when they wrap equal view models, so collections can find or remove
      ''' an adapter by its view model. GetHashCode below follows the same rule to stay consistent.
      ''' </summary>
      Public Overrides Function Equals(ByVal obj As Object) As Boolean
         Dim rtn As Boolean
         Dim adapt As QuoteAdapter = TryCast(obj, QuoteAdapter)
         If adapt IsNot Nothing Then
            rtn = ViewModel.Equals(adapt.ViewModel)
         Else
            rtn = False
         End If
         Return rtn
      End Function

      Public Overrides Function GetHashCode() As Integer
         Return Me.ViewModel.GetHashCode
      End Function


      ''' <summary>
      ''' Assigning Nothing and then the same quote object gives the view model two changes instead
      ''' of none. Anything observing Quote therefore re-reads it under the new culture.
      ''' </summary>
      Private Sub OnCultureChanged(ByVal sender As Object, ByVal e As EventArgs)
         SyncLock mMonitorLock
            Dim quote As IQuote = ViewModel.Quote
            ViewModel.Quote = Nothing
            ViewModel.Quote = quote
         End SyncLock
      End Sub


      ''' <summary>
      ''' Routes a trade action from the view. The user must be allowed cash or option trading, and
      ''' the order is built with the current account number and then checked against the matching
      ''' permission. Non-indicative orders, or any order from a non-customer, initialize the shared
      ''' order form. For indicative customer orders, cash orders may be sent at once through
      ''' PTOrder while option orders open the ticket. Any exception is logged as a warning, and the
      ''' action then has no effect.
      ''' </summary>
      Private Sub QuoteViewModel_ActionPerformed(
         ByVal sender As Object, ByVal e As OrderArgs)
         Try
            ' Uses And, not AndAlso, so both permission flags are read; the method leaves only
            ' when neither kind of trading is allowed.
            If Not PTUser.currentUser.AllowCashTrading And Not PTUser.currentUser.AllowOptionTrading Then Exit Sub

            Dim currentAccount As config.PTConfiguration.PTAccountWorkspaces = Main.config.GetAccountInfo(PTUser.currentUser)

            Dim order As IPTOrder = OrderFactory.ToBuilder(e.Order).Account(currentAccount.accountNumber.ToString).
               Build

            ' This will need to change later when supporting spreads on options. Then the deriv order can be spread and
            ' not an option
            Dim isOptionOrder As Boolean = TypeOf order Is IDerivativeOrder

            ' Derivative orders need option permission and all other orders need cash permission.
            ' For example, a cash-only user's option order stops here.
            If isOptionOrder AndAlso PTUser.currentUser.AllowOptionTrading = False Then Exit Sub
            If Not isOptionOrder AndAlso PTUser.currentUser.AllowCashTrading = False Then Exit Sub

            Dim symbolName As String = QuoteAdapter.ShortName(Me.ViewModel)

            ' With no instrument ID nothing happens.
            If symbolName Is Nothing = False Then
               ' Or evaluates both sides. The form path is taken unless the order is Indicative
               ' and the user is a customer, which sends customer indicative orders to the Else
               ' branch below.
               If order.OrderType <> BridgeTraderOrderType.Indicative Or PTUser.currentUser.isCustomer = False Then
                  Dim orderForm As IOrderForm = mainForm.GetOrderForm
                  ' These call, zero-strike and empty-tenor defaults are what cash orders pass;
                  ' only option orders overwrite them.
                  Dim optionType As FxBPricesInterfaces.fxbOptionType = fxbOptionType.fxbCallOption

                  Dim strike As Double = 0.0
                  Dim tenor As String = ""

                  If isOptionOrder Then
                     Dim derivOrder As IDerivativeOrder = CType(order, IDerivativeOrder)
                     ' The instrument of a derivative order must implement IOption; the cast
                     ' throws otherwise, and the outer Catch handles it.
                     Dim optionSheetEntry As IOption = CType(order.Instrument, IOption)

                     strike = derivOrder.Strike

                     If derivOrder.OptionSide = BridgeTraderOptionType.Put Then optionType = (fxbOptionType.fxbPutOption)

                     tenor = optionSheetEntry.TenorValue
                  End If

                  ' Sell initializes a buy operation at the quote's Bid, and Buy initializes an
                  ' offer at its Offer. The open sides use the overload without a price, and
                  ' non-option open sides map to plain buy or offer with the cash defaults.
                  Select Case order.Side
                     Case Side.Sell
                        orderForm.InitializeForm(PTOrderOperationType.buy,
                                                 CType(ViewModel.Quote, IPricePair).Bid.Price, symbolName,
                                                 Convert.ToInt32(ViewModel.Amount))

                     Case Side.Buy
                        orderForm.InitializeForm(PTOrderOperationType.offer,
                                                 CType(ViewModel.Quote, IPricePair).Offer.Price, symbolName,
                                                 Convert.ToInt32(ViewModel.Amount))

                     Case Side.OpenBuy
                        If isOptionOrder Then
                           orderForm.InitializeForm(PTOrderOperationType.open_buy, symbolName,
                                                    Convert.ToInt32(ViewModel.Amount), Nothing, optionType, strike,
                                                    tenor)
                        Else
                           orderForm.InitializeForm(PTOrderOperationType.buy, symbolName,
                                                    Convert.ToInt32(ViewModel.Amount), Nothing,
                                                    fxbOptionType.fxbCallOption, 0.0, "")
                        End If

                     Case Side.OpenSell
                        If isOptionOrder Then
                           orderForm.InitializeForm(PTOrderOperationType.open_offer, symbolName,
                                                    Convert.ToInt32(ViewModel.Amount), Nothing, optionType, strike,
                                                    tenor)
                        Else
                           orderForm.InitializeForm(PTOrderOperationType.offer, symbolName,
                                                    Convert.ToInt32(ViewModel.Amount), Nothing,
                                                    fxbOptionType.fxbCallOption, 0.0, "")
                        End If
                  End Select
                  ' Runs even when Side matched none of the four cases, in which case the form is
                  ' shown without being initialized here.
                  orderForm.DisplayForm()

               Else ' If the order form isn't showing and we are dealing in options just open the ticket normal and not quick
                  If Not isOptionOrder Then
                     ' Quick path: the ticket is not forced, the user is a customer, and the order
                     ' mode is dblclik or both.
                     If order.ForceShowTicket = False AndAlso PTUser.currentUser.isCustomer AndAlso
                        (currentAccount.tradingDefaults.orderMode = OrderMode.dblclik OrElse
                         currentAccount.tradingDefaults.orderMode = OrderMode.both) Then
                        ' Ticket ID, strike, option type, expiration and transaction ID are fixed
                        ' values here because this path only submits cash orders.
                        Dim orderTicketId As Long = 0
                        Dim order_form As New PTOrder(Main.ptApplication)
                        Dim buySell As BridgeTraderBuyIndicator = BridgeTraderBuyIndicator.Buy
                        Dim price As Double = order.Price
                        Dim lots As Integer = Convert.ToInt32(ViewModel.Amount)

                        Dim strike As Double = 0.0
                        Dim timeFrame As BridgeTraderOptionType = BridgeTraderOptionType.NotOption
                        Dim expiration As Date = DateSerial(1990, 1, 1)
                        Dim transactID As Double = -1

                        ' Only OpenSell switches to Sell; every other side keeps the Buy default.
                        If order.Side = Side.OpenSell Then buySell = BridgeTraderBuyIndicator.Sell


                        ' Mode dblclik selects double_click. Mode both keeps single_click.
                        Dim clickType As PTOrder.orderMethods = PTOrder.orderMethods.single_click

                        If currentAccount.tradingDefaults.orderMode = OrderMode.dblclik Then _
                           clickType = (PTOrder.orderMethods.double_click)

                        ' Submits an indicative good-until-cancel order; its results are then read
                        ' from order_form.mOrderResults.
                        order_form.OpenOrder(
                           buySell,
                           BridgeTraderOrderType.Indicative,
                           BridgeTraderTimeInForce.GoodUntilCancel,
                           symbolName,
                           price,
                           lots,
                           orderTicketId,
                           strike,
                           timeFrame,
                           expiration,
                           transactID,
                           New PTOrder.extraDataParams(clickType),
                           HedgeType.None,
                           False)
                        ' Opens one non-modal confirmation window per non-null result. The success
                        ' code is cast to PTActivitySuccessEnum and then converted to a reason and
                        ' code. Status is always Filled, stamped with server time.
                        For Each aResult As IOrderResult In order_form.mOrderResults
                           If aResult IsNot Nothing Then
                              Dim conf_form As New Forms.PTFormOrderConfirmationHost(False)
                              Dim activitySuccess As PTOrder.PTActivitySuccessEnum =
                                     CType(aResult.SuccessCode, PTOrder.PTActivitySuccessEnum)
                              Dim reason As ResponseReason =
                                     ResponseConverter.Convert(activitySuccess)
                              Dim code As ResponseCode = reason.ToResponseCode
                              Dim confirmation As New Models.OrderConfirmation(
                                 order,
                                 aResult.TransactionNumber.ToString,
                                 code,
                                 reason,
                                 OrderStatus.Filled,
                                 aResult.SettledPrice,
                                 Main.ptApplication.GetServerTime)
                              conf_form.SetOrderConfirmation(confirmation)
                              conf_form.ShowNonModalOnTop()
                           End If
                        Next

                     Else
                        ' Ticket fallback for cash orders. Sides other than OpenBuy and OpenSell
                        ' leave the form uninitialized, but it is still displayed.
                        Dim orderForm1 As IOrderForm = mainForm.GetOrderForm
                        If order.Side = Side.OpenBuy Then
                           orderForm1.InitializeForm(PTOrderOperationType.buy, symbolName,
                                                     Convert.ToInt32(ViewModel.Amount), Nothing,
                                                     fxbOptionType.fxbCallOption, 0.0, "")
                        ElseIf order.Side = Side.OpenSell Then
                           orderForm1.InitializeForm(PTOrderOperationType.offer, symbolName,
                                                     Convert.ToInt32(ViewModel.Amount), Nothing,
                                                     fxbOptionType.fxbCallOption, 0.0, "")
                        End If
                        orderForm1.DisplayForm()
                     End If
                  Else
                     ' Option orders on this path always open the ticket. OpenBuy and Buy map to
                     ' open_buy, and every other side maps to open_offer.
                     Dim orderForm1 As IOrderForm = mainForm.GetOrderForm
                     Dim optionSheetEntry As IOption = CType(order.Instrument, IOption)
                     Dim derivOrder As IDerivativeOrder = CType(order, IDerivativeOrder)
                     Dim strike As Double = derivOrder.Strike
                     Dim optionType As FxBPricesInterfaces.fxbOptionType = fxbOptionType.fxbCallOption
                     If derivOrder.OptionSide = BridgeTraderOptionType.Put Then optionType = fxbOptionType.fxbPutOption

                     Dim orderOperationType As PTOrderOperationType

                     Select Case order.Side
                        Case Side.OpenBuy, Side.Buy
                           orderOperationType = PTOrderOperationType.open_buy

                        Case Else
                           orderOperationType = PTOrderOperationType.open_offer

                     End Select

                     orderForm1.InitializeForm(
                        orderOperationType, symbolName, Convert.ToInt32(ViewModel.Amount), Nothing, optionType, strike,
                        optionSheetEntry.TenorValue)
                     orderForm1.DisplayForm()
                  End If
               End If
            End If

         Catch ex As Exception
            ' Exceptions are logged at warning level rather than error level and are not rethrown
            ' to the view.
            ApplicationModel.Logger.WriteToLog(ex.ToString, LoggerConstants.LogLevel.WarningLogLevel)
         End Try

      End Sub


#End Region ' Public Instance Methods
   End Class

   ''' <summary>
   ''' Option variant: each quote build also assembles the option chain for the request's tenor and
   ''' an expiry-time builder. Days to expiry is refreshed after each quote and on each main-form
   ''' timer tick. Settings and configuration updates rebuild the quote.
   ''' </summary>
   Public Class OptionQuoteAdapter
      Inherits QuoteAdapter


      Public Sub New(
         ByVal quoteViewModel As QuoteViewModel, ByRef hostForm As System.Windows.Forms.Form)
         MyBase.New(quoteViewModel, hostForm)
      End Sub

      Private priceCalls() As Models.PricePair
      Private pricePuts() As Models.PricePair
      Private strikes() As Integer

      ''' <summary>
      ''' Set on each chain build to entry 0 of the call range; UpdateDaysToExpiry reads it. It
      ''' stays Nothing until the first build, so days to expiry is not written before then.
      ''' </summary>
      Private optionQuote As FxBPricesInterfaces.IOptionQuote


      ''' <summary>
      ''' Days to expiry is written onto the freshly assigned quote before the base hook runs.
      ''' </summary>
      Protected Overrides Sub ProcessQuote()

         UpdateDaysToExpiry()

         MyBase.ProcessQuote()

      End Sub

      ''' <summary>
      ''' Writes DaysToExpireWhole, formatted with the invariant culture, onto the displayed quote
      ''' when it implements IPTOptionQuote. Errors are ignored. When called from ProcessQuote the
      ''' lock is already held by the same thread, which SyncLock allows.
      ''' </summary>
      Private Sub UpdateDaysToExpiry()
         SyncLock mMonitorLock
            If optionQuote IsNot Nothing AndAlso
               ViewModel.Quote IsNot Nothing AndAlso
               TypeOf ViewModel.Quote Is IPTOptionQuote Then
               Try
                  CType(ViewModel.Quote, IPTOptionQuote).DaysToExpiry =
                  optionQuote.DaysToExpireWhole.ToString(System.Globalization.CultureInfo.InvariantCulture)
               Catch ex As Exception
               End Try
            End If
         End SyncLock
      End Sub

      ''' <summary>
      ''' Fired by the main form's days-to-expiry timer. Days can change without a price tick, so
      ''' this keeps the display current.
      ''' </summary>
      Private Sub Timer_Tick(
         ByVal sender As Object, ByVal e As EventArgs)
         UpdateDaysToExpiry()
      End Sub

      ''' <summary>
      ''' The derived handlers are attached before the base ones; RemoveEventHandlers detaches them
      ''' in reverse.
      ''' </summary>
      Protected Overrides Sub AddEventHandlers()
         AddHandler mainForm.OptionQuoteDaysToExpiryTimerTick, AddressOf Timer_Tick
         AddHandler Main.ptApplication.OnConfigurationUpdate, AddressOf OnConfigurationUpdate
         AddHandler Main.ptApplication.OnApplicationUpdateSettings, AddressOf OnUpdateSettings

         MyBase.AddEventHandlers()
      End Sub

      Protected Overrides Sub RemoveEventHandlers()
         RemoveHandler Main.ptApplication.OnApplicationUpdateSettings, AddressOf OnUpdateSettings
         RemoveHandler Main.ptApplication.OnConfigurationUpdate, AddressOf OnConfigurationUpdate
         RemoveHandler mainForm.OptionQuoteDaysToExpiryTimerTick, AddressOf Timer_Tick

         MyBase.RemoveEventHandlers()
      End Sub


#Region "Timer Functions"
      ''' <summary>
      ''' Create the option quote object
      ''' </summary>
      Protected Overrides Function ToQuoteBuilder(ByRef companyPrice As ICompanyPrices) As QuoteFactory.Builder
         ' The lock is held for the whole build, which is reentrant when reached from UpdateQuote.
         ' The instrument must be an IOption, and companyPrice must not be Nothing because its
         ' Prices are read directly.
         SyncLock mMonitorLock
            Dim optionChain As New List(Of OptionChainItem)
            Dim opt As IOption = CType(CType(ViewModel, OptionQuoteViewModel).QuoteRequest.Instrument, IOption)
            Dim decimalPlaces As Integer = ApplicationModel.GetSymbolDecimalPlaces(companyPrice.Prices.Symbol)
            ' Call and put ranges are fetched separately for the option's tenor, from the same
            ' company price.
            Dim optionRangeCall As IOptionQuoteRange = PricesDataProvider.CurrentOptionQuoteRange(fxbOptionType.fxbCallOption, opt.TenorValue, companyPrice)
            Dim optionRangePut As IOptionQuoteRange = PricesDataProvider.CurrentOptionQuoteRange(fxbOptionType.fxbPutOption, opt.TenorValue, companyPrice)

            ' The loops below read entries 1 through Count. Entry 0 is read separately here as the
            ' source for days to expiry.
            optionQuote = optionRangeCall(0)

            ' Create list of strikes used for the grid. This must be done in this method so the prices (callQuotes and putQuotes 
            ' Are kept in sync prices need to be in the order there current placed in the order list
            Dim dicPricePairPairs As Dictionary(Of Double, PricePairPair) = New Dictionary(Of Double, PricePairPair)()
            Dim optionQuoteCallCount As Integer = optionRangeCall.Count

            ' Step through the list of calls and pick out the strikes and prices
            For i As Integer = 1 To optionQuoteCallCount
               Dim callQuote As IOptionQuote = optionRangeCall(i)

               ' If the call range repeats a strike, the first call quote for it is kept.
               If dicPricePairPairs.ContainsKey(callQuote.StrikePrice) = False Then
                  Dim pairEntry As New PricePairPair()

                  pairEntry.CallQuote = callQuote

                  Try
                     dicPricePairPairs.Add(callQuote.StrikePrice, pairEntry)
                  Catch ex As Exception
                     ApplicationModel.AppMsgBox.LogErrorMsg(ex)
                  End Try
               End If
            Next

            ' Step through the list of puts, adding any puts (put only) and and the put quote to existing pricePairPairs
            Dim optionQuotePutCount As Integer = optionRangePut.Count


            For i As Integer = 1 To optionQuotePutCount
               Dim putQuote As IOptionQuote = optionRangePut(i)

               ' A put whose strike already exists fills PutQuote, and a later put with the same
               ' strike overwrites it. A put with a new strike creates a put-only entry whose
               ' CallQuote is Nothing. For example, calls at 1.10 and 1.20 with puts at 1.20 and
               ' 1.30 give 1.10 call-only, 1.20 both and 1.30 put-only.
               If dicPricePairPairs.ContainsKey(optionRangePut(i).StrikePrice) Then   ' should always be true
                  If dicPricePairPairs.ContainsKey(putQuote.StrikePrice) Then ' should always be true
                     Try
                        Dim existingPair As PricePairPair = dicPricePairPairs(putQuote.StrikePrice)
                        If Not existingPair Is Nothing Then
                           existingPair.PutQuote = putQuote
                        End If
                     Catch ex As Exception
                        ApplicationModel.AppMsgBox.LogErrorMsg(ex)
                     End Try
                  End If
               Else
                  Dim pairEntry As PricePairPair = New PricePairPair()

                  pairEntry.PutQuote = putQuote

                  Try
                     dicPricePairPairs.Add(putQuote.StrikePrice, pairEntry)
                  Catch ex As Exception
                     ApplicationModel.AppMsgBox.LogErrorMsg(ex)
                  End Try
               End If
            Next

            ' Sorted ascending, so chain rows run from lowest to highest strike.
            Dim lstKeys As List(Of Double) = dicPricePairPairs.Keys.ToList()

            ' Sort the collection of keys, then add to the collection of strikes
            lstKeys.Sort()

            ' Finds the index of the last strike below the mid of best bid and best offer. For
            ' example, strikes 1.10, 1.20, 1.30 with bid 1.24 and offer 1.26 give mid 1.25. The
            ' first key at or above it is 1.30 at index 2, so thisPriceLevel2 becomes 1. If the
            ' first strike is already at or above mid this gives -1, and if none is, it stays 0.
            Dim thisPriceLevel As Integer = 0
            Dim thisPriceLevel2 As Integer = 0
            Dim midPrice As Double = (companyPrice.Prices.PriceData(PriceValueTypes.fxbBestBidPrice) + companyPrice.Prices.PriceData(PriceValueTypes.fxbBestOfferPrice)) / 2
            For Each key In lstKeys
               If key >= midPrice Then
                  thisPriceLevel2 = thisPriceLevel - 1
                  Exit For
               End If
               thisPriceLevel += 1
            Next
            ' Reset so the same counter can serve as the row index in the next loop.
            thisPriceLevel = 0
            ' The view's RowOffset shifts the window from that strike, clamped at 0. With an
            ' anchor of 1, an offset of -3 gives 0 and an offset of 2 gives 3.
            Dim startRow As Integer = Math.Max(0, thisPriceLevel2 + CType(ViewModel, OptionQuoteViewModel).RowOffset)
            ' The end is capped by the put count minus one, not by the number of strikes. For
            ' example, startRow 0, VisibleRows 10 and 3 puts give endRow 2.
            Dim endRow As Integer = Math.Min(optionRangePut.Count - 1, startRow + CInt(CType(ViewModel, OptionQuoteViewModel).VisibleRows) - 1)
            Dim index As Integer = 0

            ' Every strike becomes a chain item; only rows from startRow through endRow are
            ' flagged visible.
            For Each key In lstKeys
               Dim visible As Boolean = False
               If thisPriceLevel >= startRow And thisPriceLevel <= endRow Then
                  visible = True
                  index += 1
               Else
                  visible = False
               End If

               ' Either quote may be Nothing for a one-sided strike. PriceInVol is passed straight
               ' through from the application.
               Dim chainItem As New OptionChainItem(key, dicPricePairPairs(key).CallQuote, dicPricePairPairs(key).PutQuote, decimalPlaces, visible, Main.ptApplication.PriceInVol)
               optionChain.Add(chainItem)
               thisPriceLevel += 1
            Next


            Dim expiryDate = opt.ExpiryDate

            ' The base builder supplies the spot bid and ask ticks, and the option chain and the
            ' expiry time builder for the tenor are chained onto it.
            Return MyBase.ToQuoteBuilder(companyPrice).OptionChain(optionChain).
               ExpiryTimeBuilder(Convert.ToDateTime(expiryDate), opt.TenorValue)
         End SyncLock
      End Function
#End Region

      ''' <summary>
      ''' Uses a ByRef signature to match the settings event. It rebuilds only when the price's
      ''' symbol matches the request and the instrument is a CFD or FX option. Unlike
      ''' OnUpdatePrices, it does not check whether the host form is visible.
      ''' </summary>
      Private Sub OnUpdateSettings(ByRef companyPrice As ICompanyPrices)
         SyncLock mMonitorLock
            Dim quoteRequest As IQuoteRequest = ViewModel.QuoteRequest
            If companyPrice IsNot Nothing AndAlso quoteRequest.Instrument.ID = companyPrice.Prices.Symbol Then
               Select Case quoteRequest.Instrument.InstrumentType
                  Case InstrumentType.CFDOption, InstrumentType.FXOption
                     UpdateQuote(companyPrice, quoteRequest)

               End Select
            End If
         End SyncLock
      End Sub

      ''' <summary>
      ''' A configuration change carries no price, so the current one is looked up by symbol and
      ''' handled as a settings update.
      ''' </summary>
      Private Sub OnConfigurationUpdate()
         Dim symbolName As String = QuoteAdapter.ShortName(ViewModel)
         Dim companyPrice As ICompanyPrices = ApplicationModel.FxbRemoteCurrent.CompanyPrices(symbolName)
         OnUpdateSettings(companyPrice)
      End Sub

   End Class

   ''' <summary>
   ''' The visit overloads are declared Shadows, so they apply only when called through a
   ''' LotSizerAdapter-typed reference. Calls through a Models.LotSizer reference run the base
   ''' versions.
   ''' </summary>
   Public Class LotSizerAdapter
      Inherits Models.LotSizer


      ''' <summary>
      ''' Reads the lot-size SAM value for the instrument's ID. Member access throws if
      ''' CompanyPrices yields Nothing, and Convert.ToUInt32 throws if the value does not fit.
      ''' </summary>
      Private Function GetLotSize(ByVal instr As Instrument) As UInteger
         Return Convert.ToUInt32(ApplicationModel.FxbRemoteCurrent.CompanyPrices(instr.ID).Settings.GetSAMData(
                                    FxBPricesInterfaces.SAMDataValues.lotSizeShares))
      End Function

      'Copied this code over from the LotSize function of PTApplication.
      Public Shadows Function visit(ByVal visitee As CFD) As UInteger
         ' CFD, FX and options of either underlying all resolve their lot size by instrument ID in
         ' the same way.
         Return GetLotSize(visitee)
      End Function

      Public Shadows Function visit(ByVal visitee As FX) As UInteger
         Return GetLotSize(visitee)
      End Function

      Public Shadows Function visit(Of U As Underlying)(ByVal visitee As [Option](Of U)) As UInteger
         Return GetLotSize(visitee)
      End Function

   End Class

   ''' <summary>
   ''' Keeps Instrument.CashInstrumentList and Instrument.OptionInstrumentList filled from
   ''' application symbols, expiry lists and price updates. All work is shared, starting in the
   ''' shared constructor, which runs once on first use of the class.
   ''' </summary>
   Public Class InstrumentAdapter

      ' handles newly subscribed option strategies
      Private Shared mPendingOptionInstrumentList As New List(Of Instrument)

      ''' <summary>
      ''' Raised once for each pending option instrument that becomes available, with the main
      ''' application as sender.
      ''' </summary>
      Public Shared Event InstrumentListUpdate As EventHandler

      ' setups up the event handlers for the adaptation
      Shared Sub New()
         ' The shared constructor fills the cash list from every company symbol. Unless the trader
         ' is FX_HiTouch, it loads options when symbols are already loaded and subscribes to price
         ' updates, the days-to-expiry timer and price-initialization progress. Options whose
         ' subscription is still pending are handled later by the progress callback.
         Dim mSymbols As ISymbolCollection = ApplicationModel.SymbolsCompany
         ' populate the InstrumentList with the SymbolList
         If Main.ptApplication.PendingSubscribeCount = 0 Then
            bSymbolsLoaded = True
         End If

         Dim size As Integer = mSymbols.Count
         ' The symbol collection is read from 1 to Count. Symbols that are neither FX nor CFD
         ' convert to Nothing and are skipped.
         For i As Integer = 1 To size
            Dim cashInstrument As Instrument = ToInstrument(mSymbols(i))
            If cashInstrument IsNot Nothing Then
               cashInstrument.IsAvailable = True
               Instrument.CashInstrumentList.Add(cashInstrument)
            End If
         Next


         ' For FX_HiTouch traders no options are loaded and none of the handlers below are
         ' attached.
         If Not PTUser.currentUser.traderType = BridgeTraderInterfaces.BridgeTraderTraderTypes.FX_HiTouch Then

            If bSymbolsLoaded Then
               LoadOptions()
            End If

            AddHandler Main.ptApplication.OnApplicationUpdatePrice, AddressOf OnUpdatePrices
            AddHandler mainForm.OptionQuoteDaysToExpiryTimerTick, AddressOf Timer_Tick

            AddHandler Main.ptApplication.OnPriceInitializationProgress, AddressOf Application_OnPriceInitializationProgress

         End If

      End Sub

      ''' <summary>
      ''' Under SyncRoot, builds option instruments for each cash instrument that has an expiry list
      ''' and records the unavailable ones as pending. It then refreshes every option's expiry
      ''' description, appending to OptionInstrumentList. UpdateLanguage clears that list before
      ''' calling this.
      ''' </summary>
      Private Shared Sub LoadOptions()
         SyncLock Instrument.SyncRoot


            Dim loadedOptions As IList(Of Instrument)
            For Each instr As Instrument In Instrument.CashInstrumentList
               If Not Main.ptApplication.ExpiryList(instr.ID) Is Nothing Then
                  ' GetOptions returns Nothing only when ExpiryList is Nothing, which the check
                  ' above rules out.
                  loadedOptions = GetOptions(instr).ToList
                  If Not loadedOptions Is Nothing Then _
                     Instrument.OptionInstrumentList.AddRange(loadedOptions.ToArray)
               End If
            Next

            ' This really doesn't matter if this fails because this is only used for newley added instruments and if on opens one up before is ready then they will not see anything
            ' but they wont see that anyway
            For Each instr As Instrument In Instrument.OptionInstrumentList
               ' Options built before their prices existed are marked unavailable. OnUpdatePrices
               ' watches this pending list for their symbol and promotes them.
               If instr.IsAvailable = False Then
                  mPendingOptionInstrumentList.Add(instr)
               End If
            Next

            ' The first option that has a company price supplies a fallback. In the loop below, an
            ' option with no price of its own gets its description from that fallback instead of
            ' being skipped.
            Dim companyPrices As ICompanyPrices = Nothing
            Dim firstupdateprice As ICompanyPrices = Nothing

            For Each instr As Instrument In Instrument.OptionInstrumentList
               companyPrices = ApplicationModel.FxbRemoteCurrent.CompanyPrices(instr.ID)
               If companyPrices IsNot Nothing Then
                  firstupdateprice = companyPrices
                  Exit For
               End If
            Next

            ' The lookup is reused while consecutive options share a symbol, compared
            ' case-insensitively. Options built from one cash instrument therefore cost a single
            ' CompanyPrices call.
            For Each instr As Instrument In Instrument.OptionInstrumentList
               If companyPrices Is Nothing OrElse _
                  companyPrices.Prices.Symbol.Equals(instr.ID, StringComparison.InvariantCultureIgnoreCase) = False Then

                  companyPrices = ApplicationModel.FxbRemoteCurrent.CompanyPrices(instr.ID)
               End If

               If companyPrices Is Nothing Then
                  If firstupdateprice IsNot Nothing Then
                     UpdateExpiryDate(instr, firstupdateprice)
                  End If
               Else
                  UpdateExpiryDate(instr, companyPrices)
               End If
            Next


         End SyncLock


      End Sub

      ''' <summary>
      ''' Only a progress value of exactly 99 triggers option loading; every other value is ignored.
      ''' Failures are logged, not rethrown.
      ''' </summary>
      Private Shared Sub Application_OnPriceInitializationProgress(ByVal ptStrCaption As String,
                                                                   ByVal progressIncrement As Integer)
         If progressIncrement = 99 Then
            Try
               bSymbolsLoaded = True
               LoadOptions()
            Catch ex As Exception
               ApplicationModel.AppMsgBox.LogErrorMsg(ex)
            End Try
         End If
      End Sub

      ''' <summary>
      ''' For each non-Nothing price under SyncRoot, pending options on that symbol are checked for
      ''' support at their tenor. Supported ones are marked available, announced and then removed
      ''' from the pending list. Afterwards, options whose ID equals the symbol get their expiry
      ''' description refreshed; that comparison is case-sensitive, unlike the pending check.
      ''' </summary>
      Private Shared Sub OnUpdatePrices(ByRef companyPrice As ICompanyPrices)


         If companyPrice IsNot Nothing Then
            SyncLock Instrument.SyncRoot
               Dim optionInstrumentListPending As New List(Of Instrument)
               Dim serverTimeNow As DateTime = Main.ptApplication.GetServerTime

               ' loop through pending options to check for newly subscribed instruments
               For Each pendingInstrument In mPendingOptionInstrumentList
                  ' Matching against the pending list is case-insensitive.
                  If Not pendingInstrument.IsAvailable Then
                     If pendingInstrument.ID.Equals(companyPrice.Prices.Symbol,
                                                    StringComparison.InvariantCultureIgnoreCase) Then
                        Dim optionQuoteRow As New PTOptionQuoteRow(Main.ptApplication)

                        If optionQuoteRow Is Nothing Then Exit Sub

                        If pendingInstrument.InstrumentType = InstrumentType.FXOption Then
                           Dim option_entry As [Option](Of FX) = CType(pendingInstrument, [Option](Of FX))

                           If option_entry Is Nothing Then Exit Sub

                           optionQuoteRow = PricesDataProvider.CurrentPTOptionQuoteRow(option_entry.TenorValue,
                                                                        companyPrice)
                        ElseIf pendingInstrument.InstrumentType = InstrumentType.CFDOption Then
                           Dim option_entry As [Option](Of CFD) = CType(pendingInstrument, [Option](Of CFD))
                           If option_entry Is Nothing Then Exit Sub

                           optionQuoteRow = PricesDataProvider.CurrentPTOptionQuoteRow(option_entry.TenorValue,
                                                                        companyPrice)

                        Else
                           ' Instruments that are not FX or CFD options are left in the pending
                           ' list untouched.
                           Continue For
                        End If

                        pendingInstrument.IsAvailable = optionQuoteRow.IsOptionSupported

                        If pendingInstrument.IsAvailable = True Then
                           optionInstrumentListPending.Add(pendingInstrument)
                           ' Raised while Instrument.SyncRoot is still held, so handlers run
                           ' inside that lock on the price-update thread.
                           RaiseEvent InstrumentListUpdate(Main.ptApplication, New EventArgs)
                        End If
                     End If
                  End If
               Next

               ' clean up pending option list
               For Each newlyAddedInstrument In optionInstrumentListPending
                  ' Removal happens after the loop because changing a List during For Each over it
                  ' throws.
                  mPendingOptionInstrumentList.Remove(newlyAddedInstrument)
               Next
               optionInstrumentListPending.Clear()

               Dim shortName As String = companyPrice.Prices.Symbol

               ' Find the based price in question and update that price.
               For Each optionInstrument In Instrument.OptionInstrumentList
                  If optionInstrument.ID.Equals(shortName) Then
                     UpdateExpiryDate(optionInstrument, companyPrice)

                  End If
               Next

            End SyncLock
         End If


      End Sub

      ''' <summary>
      ''' Refreshes the expiry description of every option instrument, reusing the price lookup
      ''' across options with the same symbol. Unlike LoadOptions, an option with no price is
      ''' skipped rather than given a fallback.
      ''' </summary>
      Private Shared Sub Timer_Tick(
         ByVal sender As Object, ByVal e As EventArgs)

         Dim currentCompanyPrice As ICompanyPrices = Nothing

         SyncLock Instrument.SyncRoot
            For Each instr As Instrument In Instrument.OptionInstrumentList

               If currentCompanyPrice Is Nothing OrElse
                  currentCompanyPrice.Prices.Symbol.Equals(instr.ID, StringComparison.InvariantCultureIgnoreCase) _
                  = False Then

                  currentCompanyPrice = ApplicationModel.FxbRemoteCurrent.CompanyPrices(instr.ID)
               End If

               If Not currentCompanyPrice Is Nothing Then UpdateExpiryDate(instr, currentCompanyPrice)
            Next

         End SyncLock
      End Sub

      ''' <summary>
      ''' Gets the expiration date from the price settings for the option's tenor at the bridge
      ''' server time. The description is rewritten with the localized option-sheet date pattern
      ''' when that date is later than the option's ExpiryDate. It is also rewritten when the
      ''' description contains "F" and any digit. ExpiryDate itself is not changed, so once the
      ''' server date passes it, every call rewrites the description.
      ''' </summary>
      Private Shared Sub UpdateExpiryDate(ByVal opt As Models.Instrument,
                                          ByVal companyPrice As FxBPricesInterfaces.ICompanyPrices)
         'Update Friendly Name if the date has changed            
         If opt IsNot Nothing AndAlso companyPrice IsNot Nothing Then
            ' The instrument must implement IOption; the cast throws otherwise.
            Dim expirationDate As Date = companyPrice.Settings.PricesSettings(CType(opt, IOption).TenorValue,
                                                                              Main.ptApplication.bridgeTrader.ServerDateTime).ExpirationDate

            If expirationDate > CType(opt, IOption).ExpiryDate Then
               opt.Description = DateTimeToStr(expirationDate, Main.Strings.GetValue("other.format.option.sheet.date.pattern"))
            End If

            ' And evaluates both tests, so the regex runs even when "F" is absent.
            If opt.Description.Contains("F") And System.Text.RegularExpressions.Regex.Match(opt.Description, "\d").Success Then
               opt.Description = DateTimeToStr(expirationDate, Main.Strings.GetValue("other.format.option.sheet.date.pattern"))
            End If
         End If
      End Sub

      ''' <summary>
      ''' Rebuilds the option list so titles and descriptions are recreated in the new language.
      ''' mainForm is only passed on as the timer's sender.
      ''' </summary>
      Public Shared Sub UpdateLanguage(ByVal mainForm As Forms.PTFormMain)
         SyncLock Instrument.SyncRoot
            Instrument.OptionInstrumentList.Clear()
            LoadOptions()
         End SyncLock
         ' Runs after the lock is released; Timer_Tick takes SyncRoot itself.
         Timer_Tick(mainForm, New EventArgs)
      End Sub

      ' Bridge Symbol Item to a PTInstrument Item
      Private Shared Function ToInstrument(ByVal item As ISymbol) As Instrument
         ' Maps a bridge symbol to an FX or CFD instrument, returning Nothing for any other asset
         ' type.
         Dim name As String = item.Symbol
         Dim ric As String = item.SymbolLongName
         Dim description As String = item.SymbolDescription
         Dim decimalPlaces As Integer = item.DecimalPlaces
         ' The symbol must be an FxBPrices.CSymbol for its pip size; any other ISymbol
         ' implementation makes the cast throw.
         Dim pipSize As Double = CType(item, FxBPrices.CSymbol).GetPipSize(True)
         Dim instrType As InstrumentType = ToInstrumentType(item.AssetType)

         Dim result As Instrument = Nothing

         Select Case instrType
            Case Models.InstrumentType.FX
               result = New FX(name, ric, description, Convert.ToUInt32(decimalPlaces), pipSize)
            Case Models.InstrumentType.CFD
               result = New CFD(name, ric, description, Convert.ToUInt32(decimalPlaces), pipSize)
         End Select

         Return result
      End Function

      ''' <summary>
      ''' Builds one option per expiry-list entry of the instrument. With a current price, only
      ''' tenors whose quote row reports support are added, as available, and an exception while
      ''' checking or building drops just that entry. With no price, every entry is added as
      ''' unavailable and waits for OnUpdatePrices to promote it. The result is Nothing when the
      ''' instrument has no expiry list.
      ''' </summary>
      Private Shared Function GetOptions(ByVal instr As Instrument) As IList(Of Instrument)
         Dim list_out As IList(Of Instrument) = New List(Of Instrument)
         Dim quoteRow As New PTOptionQuoteRow(Main.ptApplication)
         Dim currentPrices As FxBPricesInterfaces.ICompanyPrices = Main.ptApplication.GetCurrentPrice(instr.ID)

         If quoteRow Is Nothing Then
            Return list_out
         Else
            Dim serverTimeNow As DateTime = Main.ptApplication.GetServerTime

            Dim option_list As List(Of PTListItem(Of ExpiryDisplay)) = Main.ptApplication.ExpiryList(instr.ID)

            If option_list Is Nothing Then
               Return Nothing
            Else
               For Each item In option_list
                  Dim optionSheetEntry As ExpiryDisplay = item.valueObject

                  If Not currentPrices Is Nothing Then
                     quoteRow = PricesDataProvider.CurrentPTOptionQuoteRow(optionSheetEntry.tenor,
                                                                           currentPrices)
                     Try
                        If quoteRow.IsOptionSupported Then
                           If TypeOf instr Is Models.FX Then
                              Dim fxIns As FX = CType(instr, FX)
                              Dim opt = OptionBuilder.ToBuilder(optionSheetEntry.tenor, optionSheetEntry.shortTitle,
                                                                optionSheetEntry.expiryDate).Build(fxIns)
                              opt.IsAvailable = True
                              list_out.Add(opt)
                           ElseIf TypeOf instr Is Models.CFD Then
                              Dim cfdIns As CFD = CType(instr, CFD)
                              Dim opt = OptionBuilder.ToBuilder(optionSheetEntry.tenor, optionSheetEntry.shortTitle,
                                                                optionSheetEntry.expiryDate).Build(cfdIns)
                              opt.IsAvailable = True
                              list_out.Add(opt)
                           End If
                        End If
                     Catch ex As Exception
                        Dim errMsg As String = ex.Message
                     End Try
                  Else
                     If TypeOf instr Is Models.FX Then
                        Dim fxIns As FX = CType(instr, FX)
                        Dim opt = OptionBuilder.ToBuilder(optionSheetEntry.tenor, optionSheetEntry.shortTitle,
                                                          optionSheetEntry.expiryDate).Build(fxIns)
                        opt.IsAvailable = False
                        list_out.Add(opt)
                     ElseIf TypeOf instr Is Models.CFD Then
                        Dim cfdIns As CFD = CType(instr, CFD)
                        Dim opt = OptionBuilder.ToBuilder(optionSheetEntry.tenor, optionSheetEntry.shortTitle,
                                                          optionSheetEntry.expiryDate).Build(cfdIns)
                        opt.IsAvailable = False
                        list_out.Add(opt)
                     End If
                  End If
               Next
               Return list_out
            End If
         End If
      End Function

      ''' <summary>
      ''' Default assets map to FX and contract-for-difference assets to CFD. Every other asset type
      ''' becomes -1 cast to InstrumentType, which matches neither case in ToInstrument, so such
      ''' symbols are dropped.
      ''' </summary>
      Public Shared Function ToInstrumentType(ByVal assetType As FxBPricesInterfaces.AssetTypes) As InstrumentType
         Select Case assetType
            Case FxBPricesInterfaces.AssetTypes.fxbapDefault
               Return InstrumentType.FX
            Case FxBPricesInterfaces.AssetTypes.fxbapContractForDifferences
               Return InstrumentType.CFD
            Case Else
               Return CType(-1, InstrumentType)
         End Select
      End Function

   End Class

   ''' <summary>
   ''' Class that converts the PTOrder difined enum object PTActivitySuccessEnum to the common ResponseCode used in client applications.
   ''' </summary>
   Public Class PTActivitySuccessEnumToResponseCodeConverter

      ''' <summary>
      ''' A plain numeric cast, so the mapping holds only as far as both enums share values. A value
      ''' with no named ResponseReason member passes through unnamed.
      ''' </summary>
      Public Function Convert(ByVal input As PTOrder.PTActivitySuccessEnum) As ResponseReason
         Return CType(input, ResponseReason)
      End Function

   End Class

   ''' <summary>
   ''' Holds the call and the put quote for one strike while the option chain is built; either may
   ''' be Nothing for a one-sided strike.
   ''' </summary>
   Public Class PricePairPair
      Public CallQuote As FxBPricesInterfaces.IOptionQuote
      Public PutQuote As FxBPricesInterfaces.IOptionQuote
      Public Strike As Double
   End Class


#End Region

End Module
End Namespace
