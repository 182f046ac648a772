Imports BridgeTraderInterfaces
Imports Models
Imports Models.Accounts

Namespace Utilities

    ''' <summary>
    ''' Drives an office picker and a person picker (the data provider) from the accounts of the
    ''' logged-in user. The offices are the office numbers of the user's accounts; the persons are
    ''' those the trading server lists for the chosen office, or all of the user's while no office
    ''' is chosen (then led by the all-persons item, when asked). Refreshing a list keeps the
    ''' choice when it is still there. T is the type of a person item.
    ''' </summary>
    Public MustInherit Class PTAccountsManagerBase(Of T)
        Implements IDisposable

        ''' <summary>The person item that stands for all persons.</summary>
        Public Const AllPersonsItem As String = "*"

        Protected DataProvider As IAccountManagerDataProvider(Of T)
        Private mApplication As Base.PTApplication
        Private mOffices As New List(Of PTAccountListItem)
        Private mOfficeIsVisible As Boolean = True
        Private mPersonIsVisible As Boolean = True
        Private mPersonIsTextBox As Boolean

        Private mShowAllPersonItemForUnselectedOffice As Boolean = True

        ''' <summary>A change after Initialize lists the persons again.</summary>
        Public Property ShowAllPersonItemForUnselectedOffice As Boolean
            Get
                Return mShowAllPersonItemForUnselectedOffice
            End Get
            Set(ByVal value As Boolean)
                mShowAllPersonItemForUnselectedOffice = value
                If mApplication IsNot Nothing Then UpdatePersons(SelectedOffice)
            End Set
        End Property

        Protected Sub New()
        End Sub

        Protected Sub New(ByVal provider As IAccountManagerDataProvider(Of T))
            DataProvider = provider
        End Sub

        Protected MustOverride Function GetPersonObject(ByVal cust As String) As T
        Protected MustOverride Function GetPersonValue(ByVal personObj As T) As String

        Protected ReadOnly Property Application As Base.PTApplication
            Get
                Return mApplication
            End Get
        End Property

        ''' <summary>
        ''' Lists the offices of the application's user, and again whenever its accounts are
        ''' updated. The pickers are shown to a user who may trade for others.
        ''' </summary>
        Public Sub Initialize(ByVal app As Base.PTApplication)
            mApplication = app
            DataProvider.Visible = app.bridgeTrader.CanTradeForOthers
            AddHandler app.OnAccountInfoUpdate, AddressOf OnAccountInfoUpdate
            UpdateOfficeListing()
        End Sub

        ''' <summary>Raised from the trading link's thread.</summary>
        Protected Overridable Sub OnAccountInfoUpdate()
            UpdateOfficeListing()
        End Sub

        Private Sub UpdateOfficeListing()
            Dim office As String = SelectedOffice
            mOffices = mApplication.CurrentAccountList.Values.Select(Function(a) a.OfficeNumber).Distinct().OrderBy(Function(n) n).
                Select(Function(n) New PTAccountListItem(CStr(n), CStr(n))).ToList()
            DataProvider.UpdateAccountOfficesCollection(mOffices)
            DataProvider.AccountOfficesSelectedIndex = mOffices.FindIndex(Function(o) o.value = office)
            OnOfficeListingUpdated()
        End Sub

        ''' <summary>The persons follow the office listing.</summary>
        Protected Overridable Sub OnOfficeListingUpdated()
            UpdatePersons(SelectedOffice)
        End Sub

        ''' <summary>Lists the persons of the office (all the user's when it is empty), keeping the chosen one.</summary>
        Public Sub UpdatePersons(ByVal office As String)
            Dim person As String = SelectedPerson
            Dim persons As New List(Of String)
            If mApplication IsNot Nothing AndAlso mApplication.bridgeTrader IsNot Nothing Then persons.AddRange(mApplication.bridgeTrader.CustomerList(office))
            If String.IsNullOrEmpty(office) AndAlso ShowAllPersonItemForUnselectedOffice Then persons.Insert(0, AllPersonsItem)
            DataProvider.UpdatePersonsCollection(persons.Select(Function(p) GetPersonObject(p)).ToList())
            If Not String.IsNullOrEmpty(person) Then SelectedPerson = person
        End Sub

        ''' <summary>The chosen office's number, else the text typed in the office picker.</summary>
        Public Property SelectedOffice As String
            Get
                If DataProvider.OfficeSelected IsNot Nothing Then Return DataProvider.OfficeSelected.value
                Return If(DataProvider.AccountOfficeComboBoxText, "")
            End Get
            Set(ByVal value As String)
                DataProvider.AccountOfficesSelectedIndex = mOffices.FindIndex(Function(o) o.value = value)
                UpdatePersons(value)
            End Set
        End Property

        ''' <summary>The chosen person, or the text typed for it; Nothing while neither is there.</summary>
        Public Property SelectedPerson As String
            Get
                If mPersonIsTextBox Then Return DataProvider.PersonTextBoxText
                Dim person As T = DataProvider.SelectedPerson
                If person IsNot Nothing Then Return GetPersonValue(person)
                Dim text As String = DataProvider.PersonComboBoxText
                Return If(String.IsNullOrEmpty(text), Nothing, text)
            End Get
            Set(ByVal value As String)
                If mPersonIsTextBox Then
                    DataProvider.PersonTextBoxText = value
                    Return
                End If
                Dim persons As List(Of T) = If(DataProvider.PersonsCollection, Enumerable.Empty(Of T)()).ToList()
                Dim index As Integer = persons.FindIndex(Function(p) GetPersonValue(p) = value)
                If index >= 0 Then
                    DataProvider.SelectedPerson = persons(index)
                Else
                    DataProvider.PersonsSelectedIndex = -1
                    DataProvider.PersonComboBoxText = value
                End If
            End Set
        End Property

        Public ReadOnly Property AllPersonsSelected As Boolean
            Get
                Return SelectedPerson = AllPersonsItem
            End Get
        End Property

        Public Overridable Property OfficeIsVisible As Boolean
            Get
                Return mOfficeIsVisible
            End Get
            Set(ByVal value As Boolean)
                mOfficeIsVisible = value
            End Set
        End Property

        ''' <summary>The person is typed in a text box instead of picked from the list.</summary>
        Public Property PersonIsTextBox As Boolean
            Get
                Return mPersonIsTextBox
            End Get
            Set(ByVal value As Boolean)
                mPersonIsTextBox = value
                ShowPersonPicker()
            End Set
        End Property

        Public Property PersonIsVisible As Boolean
            Get
                Return mPersonIsVisible
            End Get
            Set(ByVal value As Boolean)
                mPersonIsVisible = value
                ShowPersonPicker()
            End Set
        End Property

        Public Property PersonIsEnabled As Boolean
            Get
                Return If(mPersonIsTextBox, DataProvider.IsPersonTextBoxEnabled, DataProvider.IsPersonComboBoxEnabled)
            End Get
            Set(ByVal value As Boolean)
                DataProvider.IsPersonTextBoxEnabled = value
                DataProvider.IsPersonComboBoxEnabled = value
            End Set
        End Property

        Private Sub ShowPersonPicker()
            DataProvider.IsPersonTextBoxVisible = mPersonIsVisible AndAlso mPersonIsTextBox
            DataProvider.IsPersonComboBoxVisible = mPersonIsVisible AndAlso Not mPersonIsTextBox
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If mApplication IsNot Nothing Then RemoveHandler mApplication.OnAccountInfoUpdate, AddressOf OnAccountInfoUpdate
        End Sub

    End Class

End Namespace
