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
        ''' specifications button: the title of the window it opens, the text shown once the report
        ''' came, and whether Update is enabled then. Where the report's category is hidden, another
        ''' category is listed instead.
        ''' </summary>
        Public Function ContractSpecifications(ByVal itsCategoryHidden As Boolean) As String()
            Start()
            Try
                If itsCategoryHidden Then
                    Dim categories As List(Of ProTrader.Base.PTReports.PTReportCategory) = ProTrader.Main.Main.ptApplication.reportsInfo.categories
                    categories.Single(Function(c) c.id = "1").hidden = True
                    Dim other As New ProTrader.Base.PTReports.PTReportCategory With {.id = "2", .name = "Other"}
                    other.reports.Add(New ProTrader.Base.PTReports.PTReport With {.id = "1", .name = "Statement", .enableDTD = True})
                    categories.Add(other)
                End If
                _main.ContractSpecToolStrip.Items(0).PerformClick()
                Dim browser As WebView2Text.TextWebView2 = Nothing
                Dim screen As ProTrader.Forms.PTFormReports = Find(Of ProTrader.Forms.PTFormReports)()
                WaitFor(Function()
                            browser = Find(Of WebView2Text.TextWebView2)()
                            Return browser IsNot Nothing AndAlso browser.DocumentTitle = screen.Text
                        End Function)
                Return {screen.Text, browser?.Text, CStr(screen.ButtonUpdate.Enabled)}
            Finally
                [Stop]()
            End Try
        End Function
    End Class

    ''' <summary>The symbols' specifications show as text, and the screen is ready for the next report.</summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub TheContractSpecificationsReportIsShownAsTextAndUpdateIsEnabledAgain(itsCategoryHidden As Boolean)
        Dim result As String() = _standIn.InClientDomain(Of Program)().ContractSpecifications(itsCategoryHidden)
        Assert.Equal("Contract specifications", result(0))
        Assert.Equal({"Contract specifications", "Symbol" & vbTab & "Contract size" & vbTab & "Decimals" & vbTab & "Tenors", "EUR/USD" & vbTab & "100000" & vbTab & "5" & vbTab & "30D 91D 182D 365D",
                      "USD/JPY" & vbTab & "100000" & vbTab & "3" & vbTab & "30D 365D", "GBP/USD" & vbTab & "100000" & vbTab & "5" & vbTab & "30D 365D"},
                     result(1).Split({vbCrLf}, StringSplitOptions.None))
        Assert.Equal("True", result(2))
    End Sub

End Class
