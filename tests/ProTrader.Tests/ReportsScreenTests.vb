Imports Xunit

''' <summary>
''' The reports screen as the main window opens it, logged in to the stand-in trading server: where
''' no WebView2 browser can be made (under Mono) the report's text shows in its place.
''' </summary>
Public Class ReportsScreenTests
    Implements IClassFixture(Of TradingServerTests.StandIn)

    Private ReadOnly _standIn As TradingServerTests.StandIn

    Public Sub New(standIn As TradingServerTests.StandIn)
        _standIn = standIn
    End Sub

    ''' <summary>The program, in the client's application domain.</summary>
    Public Class Program
        Inherits ScreenProgram

        ''' <summary>
        ''' Starts the program as Sub Main does, logged in, then clicks the main window's contract
        ''' specifications button: the title of the window it opens and the text shown once the
        ''' report came.
        ''' </summary>
        Public Function ContractSpecifications() As String()
            Start()
            Try
                _main.ContractSpecToolStrip.Items(0).PerformClick()
                Dim browser As WebView2Text.TextWebView2 = Nothing
                WaitFor(Function()
                            browser = Find(Of WebView2Text.TextWebView2)()
                            Return browser IsNot Nothing AndAlso browser.Text <> ""
                        End Function)
                Return {Find(Of ProTrader.Forms.PTFormReports)().Text, browser?.Text}
            Finally
                [Stop]()
            End Try
        End Function
    End Class

    ''' <summary>Account 1001 holds one row: its group's waiting order, placed as the server starts (the data file's).</summary>
    <Fact>
    Public Sub TheContractSpecificationsReportIsShownAsText()
        Dim result As String() = _standIn.InClientDomain(Of Program)().ContractSpecifications()
        Assert.Equal("Contract specifications", result(0))
        Assert.Equal({"Contract specifications", "Account 1001, balance 100,000.00" & ChrW(160) & "USD", "Order" & vbTab & "Symbol" & vbTab & "Side" & vbTab & "Quantity" & vbTab & "Price" & vbTab & "Status",
                      "2" & vbTab & "EUR/USD" & vbTab & "BO" & vbTab & "1" & vbTab & "0" & vbTab & "P"},
                     result(1).Split({vbCrLf}, StringSplitOptions.None))
    End Sub

End Class
