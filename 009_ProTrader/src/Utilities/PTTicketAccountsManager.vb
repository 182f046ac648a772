' Drives the order ticket's account selector, whose person entries are plain account strings, on
' top of a shared accounts manager base. Initialize runs the base setup and then shapes the panel
' by operation type and user role. Cross-modify tickets opened from the blotter or order depth
' hide the office choice, show the person as a text box and preselect the open position's account.
' The selection and commission handlers all raise one AccountPanelUpdated event.
Imports BridgeTraderInterfaces
Imports PTPresentation
Imports PTPresentation.ViewModels
Imports ProTrader.Forms
Imports ProTrader.Base

Namespace Utilities

Public Class PTTicketAccountsManager : Inherits PTAccountsManagerBase(Of Models.PTListItem(Of String))

   Private tktViewModel As TicketViewModel
   Protected formOrderTicketView As PTFormOrderTicketView

   Public Event AccountPanelUpdated As EventHandler

   Protected Overrides Function GetPersonObject(ByVal cust As String) As Models.PTListItem(Of String)
      ' Each person item uses the same string as both its value and its display text.
      Return New Models.PTListItem(Of String)(cust, cust)
   End Function

   Protected Overrides Function GetPersonValue(ByVal personObj As Models.PTListItem(Of String)) As String
      Return personObj?.value
   End Function

   Protected Overrides Sub OnOfficeListingUpdated()
      ' The base office listing refresh is skipped for the two cross-modify operation types, whose
      ' account is taken from the open position in Initialize.
      If formOrderTicketView.OperationType <> Models.PTOrderOperationType.NewCrossModifyOrderFromBlotter AndAlso
         formOrderTicketView.OperationType <> Models.PTOrderOperationType.NewCrossModifyOrderFromOrderDepth Then

         MyBase.OnOfficeListingUpdated()
      End If
   End Sub

   Public Sub Initialize()

      ' Base initialization runs first and the settings below are applied on top of it.
      ' formOrderTicketView and tktViewModel are dereferenced here, so both must be assigned
      ' before this call.
      MyBase.Initialize(Main.ptApplication)

      ' The account selector is enabled or disabled together with the product combo box.
      Enabled = tktViewModel.IsProductComboBoxEnabled
      ' The office choice is shown only on non-cross-modify tickets whose user is neither an
      ' office nor an office employee.
      OfficeIsVisible = formOrderTicketView.OperationType <> (Models.PTOrderOperationType.NewCrossModifyOrderFromBlotter) And
         formOrderTicketView.OperationType <> (Models.PTOrderOperationType.NewCrossModifyOrderFromOrderDepth) And
         Not PTUser.currentUser.isOffice And Not PTUser.currentUser.isOfficeEmployee

      PersonIsTextBox = formOrderTicketView.OperationType = Models.PTOrderOperationType.NewCrossModifyOrderFromBlotter Or
         formOrderTicketView.OperationType = Models.PTOrderOperationType.NewCrossModifyOrderFromOrderDepth

      ShowAllPersonItemForUnselectedOffice = False

      If (formOrderTicketView.OperationType = Models.PTOrderOperationType.NewCrossModifyOrderFromBlotter Or
         formOrderTicketView.OperationType = Models.PTOrderOperationType.NewCrossModifyOrderFromOrderDepth) Then
         ' The cross-modify branch takes priority over the customer branch. On other operations, a
         ' user who is not a customer gets no preselected person.
         SelectedPerson = CType(formOrderTicketView.OpenPosition, IBTPosition).AccountNumber
      ElseIf (PTUser.currentUser.isCustomer) Then
         SelectedPerson = PTUser.currentUser.ID
      End If

   End Sub

   Public Property Enabled() As Boolean
      Get
         Return tktViewModel.AccountsSelector.IsControlEnabled
      End Get

      Set(ByVal Value As Boolean)
         tktViewModel.AccountsSelector.IsControlEnabled = Value
      End Set
   End Property


   Private Sub OnOfficeSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
      Dim selectedItem = tktViewModel.AccountsSelector.OfficeSelected
      ' Persons are reloaded only while the view model has an office selected; the reload uses the
      ' SelectedOffice property.
      If selectedItem IsNot Nothing Then
         UpdatePersons(SelectedOffice)

         RaiseEvent AccountPanelUpdated(Me, New EventArgs())
      End If
   End Sub

   Private Sub OnPersonNumberSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
      RaiseEvent AccountPanelUpdated(Me, New EventArgs())
   End Sub

   Private Sub OnCommissionValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      RaiseEvent AccountPanelUpdated(Me, New EventArgs())
   End Sub

   Private Sub OnCommissionOverrideCheckBoxStateChanged(ByVal sender As Object, ByVal e As EventArgs)
      RaiseEvent AccountPanelUpdated(Me, New EventArgs())
   End Sub

End Class

End Namespace
