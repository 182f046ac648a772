Imports Models.Accounts
Imports ProTrader.Base
Imports ProTrader.Controls
Imports ProTrader.workspace
Imports Xunit

''' <summary>
''' A screen's account selector, logged in to the stand-in trading server: its manager lists the
''' persons of an office from the user's accounts and keeps the chosen one.
''' </summary>
Public Class AccountSelectorTests
    Implements IClassFixture(Of TradingServerTests.StandIn)

    Private ReadOnly _standIn As TradingServerTests.StandIn

    Public Sub New(standIn As TradingServerTests.StandIn)
        _standIn = standIn
    End Sub

    ''' <summary>The program's selector and application, in the client's application domain.</summary>
    Public Class Program
        Inherits ScreenProgram

        Private ReadOnly _application As New PTApplication

        Private Shared Function Persons(selector As PTAccountSelector) As String
            Return String.Join(",", CType(selector, IAccountManagerDataProvider(Of String)).PersonsCollection)
        End Function

        ''' <summary>
        ''' The persons listed with no office chosen; those of office 0; the person chosen after
        ''' the list was refreshed; the office and person saved; the person of a second selector
        ''' that loaded them; how often choosing the office told of it.
        ''' </summary>
        Public Function ChooseAndKeep() As String()
            ProTrader.Main.Main.config = New ProTrader.config.PTConfiguration()
            ProTrader.Main.Main.Strings = New ProTrader.Strings.PTStrings(ProTrader.config.PTConfiguration.SettingsFolder, "en")
            ProTrader.Main.Main.workspace = PTWorkspace.Load(Nothing, Nothing)
            _application.Login("trader", "trader1")
            WaitFor(Function() _application.CurrentAccountList.Count > 0)
            Try
                Dim selector As New PTAccountSelector
                selector.Initialize(_application, New System.Windows.Forms.ToolTip, Models.Application.ApplicationModel.AppMsgBox)
                Dim manager = selector.AccountManager
                Dim unselected As String = Persons(selector)
                Dim officeChanges As Integer = 0
                AddHandler selector.cboOffices.SelectedIndexChanged, Sub() officeChanges += 1
                manager.SelectedOffice = "0"
                Dim ofOffice As String = Persons(selector)
                manager.SelectedPerson = "1002"
                manager.UpdatePersons(manager.SelectedOffice)
                Dim kept As String = manager.SelectedPerson
                Dim saved As New PTXmlAccount
                manager.Save(saved)
                Dim other As New PTAccountSelector
                other.Initialize(_application, New System.Windows.Forms.ToolTip, Models.Application.ApplicationModel.AppMsgBox)
                other.AccountManager.Load(saved)
                Return {unselected, ofOffice, kept, saved.office & "/" & saved.person, other.AccountManager.SelectedPerson, CStr(officeChanges)}
            Finally
                _application.Logoff()
            End Try
        End Function
    End Class

    <Fact>
    Public Sub ListsThePersonsOfAnOfficeAndKeepsTheChoice()
        Dim program As Program = _standIn.InClientDomain(Of Program)()
        Assert.Equal({"*,100,1001,1002", "100,1001,1002", "1002", "0/1002", "1002", "1"}, program.ChooseAndKeep())
    End Sub

End Class
