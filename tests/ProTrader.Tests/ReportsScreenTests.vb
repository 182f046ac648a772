Imports System.IO
Imports System.Windows.Forms
Imports ProTrader.config
Imports ProTrader.workspace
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
        Inherits MarshalByRefObject

        ''' <summary>
        ''' Starts the program as Sub Main does, logged in, then clicks the main window's contract
        ''' specifications button: the title of the window it opens and the text shown once the
        ''' report came.
        ''' </summary>
        Public Function ContractSpecifications() As String()
            PTConfiguration.DataFolder = Path.Combine(Path.GetTempPath(), "pt-reports-" & Guid.NewGuid().ToString("N"))
            ProTrader.Main.Main.config = PTConfiguration.Load()
            ProTrader.Main.Main.Strings = New ProTrader.Strings.PTStrings(PTConfiguration.SettingsFolder, "en")
            ProTrader.Main.Main.workspace = PTWorkspace.Load(ProTrader.Main.Main.config.userWorkspaceFile, ProTrader.Main.Main.config.defaultStylesFile)
            ProTrader.Main.Main.ptApplication = New ProTrader.Base.PTApplication
            ProTrader.Main.Main.ptApplication.Login("trader", "trader1")
            Dim main As New ProTrader.Forms.PTFormMain
            ProTrader.Main.Main.mainForm = main
            Try
                main.Show()
                Application.DoEvents()
                main.ContractSpecToolStrip.Items(0).PerformClick()
                Dim browser As WebView2Text.TextWebView2 = Nothing
                Dim until As Date = Date.UtcNow.AddSeconds(30)
                Do
                    Application.DoEvents()
                    browser = Find(Of WebView2Text.TextWebView2)(main)
                Loop Until (browser IsNot Nothing AndAlso browser.Text <> "") OrElse Date.UtcNow > until
                Return {Find(Of ProTrader.Forms.PTFormReports)(main).Text, browser?.Text}
            Finally
                main.Close()
                ProTrader.Main.Main.ptApplication.Logoff()
            End Try
        End Function

        Private Shared Function Find(Of T As Control)(parent As Control) As T
            For Each child As Control In parent.Controls
                Dim found As T = If(TryCast(child, T), Find(Of T)(child))
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function
    End Class

    <Fact>
    Public Sub TheContractSpecificationsReportIsShownAsText()
        Dim result As String() = _standIn.InClientDomain(Of Program)().ContractSpecifications()
        Assert.Equal("Contract specifications", result(0))
        Assert.Equal({"Contract specifications", "Account 1001, balance 100,000.00" & ChrW(160) & "USD", "Order" & vbTab & "Symbol" & vbTab & "Side" & vbTab & "Quantity" & vbTab & "Price" & vbTab & "Status"},
                     result(1).Split({vbCrLf}, StringSplitOptions.None))
    End Sub

End Class
