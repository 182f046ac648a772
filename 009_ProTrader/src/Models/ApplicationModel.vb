Imports System.IO
Imports EvtaTro.ProTrader.Model.Interfaces
Imports FxBPricesInterfaces

Namespace Global.Models.Application

    ''' <summary>
    ''' The services the whole program shares: the log, the message box, the timing of named
    ''' sections, and the symbols' formats. The application facade hands in the symbols of the
    ''' pricing server (SymbolsCompany) once it has them.
    ''' </summary>
    Partial Public Class ApplicationModel

        Public Shared ReadOnly Property Logger As New ApplicationLogger
        Public Shared ReadOnly Property AppMsgBox As IMessageBox = New ApplicationMessageBox
        Public Shared ReadOnly Property FinancialDataFormatsInstance As New FinancialDataFormats
        Public Shared ReadOnly Property FinancialDataOptionsTooltipInstance As New FinancialDataOptionsTooltip

        ''' <summary>The symbols of the pricing server, by name.</summary>
        Public Shared Property SymbolsCompany As ISymbolCollection

        ''' <summary>The pricing server's current company prices of the user's account.</summary>
        Public Shared ReadOnly Property FxbRemoteCurrent As New CurrentCompanyPrices

        ''' <summary>The decimals of a symbol's prices; the symbol is its short or its long name.</summary>
        Public Shared Function GetSymbolDecimalPlaces(ByVal symbol As String) As Integer
            Return If(SymbolsCompany(symbol), FindSymbol(symbol)).DecimalPlaces
        End Function

        ''' <summary>Strikes are quoted with the decimals of their symbol's prices, whatever the expiry.</summary>
        Public Shared Function GetStrikeDecimalPlaces(ByVal symbol As String, ByVal expiry As Date) As Integer
            Return GetSymbolDecimalPlaces(symbol)
        End Function

        Public Shared Function GetStrikeDecimalPlaces(ByVal symbol As String, ByVal strikes As IOptionQuoteRange) As Integer
            Return GetSymbolDecimalPlaces(symbol)
        End Function

        Public Shared Function GetBenchmarker() As IBenchmarker
            Return New Benchmarker
        End Function

        Public Shared Function GetDebugBenchmarker() As IBenchmarker
            Return New Benchmarker
        End Function

        ''' <summary>Times the section from now until it is disposed, under its name; no benchmarker, no timing.</summary>
        Public Shared Function CreateBenchmarkingSection(ByVal bm As IBenchmarker, ByVal name As String) As IBenchmarkingSection
            Return New BenchmarkingSection(TryCast(bm, Benchmarker), name)
        End Function

        ''' <summary>Hands the timings, if any, to the logger with the prefix; clear starts them again.</summary>
        Public Shared Sub ProcessBenchmarkerStats(ByVal prefix As String, ByVal bm As IBenchmarker, ByVal logger As Action(Of String), ByVal clear As Boolean)
            Dim timings As Benchmarker = TryCast(bm, Benchmarker)
            If timings Is Nothing OrElse timings.IsEmpty Then Return
            logger(prefix & ": " & timings.Stats())
            If clear Then timings.Clear()
        End Sub

        Public Shared Sub LogBenchmarkerStats(ByVal prefix As String, ByVal bm As IBenchmarker, Optional ByVal level As LoggerConstants.LogLevel = LoggerConstants.LogLevel.Debug, Optional ByVal clear As Boolean = True)
            ProcessBenchmarkerStats(prefix, bm, Sub(text) Logger.WriteToLog(text, level), clear)
        End Sub

        ''' <summary>The total time and count of each named section, in the order first seen.</summary>
        Private Class Benchmarker
            Implements IBenchmarker

            Private ReadOnly mTotals As New Dictionary(Of String, TimeSpan)
            Private ReadOnly mCounts As New Dictionary(Of String, Integer)

            Public Sub Add(ByVal name As String, ByVal elapsed As TimeSpan)
                SyncLock mTotals
                    If Not mTotals.ContainsKey(name) Then
                        mTotals(name) = TimeSpan.Zero
                        mCounts(name) = 0
                    End If
                    mTotals(name) += elapsed
                    mCounts(name) += 1
                End SyncLock
            End Sub

            Public ReadOnly Property IsEmpty As Boolean
                Get
                    Return mTotals.Count = 0
                End Get
            End Property

            ''' <summary>For example "mergedata 1.5ms/3, all 4.0ms/1".</summary>
            Public Function Stats() As String
                SyncLock mTotals
                    Return String.Join(", ", mTotals.Keys.Select(Function(k) String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1:0.0}ms/{2}", k, mTotals(k).TotalMilliseconds, mCounts(k))))
                End SyncLock
            End Function

            Public Sub Clear() Implements IBenchmarker.Clear
                SyncLock mTotals
                    mTotals.Clear()
                    mCounts.Clear()
                End SyncLock
            End Sub
        End Class

        Private Class BenchmarkingSection
            Implements IBenchmarkingSection

            Private ReadOnly mBenchmarker As Benchmarker
            Private ReadOnly mName As String
            Private ReadOnly mWatch As Stopwatch = Stopwatch.StartNew()

            Public Sub New(ByVal bm As Benchmarker, ByVal name As String)
                mBenchmarker = bm
                mName = name
            End Sub

            Public Sub Dispose() Implements IDisposable.Dispose
                If mBenchmarker IsNot Nothing Then mBenchmarker.Add(mName, mWatch.Elapsed)
            End Sub
        End Class

    End Class

    ''' <summary>The program's log file, ProTrader.log in the data folder, opened on the first entry.</summary>
    Public Class ApplicationLogger

        Private mLog As ElsymLogger.ThreadLogger

        Public Sub WriteToLog(ByVal message As String, Optional ByVal level As LoggerConstants.LogLevel = LoggerConstants.LogLevel.Info)
            SyncLock Me
                If mLog Is Nothing Then mLog = New ElsymLogger.ThreadLogger(Path.Combine(ProTrader.config.PTConfiguration.DataFolder, "ProTrader.log"))
            End SyncLock
            Dim entryLevel As ElsymLogger.LogLevel
            Select Case level
                Case LoggerConstants.LogLevel.Debug : entryLevel = ElsymLogger.LogLevel.Info
                Case LoggerConstants.LogLevel.Info : entryLevel = ElsymLogger.LogLevel.Normal
                Case LoggerConstants.LogLevel.WarningLogLevel : entryLevel = ElsymLogger.LogLevel.HIGH
                Case Else : entryLevel = ElsymLogger.LogLevel.ERR
            End Select
            mLog.SetState(message, entryLevel, False)
        End Sub

    End Class

    ''' <summary>
    ''' The message box of the program: errors are shown and logged, debug notes only logged. A
    ''' message that is a key of the texts is shown translated.
    ''' </summary>
    Public Class ApplicationMessageBox
        Implements IMessageBox

        Private Shared Function Text(ByVal message As String) As String
            Dim texts As ProTrader.Strings.PTStrings = ProTrader.Main.Main.Strings
            Return If(texts Is Nothing, message, texts.GetValueWithDefault(message, message))
        End Function

        Private Shared Sub Show(ByVal message As String)
            ApplicationModel.Logger.WriteToLog(message, LoggerConstants.LogLevel.Error)
            MessageBox.Show(message, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub

        Public Sub ErrorMsg(ex As Exception) Implements IMessageBox.ErrorMsg
            Show(ex.Message)
        End Sub

        Public Sub ErrorMsg(message As String, Optional suffix As String = "") Implements IMessageBox.ErrorMsg
            Show(Text(message) & suffix)
        End Sub

        Public Sub ErrorMsg(message As String, ex As Exception, Optional suffix As String = "") Implements IMessageBox.ErrorMsg
            Show(Text(message) & suffix & Environment.NewLine & ex.Message)
        End Sub

        Public Sub LogErrorMsg(ex As Exception) Implements IMessageBox.LogErrorMsg
            ApplicationModel.Logger.WriteToLog(ex.ToString(), LoggerConstants.LogLevel.Error)
        End Sub

        Public Sub LogErrorMsg(context As String, ex As Exception) Implements IMessageBox.LogErrorMsg
            ApplicationModel.Logger.WriteToLog(context & ": " & ex.ToString(), LoggerConstants.LogLevel.Error)
        End Sub

        Public Sub DebugMsg(ex As Exception, Optional context As String = "") Implements IMessageBox.DebugMsg
            ApplicationModel.Logger.WriteToLog(context & ": " & ex.ToString(), LoggerConstants.LogLevel.Debug)
        End Sub

        ''' <summary>Asked on the thread of the first open window, after the caller has returned.</summary>
        Public Sub QuestionStrNonModal(titleKey As String, question As String, callback As Action(Of Object), extraData As Object()) Implements IMessageBox.QuestionStrNonModal
            Dim ask As Action = Sub()
                                    Dim answer As MsgBoxResult = CType(MessageBox.Show(Text(question), Text(titleKey), MessageBoxButtons.YesNo, MessageBoxIcon.Question), MsgBoxResult)
                                    callback(New Models.Logger.MessageBoxResults With {.Result = answer, .ExtraData = extraData})
                                End Sub
            If System.Windows.Forms.Application.OpenForms.Count > 0 Then
                System.Windows.Forms.Application.OpenForms(0).BeginInvoke(ask)
            Else
                ask()
            End If
        End Sub

    End Class

    ''' <summary>The tooltip of an option quote's price in the option grids.</summary>
    Public Class FinancialDataOptionsTooltip

        ''' <summary>
        ''' The option (product, call or put, strike, expiry), the price of the side (the offer to
        ''' buy at, the bid to sell at) in the decimals, its volatility and its delta.
        ''' </summary>
        Public Function GetOptionQuoteToolTip(ByVal quote As IOptionQuote, ByVal side As BridgeTraderInterfaces.BridgeTraderBuyIndicator, ByVal decimals As Integer) As String
            Dim texts As ProTrader.Strings.PTStrings = ProTrader.Main.Main.Strings
            Dim isBuy As Boolean = side = BridgeTraderInterfaces.BridgeTraderBuyIndicator.Buy
            Return String.Join(Environment.NewLine, {
                quote.SymbolLongName & " " & texts.GetValue(If(quote.OptionType = fxbOptionType.Put, "lbl.put", "lbl.call")),
                texts.GetValue("lbl.strike") & ": " & ProTrader.Utilities.Format.FormatValueWithDecimals(quote.StrikePrice, decimals),
                texts.GetValue("lbl.expiry") & ": " & quote.ExpirationDate.ToString("d", ProTrader.Main.Main.ptApplication.CurrentPTPCulture),
                texts.GetValue(If(isBuy, "col.ask", "col.bid")) & ": " & ProTrader.Utilities.Format.FormatValueWithDecimals(quote.PriceData(If(isBuy, PriceValueTypes.Ask, PriceValueTypes.Bid)), decimals),
                texts.GetValue("col.volatility.percent") & ": " & Microsoft.VisualBasic.Format(quote.OptionCalcData(OptionCalcValueTypes.volatility), "0.00 %"),
                texts.GetValue("col.delta") & ": " & quote.GreekData(GreekValueTypes.delta).ToString("0.00")})
        End Function

    End Class

    ''' <summary>The format strings of option strikes.</summary>
    Public Class FinancialDataFormats

        ''' <summary>Thousands grouped, with the given decimals.</summary>
        Public Function GetStrikeFormatString(ByVal decimals As Integer) As String
            Return ProTrader.Utilities.Format.DecimalFormatString(decimals)
        End Function

        Public Function GetStrikeFormatString(ByVal symbol As String, ByVal expiry As Date) As String
            Return GetStrikeFormatString(ApplicationModel.GetStrikeDecimalPlaces(symbol, expiry))
        End Function

        Public Function GetStrikeFormatString(ByVal symbol As String, ByVal strikes As IOptionQuoteRange) As String
            Return GetStrikeFormatString(ApplicationModel.GetStrikeDecimalPlaces(symbol, strikes))
        End Function

    End Class

    ''' <summary>A symbol's company prices as the program's application has them now.</summary>
    Public Class CurrentCompanyPrices
        Public Function CompanyPrices(ByVal symbol As String) As ICompanyPrices
            Return Global.ProTrader.Main.Main.ptApplication.GetCurrentPrice(symbol)
        End Function
    End Class

End Namespace
