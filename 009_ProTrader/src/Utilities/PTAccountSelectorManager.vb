Imports BridgeTraderInterfaces
Imports ProTrader.workspace

Namespace Utilities

    ''' <summary>
    ''' The account manager of a screen's account selector (PTAccountSelector): offices and persons
    ''' as its base lists them, the office picker shown or enabled, and the choice kept in the
    ''' workspace.
    ''' </summary>
    Public Class PTAccountSelectorManager
        Inherits PTAccountsManagerBase(Of String)

        Private ReadOnly mSelector As Controls.PTAccountSelector

        ''' <param name="ownerForm">The screen the selector sits on; Nothing outside a PTForm.</param>
        Public Sub New(ByVal selector As Controls.PTAccountSelector, ByVal ownerForm As Forms.PTForm)
            MyBase.New(selector)
            mSelector = selector
        End Sub

        Protected Overrides Function GetPersonObject(ByVal cust As String) As String
            Return cust
        End Function

        Protected Overrides Function GetPersonValue(ByVal personObj As String) As String
            Return personObj
        End Function

        ''' <summary>The accounts' update comes from the trading link; the selector changes on its own thread.</summary>
        Protected Overrides Sub OnAccountInfoUpdate()
            If mSelector.InvokeRequired Then
                mSelector.BeginInvoke(New Action(AddressOf OnAccountInfoUpdate))
            Else
                MyBase.OnAccountInfoUpdate()
            End If
        End Sub

        Public Overrides Property OfficeIsVisible As Boolean
            Get
                Return mSelector.IsAccountOfficeComboBoxVisible
            End Get
            Set(ByVal value As Boolean)
                mSelector.IsAccountOfficeComboBoxVisible = value
            End Set
        End Property

        Public Property OfficeIsEnabled As Boolean
            Get
                Return mSelector.IsAccountOfficesComboBoxEnabled
            End Get
            Set(ByVal value As Boolean)
                mSelector.IsAccountOfficesComboBoxEnabled = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return DataProvider.Visible
            End Get
            Set(ByVal value As Boolean)
                DataProvider.Visible = value
            End Set
        End Property

        ''' <summary>The kind of person the screen asks for (a report's category).</summary>
        Public Property PersonType As BridgeTraderPersonTypes

        ''' <summary>The office while only the office is asked for, else the person.</summary>
        Public Property SelectedValue As String
            Get
                Return If(OfficeIsVisible AndAlso Not PersonIsVisible, SelectedOffice, SelectedPerson)
            End Get
            Set(ByVal value As String)
                If OfficeIsVisible AndAlso Not PersonIsVisible Then SelectedOffice = value Else SelectedPerson = value
            End Set
        End Property

        ''' <summary>Chooses the account and the office it belongs to.</summary>
        Public Sub SetAccount(ByVal account As String)
            Dim info As accountInfoStruct
            Dim number As Integer
            If Integer.TryParse(account, number) AndAlso Application.CurrentAccountList.TryGetValue(number, info) Then SelectedOffice = CStr(info.OfficeNumber)
            SelectedPerson = account
        End Sub

        Public Sub Load(ByVal account As PTXmlAccount)
            If account.office IsNot Nothing Then SelectedOffice = account.office
            If account.person IsNot Nothing Then SelectedPerson = account.person
        End Sub

        Public Sub Save(ByVal account As PTXmlAccount)
            account.office = SelectedOffice
            account.person = SelectedPerson
        End Sub

    End Class

End Namespace
