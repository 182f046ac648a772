' Shared helpers for the bridge trader link. The module holds read-only keys and names, converts
' between an order type plus time in force and a single position type, and parses numbers and
' dates with fallbacks instead of exceptions. It also reads and writes XML nodes, serializes
' objects to XML or JSON text, dispatches delegates to their owning threads, and keeps keyed
' counters and grouped collections. Serialization writes into a MemoryStream and then cuts the
' UTF-8 text out of the raw buffer with UTF8ByteArrayToString. Deserialization picks JSON or
' DataContract XML from the first non-blank character. No member keeps mutable module state, so
' the helpers can be called in any order.
Option Strict On

Imports System.Runtime.InteropServices
Imports System.Text
Imports BridgeTraderInterfaces
Imports System.Xml.Serialization
Imports ElsymLogger
Imports System.Reflection
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Serialization
Imports System.IO
Imports System.Globalization


''' <summary>
''' Being a Public Module, its members are shared and can be called unqualified from anywhere in the
''' project; Friend members stay inside this assembly and Public ones are reachable from outside it.
''' </summary>
Public Module modBridgeTraderHelper

    Friend ReadOnly msText01 As String = ""
    Friend ReadOnly msBridgeTraderStack As String = ""
    Friend ReadOnly msText02 As String = ""
    Friend ReadOnly msText03 As String = ""
    Friend ReadOnly msText04 As String = ""
    Friend ReadOnly msText05 As String = ""
    Friend ReadOnly msText06 As String = ""
    Friend ReadOnly msText07 As String = ""
    Friend ReadOnly msText08 As String = ""
    Friend ReadOnly msText09 As String = ""
    Friend ReadOnly msText10 As String = ""
    Friend ReadOnly msOrderTypeNotSupported As String = ""
    ''' <summary>
    ''' Description passed to Err.Raise by GetPositionType when an order type is paired with a time
    ''' in force that has no position type.
    ''' </summary>
    Friend ReadOnly msUnimplemented As String = "unimplemented code!!!!"
    Friend ReadOnly msText11 As String = ""
    Friend ReadOnly BridgeTraderLink As String = ""
    Friend ReadOnly msKey01 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey02 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey03 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey04 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey05 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey06 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey07 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey08 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey09 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey10 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey11 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey12 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey13 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey14 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey15 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey16 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey17 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey18 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey19 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey20 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey21 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey22 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey23 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey24 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey25 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey26 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey27 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey28 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey29 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey30 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey31 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey32 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey33 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey34 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey35 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey36 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey37 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey38 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey39 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey40 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey41 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey42 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey43 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey44 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey45 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey46 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey47 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey48 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey49 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey50 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey51 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey52 As String = BridgeTraderLink & ""
    Friend ReadOnly msKey53 As String = BridgeTraderLink & ""
    Friend ReadOnly msText12 As String = ""
    Friend ReadOnly msText13 As String = ""
    Friend ReadOnly msText14 As String = ""
    Friend ReadOnly msText15 As String = ""
    Friend ReadOnly msText16 As String = ""
    Friend ReadOnly msText17 As String = ""
    Friend ReadOnly msText18 As String = ""
    Friend ReadOnly msText19 As String = ""
    Friend ReadOnly msText20 As String = ""
    Friend ReadOnly msText21 As String = ""
    Friend ReadOnly msText22 As String = ""
    Friend ReadOnly msText23 As String = ""
    Friend ReadOnly msText24 As String = ""
    Friend ReadOnly msKey54 As String = BridgeTraderLink & ""
    Friend ReadOnly msText25 As String = ""
    Friend ReadOnly msText26 As String = ""
    Friend ReadOnly msText27 As String = ""
    Friend ReadOnly msText28 As String = ""
    Friend ReadOnly msText29 As String = ""
    Friend ReadOnly msText30 As String = ""
    Friend ReadOnly msText31 As String = ""
    Friend ReadOnly msText32 As String = ""
    Friend ReadOnly msText33 As String = ""
    Friend ReadOnly msText34 As String = ""
    Friend ReadOnly msText35 As String = ""
    Friend ReadOnly msText36 As String = ""
    Friend ReadOnly msText37 As String = ""
    Friend ReadOnly msText38 As String = ""
    Friend ReadOnly msText39 As String = ""
    Friend ReadOnly msText40 As String = ""

    ''' <summary>
    ''' Read-only names grouped under one class so callers write PluginKeys.X. None of these values
    ''' change after type initialization.
    ''' </summary>
    Friend Class PluginKeys

        Friend Shared ReadOnly LINK_PATH As String = BridgeTraderLink & "/_9RO01NGzw"
        ''' <summary>
        ''' These query-string pieces begin with "/" or "&amp;" so they can be appended in turn
        ''' after a base path, syn first, then cnt_ip, then key, each followed by its value.
        ''' </summary>
        Friend Shared ReadOnly QS_BINARY_OPTION_SYN As String = "/BinaryOption?syn="
        Friend Shared ReadOnly QS_CNT_IP As String = "&cnt_ip="
        Friend Shared ReadOnly QS_KEY As String = "&key="
        Friend Shared ReadOnly NS_ACCOUNT_CONNECTED As String = "ns_plugin_account_connected"
        Friend Shared ReadOnly NS_ACCOUNT_DISCONNECTED As String = "ns_plugin_account_disconnected"
        Friend Shared ReadOnly NS_ACCOUNT_BROKER_TIME_CHANGED As String = "ns_plugin_account_broker_time_changed"
        ''' <summary>
        ''' Day before month, two digits each, a four-digit year and a 24-hour clock. Use it for
        ''' both formatting and exact parsing so the two sides agree.
        ''' </summary>
        Friend Shared ReadOnly DATE_FORMAT As String = "dd/MM/yyyy HH:mm:ss"
        ''' <summary>
        ''' A backslash followed by a double quote, which is how a quote appears escaped inside a
        ''' JSON string.
        ''' </summary>
        Friend Shared ReadOnly ESCAPED_QUOTE As String = "\"""
        Friend Shared ReadOnly NS_ACCOUNT_DEPOSIT As String = "ns_plugin_account_deposit"
        Friend Shared ReadOnly NS_ACCOUNT_WITHDRAWAL As String = "ns_plugin_account_withdrawal"
        Friend Shared ReadOnly UPDATED_MANUAL_ORDER As String = "bridge_trader_plugin_updated_manual_order"
        Friend Shared ReadOnly UPDATED_MANUAL_GO As String = "bridge_trader_plugin_updated_manual_go"
        Friend Shared ReadOnly UPDATED_MANUAL_STOP As String = "bridge_trader_plugin_updated_manual_stop"
        Friend Shared ReadOnly RISK_START_PRICE As String = "BTpluginRiskMngrStartPrice"
        Friend Shared ReadOnly RISK_START_ALLOW As String = "BTpluginRiskMngrStartAllow"
        Friend Shared ReadOnly RISK_START_EXPOSURE_TIMEFRAME_SECONDS As String = "BTpluginRiskMngrStartExposureTimeframeSeconds"
        Friend Shared ReadOnly RISK_START_EXPOSURE_DOLLARS As String = "BTpluginRiskMngrStartExposureDollars"
        Friend Shared ReadOnly RISK_DATA_STOP As String = "BTpluginRiskMngrDataStop"
        Friend Shared ReadOnly RISK_DATA_CONTINUOUS As String = "BTpluginRiskMngrDataContinuous"
        Friend Shared ReadOnly TL_FAILURES_COUNT As String = "BridgeTraderPluginTLFailuresCnt"
        Friend Shared ReadOnly CURRENCY_RATE_TIMEOUT_SECONDS As String = "BTpluginCurrencyRateTimeoutSeconds"
        Friend Shared ReadOnly CURRENCY_RATE_MAX_RETRY_COUNT As String = "BTpluginCurrencyRateMaxRetryCount"
        Friend Shared ReadOnly CURRENCY_RATE_INTERVAL_SECONDS As String = "BTpluginCurrencyRateIntervalSeconds"
        Friend Shared ReadOnly CURRENCY_PERCENT_FROM_RATE As String = "BTpluginCurrencyPercentFromRate"
        Friend Shared ReadOnly CURRENCY_PERCENT_FROM_RATE_ALLOW As String = "BTpluginCurrencyPercentFromRateAllow"
        Friend Shared ReadOnly RISK_STOP_DURATION_SECONDS As String = "BTpluginRiskMngrStopDurationSeconds"
        Friend Shared ReadOnly RISK_STOP_PARTIAL_DATA_CLOSE As String = "BTpluginRiskMngrStopPartialDataClose"
        Friend Shared ReadOnly RISK_STOP_PARTIAL_DATA_SELL As String = "BTpluginRiskMngrStopPartialDataSell"
        Friend Shared ReadOnly ENABLE_LOG_SINGLE_POS_LEVER_TRADE As String = "BTpluginEnableLogSinglePosLeverTrade"
        Friend Shared ReadOnly NEUTRALIZED_TRIGGERS_MAX_SECONDS As String = "BTpluginNeutralizedTriggersMaxSeconds"
        Friend Shared ReadOnly CLEAN_KNOCKS_TRIGGERS_MAX_SECONDS As String = "BTpluginCleanKnocksTriggersMaxSeconds"
        Friend Shared ReadOnly ENABLE_LOG_RISK_LOW_MARGIN_ORDER As String = "BTpluginEnableLogRiskManagerLowMarginOrder"
        Friend Shared ReadOnly ADD_WARNINGS As String = "BridgeTraderPluginAddWarnings"
        Friend Shared ReadOnly ADD_ERRORS As String = "BridgeTraderPluginAddErrors"
        Friend Shared ReadOnly RESET_WARNINGS As String = "BridgeTraderPluginResetWarnings"
        Friend Shared ReadOnly RESET_ERRORS As String = "BridgeTraderPluginResetErrors"
        Friend Shared ReadOnly CMD_SUBSCRIBE_IV As String = "subscribeIV"
        Friend Shared ReadOnly CMD_SUBSCRIBE_BO As String = "subscribeBO"
        Friend Shared ReadOnly CMD_ANOMALY As String = "anomaly"
        Friend Shared ReadOnly CMD_CHECK_SUBSCRIPTION As String = "checkSubscription"
        ''' <summary>
        ''' History request pieces: the interval text comes first, then the start and end
        ''' parameters, each followed by its value.
        ''' </summary>
        Friend Shared ReadOnly HIST_INTERVAL As String = "_hist/history?interval="
        Friend Shared ReadOnly HIST_START As String = "&start="
        Friend Shared ReadOnly HIST_END As String = "&end="
        Friend Shared ReadOnly CMD_REPLAY As String = "replay"

    End Class

    ''' <summary>
    ''' Fetches an option quote for the account through the remote pricing object, then forces the
    ''' requested cut time onto the quote when the expiration it carries has a different time of
    ''' day.
    ''' </summary>
    Public Function GetOptionQuote(pricesRemote As FxBPrices.CPricesRemote, AccountNumber As String, Symbol As String, ExpirationDate As DateTime, CutTime As TimeSpan?, putInd As FxBPricesInterfaces.fxbOptionType, StrikePrice As Double, DateRequested As DateTime?, Strategy As OptionStrategies, Barrier As Double) As FxBPricesInterfaces.IOptionQuote
        Dim option_qte As FxBPricesInterfaces.IOptionQuote
        ' The sixth argument is left out, so AccountOptionQuote uses its own default for that
        ' parameter. Arguments are reordered here: put/call and strike come before the expiration
        ' date.
        option_qte = pricesRemote.AccountOptionQuote(AccountNumber, Symbol, putInd, StrikePrice, ExpirationDate, , DateRequested, Strategy, Barrier)
        If CutTime.HasValue Then
            If option_qte IsNot Nothing Then
                ' Example: a quote expiring at 10:00 with a requested CutTime of 15:00 gets
                ' CutTime 15:00. If both are 15:00, the quote keeps whatever cut time it already
                ' had.
                If ((option_qte.ExpirationDate).TimeOfDay <> CutTime) Then
                    ' CutTime is known to have a value here, so the TimeSpan.Zero fallback is
                    ' never taken on this path.
                    option_qte.CutTime = If(CutTime, TimeSpan.Zero)
                End If
            End If
        End If
        Return option_qte
    End Function


#Region "DELEGATES"
    ''' <summary>
    ''' Invokes a possibly multicast delegate one subscriber at a time, so each handler can be
    ''' marshalled to its own target's thread. Nothing happens for a null delegate. An exception
    ''' thrown by one handler stops the handlers after it in the invocation list.
    ''' </summary>
    Public Sub ProcessDelegate(del As [Delegate], ParamArray args() As [Object])
        If [del] IsNot Nothing Then
            ' GetInvocationList returns the single-cast delegates in the order they were combined.
            For Each subDel In [del].GetInvocationList()
                ProcessDelegateSub(subDel, args)
            Next
        End If
    End Sub

    ''' <summary>
    ''' When the handler's target is an ISynchronizeInvoke, such as a Windows Forms control, and the
    ''' caller is on another thread, the call is marshalled through Invoke, which blocks until the
    ''' owning thread has run it. Otherwise the handler runs directly on the calling thread.
    ''' </summary>
    Friend Sub ProcessDelegateSub(delSub As [Delegate], ParamArray args() As [Object])
        If TypeOf delSub.Target Is System.ComponentModel.ISynchronizeInvoke Then
            Dim sync As System.ComponentModel.ISynchronizeInvoke = DirectCast(delSub.Target, System.ComponentModel.ISynchronizeInvoke)
            ' InvokeRequired being false means this is already the owner's thread, and a direct
            ' call avoids a needless round trip through its message queue.
            If sync.InvokeRequired Then
                sync.Invoke(delSub, args)
            Else
                delSub.DynamicInvoke(args)
            End If
        Else
            ' Static methods have a null Target and always take this path. DynamicInvoke wraps any
            ' exception the handler throws in a TargetInvocationException.
            delSub.DynamicInvoke(args)
        End If
    End Sub
#End Region

#Region "NUMERICS"
    ''' <summary>
    ''' Win32 call returning milliseconds since Windows started. Held in a 32-bit Integer, it wraps
    ''' after about 49.7 days, so only differences between two readings are meaningful. It exists
    ''' only on Windows.
    ''' </summary>
    Friend Declare Function timeGetTime Lib "winmm.dll" () As Integer

    ''' <summary>
    ''' Delegates to the shared TryParseDateEnglish with NoCurrentDateDefault and the 1/1/1900
    ''' argument, and returns whatever that call leaves in d. Its success flag is ignored.
    ''' </summary>
    Friend Function ParseDateEnglish(ByVal s As String) As DateTime
        Dim d As DateTime
        FxBPrices.modSharedFunctions.TryParseDateEnglish(s, DateTimeStyles.NoCurrentDateDefault, d, #1/1/1900#)
        Return d
    End Function

    ''' <summary>
    ''' Any formatting exception is swallowed and replaced by the fallback text, so the caller never
    ''' sees an exception from this method.
    ''' </summary>
    Friend Function FormatDate(ByVal d As DateTime) As String
        Dim retVal As String
        Try
            retVal = d.ToString("")
        Catch ex As Exception
            retVal = ""
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Parses through Double with the invariant culture and NumberStyles.Any. Exponents and
    ''' thousands separators are accepted, so "1e3" gives 1000 and "1,234" gives 1234. Unparsable
    ''' text gives 0.
    ''' </summary>
    Friend Function ParseLong(ByVal s As String) As Long
        Dim d As Double
        If Not Double.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, d) Then
            d = 0
        End If
        ' Convert.ToInt64 rounds to the nearest integer and sends halves to the even neighbour:
        ' "2.5" gives 2 and "3.5" gives 4. Values outside the Long range throw OverflowException.
        Return Convert.ToInt64(d)
    End Function

    ''' <summary>
    ''' Invariant-culture parse, so "1.5" is one and a half whatever the machine's culture. Null,
    ''' empty or unparsable text returns defVal.
    ''' </summary>
    Friend Function ParseDouble(ByVal s As String, Optional ByVal defVal As Double = 0) As Double
        Dim d As Double
        If Not Double.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, d) Then
            d = defVal
        End If
        Return d
    End Function

    ''' <summary>
    ''' Invariant-culture parse with NumberStyles.Any, so "1,000" gives 1000. Text that does not fit
    ''' an Integer, or does not parse, returns defVal.
    ''' </summary>
    Friend Function ParseInteger(ByVal s As String, Optional ByVal defVal As Integer = 0) As Integer
        Dim i As Integer
        If Not Integer.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, i) Then
            i = defVal
        End If
        Return i
    End Function

    ''' <summary>
    ''' A null value is formatted as defVal. Formatting always uses the invariant culture.
    ''' </summary>
    Friend Function FormatNullableDouble(ByVal d As Double?, Optional ByVal defVal As Double = 0) As String
        Return d.GetValueOrDefault(defVal).ToString("", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Rounds with halves going away from zero rather than to even: 2.5 gives 3 and -2.5 gives -3
    ''' with digits 0, while 1.25 gives 1.3 with digits 1.
    ''' </summary>
    Public Function Round(ByVal value As Double, Optional ByVal digits As Integer = 0) As Double
        Dim retVal As Double
        ' Math.Round only accepts 0 to 15 fractional digits, so the range is checked here first.
        If digits < 0 Or digits > 15 Then
            Throw New ArgumentOutOfRangeException("", "")
        End If
        ' Double.Equals treats NaN as equal to NaN, so NaN is caught here, unlike with the =
        ' operator. NaN and negative infinity become 0, while positive infinity goes on to
        ' Math.Round and comes back unchanged.
        If value.Equals(Double.NaN) Or value.Equals(Double.NegativeInfinity) Then
            retVal = 0
        Else
            retVal = Math.Round(value, digits, MidpointRounding.AwayFromZero)
        End If
        Return retVal
    End Function
#End Region

    Public Enum btlGetPost
        btlGET
        btlPOST
    End Enum

#Region "ENUM"
    ''' <summary>
    ''' Public entry point for the Friend GetPositionType, making the mapping reachable from outside
    ''' the assembly.
    ''' </summary>
    Public Function gpt(orderType As BridgeTraderInterfaces.BridgeTraderOrderType, timeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce) As BridgeTraderInterfaces.BridgeTraderPositionType
        Return GetPositionType(orderType, timeInForce)
    End Function

    ''' <summary>
    ''' Combines an order type and a time in force into one position type. Market takes only None;
    ''' Limit and MarketIfTouched take GTC, IOC or FOK; OCO takes None, GTC, IOC or FOK. Every other
    ''' pairing raises an error. Example: LimitOrder with IOC gives LimitIOC.
    ''' </summary>
    Friend Function GetPositionType(orderType As BridgeTraderInterfaces.BridgeTraderOrderType, timeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce) As BridgeTraderInterfaces.BridgeTraderPositionType
        Dim retVal As BridgeTraderInterfaces.BridgeTraderPositionType
        Select Case orderType
            Case BridgeTraderInterfaces.BridgeTraderOrderType.MarketOrder
                Select Case timeInForce
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.None
                        retVal = BridgeTraderInterfaces.BridgeTraderPositionType.Market
                    Case Else
                        ' Err.Raise throws, so retVal is never returned for an unsupported
                        ' pairing. Code vbObjectError + 10009 marks an unsupported time in force,
                        ' and 10010 marks an unsupported order type.
                        Err.Raise(vbObjectError + 10009, msBridgeTraderStack, msUnimplemented)
                End Select

            Case BridgeTraderInterfaces.BridgeTraderOrderType.LimitOrder
                Select Case timeInForce
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.GTC
                        retVal = BridgeTraderInterfaces.BridgeTraderPositionType.LimitGTC
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.IOC
                        retVal = BridgeTraderInterfaces.BridgeTraderPositionType.LimitIOC
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.FOK
                        retVal = BridgeTraderInterfaces.BridgeTraderPositionType.LimitFOK
                    Case Else
                        Err.Raise(vbObjectError + 10009, msBridgeTraderStack, msUnimplemented)
                End Select

            ' StopOrder is refused whatever the time in force, with the distinct code 10010.
            Case BridgeTraderInterfaces.BridgeTraderOrderType.StopOrder
                Err.Raise(vbObjectError + 10010, msBridgeTraderStack, msOrderTypeNotSupported)

            ' MarketIfTouched orders are stored as the Stop position types. GetOrderType maps
            ' those Stop types back to MarketIfTouched, not to StopOrder.
            Case BridgeTraderInterfaces.BridgeTraderOrderType.MarketIfTouched
                Select Case timeInForce
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.GTC
                        retVal = BridgeTraderInterfaces.BridgeTraderPositionType.StopGTC
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.IOC
                        retVal = BridgeTraderInterfaces.BridgeTraderPositionType.StopIOC
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.FOK
                        retVal = BridgeTraderInterfaces.BridgeTraderPositionType.StopFOK
                    Case Else
                        Err.Raise(vbObjectError + 10009, msBridgeTraderStack, msUnimplemented)
                End Select

            Case BridgeTraderInterfaces.BridgeTraderOrderType.OCO
                Select Case timeInForce
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.None
                        retVal = BridgeTraderInterfaces.BridgeTraderPositionType.OCO
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.GTC
                        retVal = BridgeTraderInterfaces.BridgeTraderPositionType.OCOGTC
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.IOC
                        retVal = BridgeTraderInterfaces.BridgeTraderPositionType.OCOIOC
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.FOK
                        retVal = BridgeTraderInterfaces.BridgeTraderPositionType.OCOFOK
                    Case Else
                        Err.Raise(vbObjectError + 10009, msBridgeTraderStack, msUnimplemented)
                End Select

            ' Order types not listed here raise nothing and leave retVal unassigned, so the enum's
            ' default value is returned.
            Case Else
        End Select
        GetPositionType = retVal
    End Function

    ''' <summary>
    ''' Reverse of GetPositionType for the order type alone; each time-in-force variant collapses to
    ''' its base order type. A position type not listed returns the enum's default value.
    ''' </summary>
    Public Function GetOrderType(ByVal positionType As BridgeTraderInterfaces.BridgeTraderPositionType) As BridgeTraderInterfaces.BridgeTraderOrderType
        Dim retVal As BridgeTraderInterfaces.BridgeTraderOrderType
        Select Case positionType
            Case BridgeTraderInterfaces.BridgeTraderPositionType.Market
                retVal = BridgeTraderInterfaces.BridgeTraderOrderType.MarketOrder
            Case BridgeTraderInterfaces.BridgeTraderPositionType.LimitGTC,
                 BridgeTraderInterfaces.BridgeTraderPositionType.LimitIOC,
                 BridgeTraderInterfaces.BridgeTraderPositionType.LimitFOK
                retVal = BridgeTraderInterfaces.BridgeTraderOrderType.LimitOrder
            Case BridgeTraderInterfaces.BridgeTraderPositionType.StopGTC,
                 BridgeTraderInterfaces.BridgeTraderPositionType.StopIOC,
                 BridgeTraderInterfaces.BridgeTraderPositionType.StopFOK
                retVal = BridgeTraderInterfaces.BridgeTraderOrderType.MarketIfTouched
            Case BridgeTraderInterfaces.BridgeTraderPositionType.Unknown
                retVal = BridgeTraderInterfaces.BridgeTraderOrderType.Unknown
            Case BridgeTraderInterfaces.BridgeTraderPositionType.OCOGTC,
                 BridgeTraderInterfaces.BridgeTraderPositionType.OCO,
                 BridgeTraderInterfaces.BridgeTraderPositionType.OCOIOC,
                 BridgeTraderInterfaces.BridgeTraderPositionType.OCOFOK
                retVal = BridgeTraderInterfaces.BridgeTraderOrderType.OCO
        End Select
        Return retVal
    End Function

    ''' <summary>
    ''' Reverse of GetPositionType for the time in force. Example: LimitIOC gives IOC. Values not
    ''' listed keep the initial None.
    ''' </summary>
    Public Function GetTimeInForce(ByVal positionType As BridgeTraderInterfaces.BridgeTraderPositionType) As BridgeTraderInterfaces.BridgeTraderTimeInForce
        Dim retVal As BridgeTraderInterfaces.BridgeTraderTimeInForce = BridgeTraderInterfaces.BridgeTraderTimeInForce.None
        Select Case positionType
            Case BridgeTraderInterfaces.BridgeTraderPositionType.Market
                retVal = BridgeTraderInterfaces.BridgeTraderTimeInForce.None
            Case BridgeTraderInterfaces.BridgeTraderPositionType.LimitGTC
                retVal = BridgeTraderInterfaces.BridgeTraderTimeInForce.GTC
            Case BridgeTraderInterfaces.BridgeTraderPositionType.LimitIOC
                retVal = BridgeTraderInterfaces.BridgeTraderTimeInForce.IOC
            Case BridgeTraderInterfaces.BridgeTraderPositionType.StopGTC
                retVal = BridgeTraderInterfaces.BridgeTraderTimeInForce.GTC
            Case BridgeTraderInterfaces.BridgeTraderPositionType.StopIOC
                retVal = BridgeTraderInterfaces.BridgeTraderTimeInForce.IOC
            Case BridgeTraderInterfaces.BridgeTraderPositionType.Unknown
                retVal = BridgeTraderInterfaces.BridgeTraderTimeInForce.Unknown
            Case BridgeTraderInterfaces.BridgeTraderPositionType.LimitFOK
                retVal = BridgeTraderInterfaces.BridgeTraderTimeInForce.FOK
            Case BridgeTraderInterfaces.BridgeTraderPositionType.StopFOK
                retVal = BridgeTraderInterfaces.BridgeTraderTimeInForce.FOK
            Case BridgeTraderInterfaces.BridgeTraderPositionType.OCOGTC
                retVal = BridgeTraderInterfaces.BridgeTraderTimeInForce.GTC
            ' A bare OCO position gives Unknown, not the None that GetPositionType accepts when
            ' building it. A round trip of OCO with None therefore comes back as Unknown.
            Case BridgeTraderInterfaces.BridgeTraderPositionType.OCO
                retVal = BridgeTraderInterfaces.BridgeTraderTimeInForce.Unknown
            Case BridgeTraderInterfaces.BridgeTraderPositionType.OCOIOC
                retVal = BridgeTraderInterfaces.BridgeTraderTimeInForce.IOC
            Case BridgeTraderInterfaces.BridgeTraderPositionType.OCOFOK
                retVal = BridgeTraderInterfaces.BridgeTraderTimeInForce.FOK
        End Select
        GetTimeInForce = retVal
    End Function

    ''' <summary>
    ''' Maps a position type name, compared without regard to case, to its time in force through the
    ''' enum overload. Example: "limitgtc" becomes "LIMITGTC", then LimitGTC, then GTC.
    ''' </summary>
    Friend Function GetTimeInForce(ByVal posType As String) As BridgeTraderInterfaces.BridgeTraderTimeInForce
        ' The OCO default makes any unrecognised name fall through to GetTimeInForce(OCO), which
        ' yields Unknown.
        Dim posn As BridgeTraderInterfaces.BridgeTraderPositionType = BridgeTraderInterfaces.BridgeTraderPositionType.OCO
        Select Case posType.ToUpper
            Case "LIMITFOK"
                posn = BridgeTraderInterfaces.BridgeTraderPositionType.LimitFOK
            Case "LIMITGTC"
                posn = BridgeTraderInterfaces.BridgeTraderPositionType.LimitGTC
            Case "LIMITIOC"
                posn = BridgeTraderInterfaces.BridgeTraderPositionType.LimitIOC
            Case "OCOFOK"
                posn = BridgeTraderInterfaces.BridgeTraderPositionType.OCOFOK
            Case "OCOGTC"
                posn = BridgeTraderInterfaces.BridgeTraderPositionType.OCOGTC
            Case "OCOIOC"
                posn = BridgeTraderInterfaces.BridgeTraderPositionType.OCOIOC
            Case "STOPFOK"
                posn = BridgeTraderInterfaces.BridgeTraderPositionType.StopFOK
            Case "STOPGTC"
                posn = BridgeTraderInterfaces.BridgeTraderPositionType.StopGTC
            Case "STOPIOC"
                posn = BridgeTraderInterfaces.BridgeTraderPositionType.StopIOC
            Case "MARKET"
                posn = BridgeTraderInterfaces.BridgeTraderPositionType.Market
            Case Else
        End Select
        Return GetTimeInForce(posn)
    End Function
#End Region


#Region "ENUM FUTURES"
    ''' <summary>
    ''' Short coverage code for a report period, such as year2 giving "2y". Values without a case
    ''' fall through to the final return.
    ''' </summary>
    Friend Function GetCoverageCode(ByVal cv As BridgeTraderReportCoverages) As String
        Select Case cv
            Case BridgeTraderInterfaces.BridgeTraderReportCoverages.month1
                Return "1m"
            Case BridgeTraderInterfaces.BridgeTraderReportCoverages.month3
                Return "3m"
            Case BridgeTraderInterfaces.BridgeTraderReportCoverages.year1
                Return "1y"
            Case BridgeTraderInterfaces.BridgeTraderReportCoverages.year2
                Return "2y"
            Case BridgeTraderInterfaces.BridgeTraderReportCoverages.year5
                Return "5y"
        End Select
        Return ""
    End Function
#End Region


    ''' <summary>
    ''' Uses VB's CInt, which follows the current culture, accepts hex such as "&amp;H10" (16), and
    ''' rounds halves to even, so "2.5" gives 2. Unparsable or overflowing text gives 0.
    ''' </summary>
    Friend Function ToIntegerOrZero(ByVal s As String) As Integer
        Dim i As Integer
        Try
            i = CInt(s)
        Catch ex As Exception
            i = 0
        End Try
        Return i
    End Function

#Region "NULLABLES"

    ''' <summary>
    ''' Reads a typed value from a settings Hashtable. A missing key or a failed conversion returns
    ''' defaultValue. Conversion errors are swallowed.
    ''' </summary>
    Public Function getValue(Of T)(ByVal key As String, ByVal defaultValue As T, ByRef settings As System.Collections.Hashtable) As T
        getValue = defaultValue
        If settings.ContainsKey(key) Then
            Try
                ' A key that is present but holds Nothing converts to T's default, such as 0 for
                ' Integer, rather than to defaultValue.
                getValue = CType(settings.Item(key), T)
            Catch ex As Exception
            End Try
        End If
    End Function


    ''' <summary>
    ''' Three outcomes: null or empty gives Nothing, digits give their value, and anything else
    ''' gives Int32.MinValue. Callers can tell "absent" from "malformed". Parsing uses the current
    ''' culture, unlike the invariant parsers above.
    ''' </summary>
    Friend Function ParseNullableInteger(ByVal s As String) As Integer?
        Dim i As Integer
        If String.IsNullOrEmpty(s) Then Return Nothing
        ' Example: "abc" and "99999999999" both return Int32.MinValue, while "42" returns 42.
        If Not Int32.TryParse(s, i) Then Return New Integer?(Int32.MinValue)
        Return New Integer?(i)
    End Function

#End Region

#Region "SERIALIZATION"

    ''' <summary>
    ''' Returns the parent of the first node, in document order, matched by xPath whose InnerText
    ''' equals toFindText exactly and case-sensitively. Returns Nothing when no node matches.
    ''' </summary>
    Friend Function FindParentNodeByText(ByRef xml As System.Xml.XmlDocument, ByVal xPath As String, ByVal toFindText As String) As System.Xml.XmlNode
        Dim ol As System.Xml.XmlNodeList
        ol = xml.SelectNodes(xPath)
        Dim retVal As System.Xml.XmlNode = Nothing
        For i As Integer = 0 To ol.Count - 1
            If ol(i).InnerText = toFindText Then
                retVal = ol(i).ParentNode
                Exit For
            End If
        Next
        Return retVal
    End Function

    ''' <summary>
    ''' Sets the text of the child found by the XPath nodeCode under x. A missing parent or child is
    ''' silently ignored, so callers cannot tell whether anything was written.
    ''' </summary>
    Friend Sub SetNodeText(ByRef x As System.Xml.XmlNode, ByVal nodeCode As Object, ByVal nodeValue As Object)
        Dim xn As System.Xml.XmlNode
        If x Is Nothing Then
            Exit Sub
        End If
        xn = x.SelectSingleNode(CStr(nodeCode))
        If xn Is Nothing Then
            Exit Sub
        End If
        xn.InnerText = CStr(nodeValue)
    End Sub

    ''' <summary>
    ''' Returns the attribute's text trimmed of surrounding white space, or defVal when the node has
    ''' no attribute of that name.
    ''' </summary>
    Friend Function GetAttributeValue(ByRef oDoc As System.Xml.XmlNode, ByVal attrName As String, ByVal defVal As String) As String
        If Not oDoc.Attributes.ItemOf(attrName) Is Nothing Then
            Return oDoc.Attributes.ItemOf(attrName).InnerText.Trim
        End If
        Return defVal
    End Function

    ''' <summary>
    ''' Evaluates xPath relative to the document's first child rather than the document itself, so
    ''' paths are written from that node down. Any exception, including from a bad XPath, gives an
    ''' empty result.
    ''' </summary>
    Friend Function GetNodeText(ByRef oXML As System.Xml.XmlDocument, ByVal xPath As Object) As String
        Try
            If oXML Is Nothing Then Return ""
            Return GetNodeText(oXML.FirstChild, xPath, "")
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Like GetNodeText but returns the child's markup, not just its text, so nested elements come
    ''' back as XML text.
    ''' </summary>
    Friend Function GetNodeInnerXml(ByRef oParentNode As System.Xml.XmlNode, ByVal strNodeName As Object, Optional ByVal defVal As String = "") As String
        Dim retVal As String = defVal
        If Not oParentNode Is Nothing Then
            Dim ox As System.Xml.XmlNode
            ox = oParentNode.SelectSingleNode(CStr(strNodeName))
            If Not ox Is Nothing Then
                retVal = ox.InnerXml
            End If
        End If
        GetNodeInnerXml = retVal
    End Function

    ''' <summary>
    ''' XPath lookup relative to oParentNode. A null parent or no match returns defVal. When several
    ''' nodes match, SelectSingleNode takes the first.
    ''' </summary>
    Friend Function GetNodeText(ByRef oParentNode As System.Xml.XmlNode, ByVal strNodeName As Object, Optional ByVal defVal As String = "") As String
        Dim retVal As String = defVal
        If Not oParentNode Is Nothing Then
            Dim ox As System.Xml.XmlNode
            ox = oParentNode.SelectSingleNode(CStr(strNodeName))
            If Not ox Is Nothing Then
                retVal = ox.InnerText
            End If
        End If
        GetNodeText = retVal
    End Function

    ''' <summary>
    ''' Goes through the document overload, so a missing node yields text that fails TryParse and
    ''' returns defVal. Parsing is invariant-culture.
    ''' </summary>
    Friend Function GetNodeInteger(ByRef oXML As System.Xml.XmlDocument, ByVal xPath As Object, Optional ByVal defVal As Integer = 0) As Integer
        Dim i As Integer
        If Integer.TryParse(GetNodeText(oXML, xPath), NumberStyles.Any, (CultureInfo.InvariantCulture), i) Then
            GetNodeInteger = i
        Else
            Return defVal
        End If
    End Function

    ''' <summary>
    ''' Any exception, including an unconvertible value thrown by the node overload, returns defVal.
    ''' Example: "yes" gives defVal here.
    ''' </summary>
    Friend Function GetNodeBoolean(ByRef oXML As System.Xml.XmlDocument, ByVal xPath As Object, Optional ByVal defVal As Boolean = False) As Boolean
        Try
            Dim oNode As System.Xml.XmlNode = oXML.FirstChild
            GetNodeBoolean = GetNodeBoolean(oNode, xPath, defVal)
        Catch ex As Exception
            Return defVal
        End Try
    End Function

    ''' <summary>
    ''' Empty or missing text returns defVal. Other text goes through CBool, which throws on words
    ''' it does not know.
    ''' </summary>
    Friend Function GetNodeBoolean(ByRef oParentNode As System.Xml.XmlNode, ByVal strNodeName As Object, Optional ByVal defVal As Boolean = False) As Boolean
        Dim tmp As String
        Dim retVal As Boolean = defVal
        tmp = GetNodeText(oParentNode, strNodeName, "")
        If Len(tmp) > 0 Then
            ' CBool accepts "True" or "False" in any case and numeric text, where "0" is False and
            ' any other number, such as "1", is True.
            retVal = CBool(tmp)
        End If
        GetNodeBoolean = retVal
    End Function

    ''' <summary>
    ''' Same pattern as GetNodeBoolean: reads from the document's first child and turns any
    ''' exception into defVal.
    ''' </summary>
    Friend Function GetNodeDouble(ByRef oXML As System.Xml.XmlDocument, ByVal xPath As Object, Optional ByVal defVal As Double = 0) As Double
        Try
            Dim oNode As System.Xml.XmlNode = oXML.FirstChild
            GetNodeDouble = GetNodeDouble(oNode, xPath, defVal)
        Catch ex As Exception
            Return defVal
        End Try
    End Function

    ''' <summary>
    ''' Invariant-culture parse. Missing or non-numeric text returns defVal.
    ''' </summary>
    Friend Function GetNodeDouble(ByRef oXML As System.Xml.XmlNode, ByVal xPath As Object, Optional ByVal defVal As Double = 0) As Double
        Dim d As Double
        If Double.TryParse(GetNodeText(oXML, xPath, ""), NumberStyles.Any, (CultureInfo.InvariantCulture), d) Then
            GetNodeDouble = d
        Else
            Return defVal
        End If
    End Function

    ''' <summary>
    ''' Serializes value with XmlSerializer into memory and returns the XML as a string. A new
    ''' XmlSerializer is built on every call. The optional Benchmarker gets marks around each stage.
    ''' </summary>
    Public Function SerializeXmlSerializer(value As Object, type As System.Type, Optional ByRef bm As ElsymLogger.Benchmarker = Nothing) As String
        Dim xs As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(type)
        Using buf As MemoryStream = New MemoryStream()
            ' Wrapping buf in parentheses passes it by value, so the ByRef Stream parameter
            ' accepts the MemoryStream without any copy back into this variable.
            SerializeToStream(xs, value, (buf), bm)
            If bm Is Nothing = False Then
                bm.Mark("[modBridgeTraderHelper.SerializeXmlSerializer] END MEMORY STREAM (start utf-8 conversion)")
            End If
            Try
                ' The stream is still open here because the XmlWriter does not close its output.
                ' The Finally block records the end mark even if the conversion throws.
                Return UTF8ByteArrayToString((buf.GetBuffer()))
            Finally
                If bm Is Nothing = False Then
                    bm.Mark("[modBridgeTraderHelper.SerializeXmlSerializer] END UTF-8 CONVERSION")
                End If
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Writes the document without an XML declaration into memory and returns it as a string.
    ''' </summary>
    Public Function XmlDocToString(ByRef xmldoc As System.Xml.XmlDocument) As String
        Dim settings As System.Xml.XmlWriterSettings = New System.Xml.XmlWriterSettings() With {.OmitXmlDeclaration = True, .Encoding = System.Text.Encoding.UTF8}
        Using buf As MemoryStream = New MemoryStream()
            Using w As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(buf, settings)
                xmldoc.WriteTo((w))
                ' The writer buffers its output, so Flush must come before the buffer is read.
                ' Otherwise the text would be cut short.
                w.Flush()
                Return UTF8ByteArrayToString((buf.GetBuffer()))
            End Using
        End Using
    End Function


    ''' <summary>
    ''' Serializes value with xs through an XmlWriter that omits the declaration and writes UTF-8.
    ''' The caller owns s, and it stays open afterwards.
    ''' </summary>
    Public Sub SerializeToStream(ByVal xs As System.Xml.Serialization.XmlSerializer, ByVal value As Object, ByRef s As System.IO.Stream, Optional ByRef bm As ElsymLogger.Benchmarker = Nothing)
        Dim x As System.Xml.Serialization.XmlSerializerNamespaces = New System.Xml.Serialization.XmlSerializerNamespaces
        x.Add("", "")
        Dim settings As System.Xml.XmlWriterSettings
        settings = New System.Xml.XmlWriterSettings() With {.OmitXmlDeclaration = True, .Encoding = System.Text.Encoding.UTF8}
        If bm Is Nothing = False Then
            bm.Mark("[modBridgeTraderHelper.SerializeToStream] BEGIN xslSu.Serialize(xmlWriter, value)")
        End If
        Try
            ' Disposing the writer flushes it into s. XmlWriterSettings leave CloseOutput off by
            ' default, so s itself stays open.
            Using xmlWriter As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(s, settings)
                xs.Serialize(xmlWriter, value, x)
            End Using
        Finally
            If bm Is Nothing = False Then
                bm.Mark("[modBridgeTraderHelper.SerializeToStream] END xslSu")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Turns the string into UTF-8 bytes and deserializes them with a new XmlSerializer for t. The
    ''' result is returned as Object for the caller to cast.
    ''' </summary>
    Friend Function DeserializeXmlSerializer(ByVal xmlSerialized As String, ByVal t As System.Type) As Object
        Dim retVal As Object
        Dim xs As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(t)
        Using buf As MemoryStream = New MemoryStream(UTF8ByteArrayFromString(xmlSerialized))
            retVal = xs.Deserialize((buf))
        End Using
        Return retVal
    End Function

    ''' <summary>
    ''' Shortcut with a zero-length known-types array; Dim knownTypes(-1) creates an empty array,
    ''' not Nothing.
    ''' </summary>
    Public Function SerializeDataContract(value As Object, type As Type, useXML As Boolean) As String
        Dim knownTypes(-1) As Type
        Return SerializeDataContract(value, type, knownTypes, useXML)
    End Function

    ''' <summary>
    ''' With useXML, writes DataContract XML. Otherwise writes JSON through Newtonsoft.
    ''' DeserializeDataContract reads either form back.
    ''' </summary>
    Friend Function SerializeDataContract(value As Object, type As Type, knownTypes As Type(), useXML As Boolean) As String
        Dim retVal As String
        If useXML Then
            ' Types reached at runtime that differ from the declared ones must appear in
            ' knownTypes, or WriteObject fails.
            Dim ds As System.Runtime.Serialization.DataContractSerializer = New System.Runtime.Serialization.DataContractSerializer(type, knownTypes)
            Using buf As MemoryStream = New MemoryStream()
                Using xmlWriter As System.Xml.XmlTextWriter = New System.Xml.XmlTextWriter(buf, System.Text.Encoding.UTF8)
                    ds.WriteObject(xmlWriter, value)
                End Using
                retVal = UTF8ByteArrayToString(buf.GetBuffer)
            End Using
        Else
            Dim settings As Newtonsoft.Json.JsonSerializerSettings = New Newtonsoft.Json.JsonSerializerSettings()
            ' Auto adds a $type entry only where the runtime type differs from the declared one.
            ' TypeNameBinder decides how those types are named.
            settings.TypeNameHandling = Newtonsoft.Json.TypeNameHandling.Auto
            settings.SerializationBinder = New TypeNameBinder
            ' The JSON text goes through ReplaceTypeNames with True after serializing, and
            ' DeserializeDataContract calls it with False before parsing. Keep the two calls
            ' paired.
            retVal = TypeNameBinder.ReplaceTypeNames(Newtonsoft.Json.JsonConvert.SerializeObject(value, type, settings), True)
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Shortcut with a zero-length known-types array for the DataContract XML path.
    ''' </summary>
    Friend Function DeserializeDataContract(ByVal s As String, ByVal t As Type) As Object
        Dim knownTypes(-1) As Type
        Return DeserializeDataContract(s, t, knownTypes)
    End Function

    ''' <summary>
    ''' Chooses the format from the first non-blank character: "{" or "[" means JSON, any other
    ''' non-empty text means DataContract XML, and null or empty returns Nothing. Example: "  [1,2]"
    ''' takes the JSON path.
    ''' </summary>
    Friend Function DeserializeDataContract(ByVal s As String, ByVal t As Type, ByVal knownTypes As Type()) As Object
        Dim obj As Object = Nothing
        If String.IsNullOrEmpty(s) = False AndAlso (s.TrimStart.StartsWith(CHR_JSON_L) OrElse s.TrimStart.StartsWith(CHR_JSON_ARRAY_L)) Then
            s = TypeNameBinder.ReplaceTypeNames(s, False)
            Dim settings As Newtonsoft.Json.JsonSerializerSettings = _
                New Newtonsoft.Json.JsonSerializerSettings()
            settings.TypeNameHandling = Newtonsoft.Json.TypeNameHandling.Auto
            settings.SerializationBinder = New TypeNameBinder
            ' ReadAhead lets $type be found anywhere in an object, not only as its first property.
            settings.MetadataPropertyHandling = Newtonsoft.Json.MetadataPropertyHandling.ReadAhead
            obj = Newtonsoft.Json.JsonConvert.DeserializeObject(s, t, settings)
        ElseIf String.IsNullOrEmpty(s) = False Then
            Dim ds As System.Runtime.Serialization.DataContractSerializer = New System.Runtime.Serialization.DataContractSerializer(t, knownTypes)
            Using buf As MemoryStream = New MemoryStream(UTF8ByteArrayFromString(s))
                obj = ds.ReadObject(buf)
            End Using
        End If
        Return obj
    End Function

    ''' <summary>
    ''' Returns the text from the first "&lt;" to the last "&gt;" inclusive. This drops a leading
    ''' byte-order mark and the unused zero bytes that MemoryStream.GetBuffer returns past the
    ''' written length. Example: a buffer holding a BOM, "&lt;a/&gt;" and trailing zeros gives
    ''' "&lt;a/&gt;".
    ''' </summary>
    Private Function UTF8ByteArrayToString(ByVal characters As Byte()) As String
        Dim encoding As New System.Text.UTF8Encoding()

        Dim doStart As Integer = Array.IndexOf(characters, Convert.ToByte("<"c))
        Dim doEnd As Integer = Array.LastIndexOf(characters, Convert.ToByte(">"c))

        ' The count is the inclusive distance, doEnd - doStart + 1.
        UTF8ByteArrayToString = encoding.GetString(characters, doStart, doEnd - doStart + 1)
    End Function
    ''' <summary>
    ''' UTF8Encoding.GetBytes writes no byte-order mark, so the bytes start directly with the text.
    ''' </summary>
    Private Function UTF8ByteArrayFromString(ByVal s As String) As Byte()
        UTF8ByteArrayFromString = New UTF8Encoding().GetBytes(s)
    End Function


    ''' <summary>
    ''' Builds the known-types list for order serialization by scanning every type in this assembly.
    ''' It includes COrder and COrders and everything assignable to them, plus three exact types,
    ''' and then adds CLPHedgeQuote from the pricing library.
    ''' </summary>
    Friend Function GetOrderKnownTypes() As Type()
        Dim items As New ArrayList
        Dim at As Type() = System.Reflection.Assembly.GetExecutingAssembly.GetTypes
        Dim i As Integer = 0
        Dim cur As Type
        While i < at.Length
            cur = at(i)
            ' IsAssignableFrom is also true for the type itself, so COrder and COrders are in the
            ' list along with their subclasses.
            If GetType(COrder).IsAssignableFrom(cur) _
                Or GetType(COrders).IsAssignableFrom(cur) _
                Or cur Is GetType(COrderContingent) _
                Or cur Is GetType(COrderOptionLeg) _
                Or cur Is GetType(COrderResult) Then
                items.Add(cur)
            End If
            i += 1
        End While

        ' CLPHedgeQuote lives in another assembly, so the scan cannot find it and it is added by
        ' hand.
        items.Add(GetType(FxBPrices.CLPHedgeQuote))
        GetOrderKnownTypes = CType(items.ToArray(GetType(Type)), Type())
    End Function

    ''' <summary>
    ''' Known types for statistics: CFXBStat, CFXBStats and everything in this assembly assignable
    ''' to either.
    ''' </summary>
    Friend Function GetStatKnownTypes() As Type()
        Dim items As New ArrayList
        Dim at As Type() = System.Reflection.Assembly.GetExecutingAssembly.GetTypes
        Dim i As Integer = 0
        Dim cur As Type
        While i < at.Length
            cur = at(i)
            If (GetType(CFXBStat).IsAssignableFrom(cur) _
                Or GetType(CFXBStats).IsAssignableFrom(cur)) Then
                items.Add(cur)
            End If
            i += 1
        End While

        GetStatKnownTypes = CType(items.ToArray(GetType(Type)), Type())
    End Function

#End Region

#Region "NULLABLES"

    ''' <summary>
    ''' Lowers a key's count by one and removes the key when the count would reach zero, so the
    ''' dictionary only holds positive counts. Example: {a:2} becomes {a:1}, then a is removed. An
    ''' absent key is left alone.
    ''' </summary>
    Sub Decrement(Of T) _
    (ByVal dict As Dictionary(Of T, Integer), ByVal key As T)
        Dim i As Integer
        If dict Is Nothing Then
            Throw New ArgumentNullException("")
        ElseIf dict.TryGetValue(key, i) Then
            If i = 1 Then
                dict.Remove(key)
            Else
                dict(key) = i - 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raises a key's count, starting an absent key at 1. Together with Decrement, it gives a
    ''' reference count per key.
    ''' </summary>
    Sub Increment(Of T) _
    (ByVal dict As Dictionary(Of T, Integer), ByVal key As T)
        Dim i As Integer
        If dict Is Nothing Then
            Throw New ArgumentNullException("")
        ElseIf dict.TryGetValue(key, i) Then
            dict(key) = i + 1
        Else
            dict(key) = 1
        End If
    End Sub

#End Region

#Region "EXTENSION"
    ''' <summary>
    ''' Shallow copy into a new Dictionary that uses the default comparer, not any comparer of the
    ''' source. Duplicate keys in the sequence make ToDictionary throw ArgumentException.
    ''' </summary>
    Public Function Clone(Of T, V) _
    (ByVal dict As IEnumerable(Of KeyValuePair(Of T, V))) _
    As Dictionary(Of T, V)
        If dict Is Nothing Then
            Throw New ArgumentNullException("")
        End If
        Return dict.ToDictionary(Function(item) item.Key,
            Function(item) item.Value)
    End Function

    ''' <summary>
    ''' Groups a position under its AccountNumber. The List overload of AddToCollection is chosen,
    ''' so duplicates are kept.
    ''' </summary>
    Public Sub AddByAccount(dict As IDictionary(Of String, List(Of IBTPosition)), pos As IBTPosition)
        AddToCollection(dict, pos.AccountNumber, pos)
    End Sub

    ''' <summary>
    ''' Adds value to the set stored under key, creating the set the first time a key is seen.
    ''' </summary>
    Public Sub AddToCollection(Of K, V)(dict As IDictionary(Of K, HashSet(Of V)), key As K, value As V)
        If dict Is Nothing Then Throw New ArgumentNullException("")
        Dim hs As HashSet(Of V) = Nothing
        If Not dict.TryGetValue(key, hs) Then
            hs = New HashSet(Of V)
            dict.Add(key, hs)
        End If

        ' HashSet.Add ignores a value already present, so each value appears once per key.
        hs.Add(value)
    End Sub

    ''' <summary>
    ''' Same as the HashSet overload, except a List keeps duplicates and insertion order.
    ''' </summary>
    Public Sub AddToCollection(Of K, V)(dict As IDictionary(Of K, List(Of V)), key As K, value As V)
        If dict Is Nothing Then Throw New ArgumentNullException("")
        Dim list As List(Of V) = Nothing
        If Not dict.TryGetValue(key, list) Then
            list = New List(Of V)
            dict.Add(key, list)
        End If

        list.Add(value)
    End Sub

#End Region

#Region "IS NULL OR WHITE SPACE"

    ''' <summary>
    ''' True for null, for empty text and for text made only of white space. Example: "" and "  "
    ''' give True, while " a" gives False.
    ''' </summary>
    Public Function IsNullOrWhiteSpace(value As String) As Boolean
        If (value IsNot Nothing) Then
            ' All returns True on an empty sequence, which is how empty text counts as white
            ' space.
            Return value.All(Function(c) Char.IsWhiteSpace(c))
        End If

        Return True
    End Function

#End Region

#Region "XML"

    ''' <summary>
    ''' The element is created by xmlDoc but not attached; it must be appended somewhere to become
    ''' part of the tree.
    ''' </summary>
    Public Function XMLCreateNodeElement(ByRef xmlDoc As System.Xml.XmlDocument, ByVal strElementName As String) As System.Xml.XmlNode
        Return xmlDoc.CreateNode(System.Xml.XmlNodeType.Element, strElementName, "")
    End Function

    ''' <summary>
    ''' Sets an attribute on xmlNode, which must belong to xmlDoc. The value is converted with CStr.
    ''' </summary>
    Public Sub XMLCreateAttribute(ByRef xmlDoc As System.Xml.XmlDocument, ByRef xmlNode As System.Xml.XmlNode, ByVal strAttributeName As String, ByVal varAttributeValue As Object)
        Dim attr As System.Xml.XmlAttribute = xmlDoc.CreateAttribute(strAttributeName)
        attr.Value = CStr(varAttributeValue)
        ' SetNamedItem replaces an existing attribute of the same name instead of adding a second
        ' one.
        xmlNode.Attributes.SetNamedItem(attr)
    End Sub

    ''' <summary>
    ''' Creates an element, appends it as the last child of xmlParentNode, and returns it so callers
    ''' can nest further.
    ''' </summary>
    Public Function XMLAppendChildNode(ByRef xmlDoc As System.Xml.XmlDocument, ByRef xmlParentNode As System.Xml.XmlNode, ByVal strNodeName As String) As System.Xml.XmlNode
        Dim node As System.Xml.XmlNode = XMLCreateNodeElement(xmlDoc, strNodeName)
        xmlParentNode.AppendChild(node)
        Return node
    End Function

    Public Sub XMLAppendChildNode_String(ByRef xmlDoc As System.Xml.XmlDocument, ByRef xmlParentNode As System.Xml.XmlNode, ByVal strNodeName As String, ByVal strNodeValue As String)
        Dim node As System.Xml.XmlNode = XMLCreateNodeElement(xmlDoc, strNodeName)
        ' InnerText stores the value as text, so markup characters such as "<" are escaped, not
        ' parsed.
        node.InnerText = strNodeValue
        xmlParentNode.AppendChild(node)
    End Sub

#End Region

#Region "SITE"
    ' The names below are what the trading site's replies and pages are called by: the login
    ' reply's elements (read from below its root element), the pages under the site URL, the
    ' attributes of the report list and of a person. The stand-in server uses these same names.

    Public Const LOGIN_SU As String = "login"
    Public Const LOGOFF_SU As String = "logoff"
    Public Const VERSION_SU As String = "version"
    Public Const LOCALES_SU As String = "locales"
    Public Const TABPRIVS_SU As String = "tabprivs"
    Public Const REPORTS_SU As String = "reports"
    Public Const PagePerson As String = "person"
    Public Const ExecuteOrdersAction As String = "executeorders"
    Public Const RespondReportInfoCommand As String = "reportinfo"

    Public Const KEY_SESSION_ID As String = "sessionid"
    Public Const KEY_EXPIRATION As String = "expiration"
    ''' <summary>
    ''' A descendant XPath that matches tab/id elements anywhere under the node searched, not only
    ''' directly below it.
    ''' </summary>
    Public Const KEY_TAB_ID As String = "//tab/id"
    Public Const KEY_TAB_PATH As String = "path"
    Public Const LOGIN_TIMEOUT As String = "logintimeout"
    Public Const XML_COUNTRY As String = "country"
    Public Const XML_LANGUAGE As String = "language"

    ''' <summary>
    ''' Same text as KEY_SESSION_ID, so both names select the same element.
    ''' </summary>
    Public Const PathSessionID As String = KEY_SESSION_ID
    Public Const PathUserID As String = "userid"
    Public Const PathSiteName As String = "sitename"
    Public Const PathSiteURL As String = "siteurl"
    Public Const PathChatSupportID As String = "chatsupportid"
    Public Const PathTraderType As String = "tradertype"
    Public Const PathUseExchangeRate As String = "useexchangerate"
    Public Const PathOptionsWorksURL As String = "optionsworksurl"
    Public Const PathOptionsWorksName As String = "optionsworksname"
    Public Const PathPricingServer1 As String = "pricingserver1"
    Public Const PathPricingServer2 As String = "pricingserver2"
    Public Const PathPricingPort1 As String = "pricingport1"
    Public Const PathPricingPort2 As String = "pricingport2"
    Public Const PathAskAboveBidIsMinimumSpread As String = "askabovebidisminimumspread"

    Public Const gstrBASECURRENCY As String = "basecurrency"
    Public Const gstrGROUPNUMBER As String = "groupnumber"
    Public Const gstrCANGROUPTRADE As String = "cangrouptrade"
    Public Const gstrCANOVERRIDECOMMISSION As String = "canoverridecommission"
    Public Const gstrCAN_TRADE_CASH As String = "cantradecash"
    Public Const gstrCANTRADEFOROTHERS As String = "cantradeforothers"
    Public Const gstrCAN_TRADE_OPTIONS As String = "cantradeoptions"
    Public Const gstrCASH_ROUNDING_LENGTH As String = "cashroundinglength"
    Public Const gstrCOMPANYID As String = "companyid"
    Public Const gstrDISABLE_OPEN_SELL_OPTIONS As String = "disableopenselloptions"
    Public Const gstrISDEALER As String = "isdealer"
    Public Const gstrISDEMO As String = "isdemo"
    Public Const gstrMARGINPERCENTMAINTENANCE As String = "marginpercentmaintenance"
    Public Const gstrMARGINPERCENTMINIMUM As String = "marginpercentminimum"
    Public Const gstrMAXCOMMISSION As String = "maxcommission"
    Public Const gstrMAXORDERQUANTITY As String = "maxorderquantity"
    Public Const gstrOFFICE As String = "office"
    Public Const gstrPERSONLEVEL As String = "personlevel"
    Public Const gstrPERSONTYPE As String = "persontype"
    Public Const gstrPREMIUMCHARTS_DOWNLOAD_URL As String = "premiumchartsdownloadurl"
    Public Const gstrPREMIUMCHARTS_LOGON As String = "premiumchartslogon"
    Public Const gstrPREMIUMCHARTS_PASSWORD As String = "premiumchartspassword"
    Public Const gstrCHAT_URL As String = "chaturl"
    Public Const gstrKeyServerVersion As String = "serverversion"
    Public Const gstrKeyClosingTime As String = "closingtime"
    Public Const gstrKeyTimeZoneOffset As String = "timezoneoffset"

    ''' <summary>The server version Init accepts at least (major.minor.build).</summary>
    Public Const MINIMUMSERVERVERSION As String = "1.0.0"

    ' The report list's attributes (on each report element) and a person's (on the person element).
    Public Const CategoryIdAttr As String = "categoryid"
    Public Const CategoryNameAttr As String = "categoryname"
    Public Const ReportIdAttr As String = "id"
    Public Const XA_RptID As String = "id"
    Public Const XA_RptName As String = "name"
    Public Const XA_RptHidden As String = "hidden"
    Public Const XA_RptServletTarget As String = "servlettarget"
    Public Const XS_WorksheetEnterPersonNumber As String = "enterpersonnumber"
    Public Const XS_WorksheetAllowUser As String = "allowuser"
    Public Const XS_WorksheetTarget As String = "target"
    Public Const XS_WorksheetTargetServlet As String = "targetservlet"
    Public Const XS_ReportCoverageDaily As String = "daily"
    Public Const XS_ReportCoverageMonthly As String = "monthly"
    Public Const XS_ReportCoverageAnnual As String = "annual"
    Public Const XS_ReportCoverageSelect As String = "selectdate"
    Public Const XS_True As String = "true"
    Public Const XS_False As String = "false"
    Public Const cAttrBroker As String = "broker"
    Public Const cAttrClerk As String = "clerk"
    Public Const cAttrEmail As String = "email"
    Public Const cAttrFee As String = "fee"
    Public Const cAttrFirstName As String = "firstname"
    Public Const cAttrLastName As String = "lastname"
    Public Const cAttrMiddleName As String = "middlename"
    Public Const cAttrOfficeNumber As String = "office"
    Public Const cAttrPersonLevel As String = "personlevel"
    Public Const cAttrPersonNumber As String = "personnumber"
    Public Const cAttrPersonType As String = "persontype"
    Public Const cAttrSuffix As String = "suffix"
    Public Const cAttrTitle As String = "title"

    ''' <summary>An order reply is root/orderresult.</summary>
    Public Const constXMLRoot As String = "root"
    Public Const constXMLBodyNode As String = "orderresult"
    ''' <summary>A page body that starts with this is the site's error page.</summary>
    Public Const ERROR_PAGE_PREFIX As String = "<error"
    Friend Const CHR_JSON_L As String = "{"
    Friend Const CHR_JSON_ARRAY_L As String = "["
    Friend Const cSeperatorX As String = "x"
    ''' <summary>Date format of a report's reference date.</summary>
    Friend Const FORMATO_DATA_REPORT_PER_BG As String = "yyyyMMdd"
    ''' <summary>Timing category of quote responses.</summary>
    Friend Const GRAFICO As String = "BridgeTraderLink.QuoteResponse"

    ''' <summary>
    ''' ErrorSource, ErrSource, gstrErrSource and cErrSource are all equal to this value, so any of
    ''' them gives the same Err.Source.
    ''' </summary>
    Friend Const ERR_SOURCE As String = "BridgeTraderLink"
    Friend Const ErrorSource As String = ERR_SOURCE
    Friend Const ErrSource As String = ERR_SOURCE
    Friend Const gstrErrSource As String = ERR_SOURCE
    Friend Const cErrSource As String = ERR_SOURCE
    Friend Const ERR_MSG_LOGIN As String = "Login failed"
    Friend Const ERR_MSG_URL_NOT_ACCEPTED As String = "The site does not accept this address"
    Friend Const ERR_COMMUNICATION As String = "Communication with the server failed"
    Friend Const ERR_UNPARSABLE_RESULT As String = "The server answered with an error page"
    Friend Const ERR_FATALE As String = "Not connected to the trading server"
    Friend Const ERR_IBTREMOTEDISPOSE As String = "Disposing the remoting link failed"
    Friend Const ERRORE_GENERICO_SU_DISPOSE As String = "Disposing the accounts failed"
    Friend Const ERR_LOGIN_TIMEOUT As String = "The login reply names no site or login timeout for the remoting link"
    Friend Const UnknownOrderDescription As String = "Unknown order type"
    Friend Const gstrErrIncompatibleVersion As String = "Incompatible server version"
    Friend Const gstrErrServerUnavailable As String = "Server unavailable"
    Friend Const gstrErrHostNotResolved As String = "Host not resolved"
    Friend Const ErrReportsDateCannotBeInFuture As String = "The report date cannot be in the future"
    Friend Const cErrInvalidPersonXml As String = "Invalid person XML"

    ''' <summary>The closing time reads as hours-minutes(-seconds), e.g. "17-00".</summary>
    Friend Function getNumberSeperatorCharacter() As String
        Return "-"
    End Function

    ''' <summary>
    ''' Same character as getNumberSeperatorCharacter, kept as a separate function for the minute
    ''' part.
    ''' </summary>
    Friend Function getMinuteOffsetChar() As String
        Return "-"
    End Function

    ''' <summary>
    ''' New York's time zone, under which the trading day opens and closes: Mono knows it by its tz
    ''' name, Windows by its own.
    ''' </summary>
    Friend Function getMnemonicUniqueID() As String
        If Environment.OSVersion.Platform = PlatformID.Unix Then Return "America/New_York"
        Return "Eastern Standard Time"
    End Function

    ''' <summary>
    ''' Returns exactly what getMnemonicUniqueID returns, with the same platform check.
    ''' </summary>
    Friend Function getSgiltarUniqueid() As String
        Return getMnemonicUniqueID()
    End Function

    ''' <summary>
    ''' The program's setting (appSettings) of this name: the site URL and the trading server's
    ''' remoting host and port come from there.
    ''' </summary>
    Friend Function ReadAppSetting(key As String) As String
        ' AppSettings returns Nothing for a key that is not configured.
        Return System.Configuration.ConfigurationManager.AppSettings(key)
    End Function

    ''' <summary>
    ''' An absent or blank attribute returns defVal. Otherwise only "true" in any case, or "1",
    ''' counts as True. Example: " TRUE " gives True, because GetAttributeValue trims it, while
    ''' "yes" gives False.
    ''' </summary>
    Friend Function ReadAttributeBoolean(node As System.Xml.XmlNode, attrName As String, defVal As Boolean) As Boolean
        Dim s As String = GetAttributeValue(node, attrName, "")
        If s.Length = 0 Then Return defVal
        ' Any other non-empty value, such as "0" or "no", is False regardless of defVal.
        Return s.Equals(XS_True, StringComparison.OrdinalIgnoreCase) OrElse s = "1"
    End Function

    ''' <summary>
    ''' Uses the node's own OwnerDocument, so the attribute is created by the document that owns the
    ''' node.
    ''' </summary>
    Friend Sub WriteAttribute(node As System.Xml.XmlNode, attrName As String, value As Object)
        XMLCreateAttribute(node.OwnerDocument, node, attrName, value)
    End Sub
    ''' <summary>
    ''' The value named name of a node: its attribute of that name, else the text of its child element
    ''' of that name, else defVal.
    ''' </summary>
    Friend Function GetChildNodeValue(node As System.Xml.XmlNode, name As String, defVal As String) As String
        ' The attribute value is returned as stored, untrimmed, unlike GetAttributeValue. The
        ' child lookup treats name as an XPath relative to node.
        If node.Attributes IsNot Nothing AndAlso node.Attributes.ItemOf(name) IsNot Nothing Then Return node.Attributes.ItemOf(name).Value
        Return GetNodeText(node, name, defVal)
    End Function
#End Region
End Module

''' <summary>Where a report's worksheet is shown; X_Web is the site itself.</summary>
Public Enum btlWorksheetTargetType
    X_Web
End Enum
