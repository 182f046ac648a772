Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports ProTrader.Base
Imports ProTrader.Controls

Namespace Forms

    ''' <summary>
    ''' The order ticket of a group position: the ticket's order goes to every account of the
    ''' group that holds the position, listed beside it with its quantity and, once sent, the
    ''' server's answer for it. Opened from Open positions on a position of a group order.
    ''' </summary>
    Public Class PTFormGroupOrder
        Inherits PTFormOrder
        Implements IOrderForm

        Friend ReadOnly PtGridDE As New PTGridDE With {.Dock = DockStyle.Right, .Width = 240}
        Private ReadOnly mGridView As New PTGridDEView

        Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
            MyBase.New(LoadedByWorkspace, dockableWindow)
            mIsGroupOrderForm = True
            PtGridDE.MainView = mGridView
            PtGridDE.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {mGridView})
            mGridView.CreateDataColumn("col.account", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near)
            mGridView.CreateDataColumn("col.quantity", GetType(Integer), Nothing, DevExpress.Utils.HorzAlignment.Far)
            mGridView.CreateDataColumn("col.status", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near)
            mGridView.CreateLayout(DockStyle.Right)
            Width += PtGridDE.Width
            Controls.Add(PtGridDE)
            PtGridDE.BringToFront()
        End Sub

        ''' <summary>The accounts' grid takes the workspace's grid style, as the other screens' grids do.</summary>
        Public Overrides Sub UpdateStyle()
            MyBase.UpdateStyle()
            mGridView.Style = Main.Main.workspace.styles.grid
        End Sub

        ''' <summary>
        ''' The ticket for the position, then one row for each account of the group holding it; the
        ''' ticket's quantity is each account's, as a group's orders carry the same quantity each.
        ''' </summary>
        Private Sub InitializeTicket(ByVal operationType As Models.PTOrderOperationType, Optional ByVal product As String = "", Optional ByVal customOrderSize As Integer = 0, Optional ByRef position As IBTOpenPosition = Nothing, Optional ByVal optionType As fxbOptionType = fxbOptionType.fxbOptionCall, Optional ByVal strike As Double = 0, Optional ByVal tenor As String = "") Implements IOrderForm.InitializeForm
            InitializeForm(PTFormOrderTicketView.TicketOperation(operationType), product, customOrderSize, position, optionType, strike, tenor)
            mGridView.DataClear(False)
            If position Is Nothing OrElse mAccount Is Nothing Then Return
            For Each balance As IBTAccountBalanceInfo In mAccount.Balances
                Dim member As IBTOpenPosition = mAccount.OpenPositionByGroupOrderNumber(position.GroupOrderNumber, balance.AccountNumber)
                If member IsNot Nothing Then mGridView.AddData(New PTGridRow From {{"col.account", member.AccountNumber}, {"col.quantity", CInt(member.Quantity)}}, False)
            Next
            mGridView.BestFitColumns()
        End Sub

        ''' <summary>One input for each account listed.</summary>
        Protected Overrides Function GetOrderInputs(ByVal bUsePositionNumber As Boolean, ByVal dblRequestedPrice As Double, ByVal strSymbol As String) As List(Of PTOrder.orderInputs)
            Return mGridView.DataQueryRows("").Select(Function(r) New PTOrder.orderInputs With {.person_number = CLng(r("col.account").Value)}).ToList()
        End Function

        Protected Overrides Function ValidateGroupOrderQty() As Boolean
            Return NumericUpDownSize.Value > 0 AndAlso mGridView.RowCount > 0
        End Function

        ''' <summary>
        ''' Each account's row takes the server's answer for it, and the status line says processed,
        ''' or the first failure; True when every order went through.
        ''' </summary>
        Protected Overrides Function UpdateGroupOrderGrid(ByRef objOrder As PTOrder, ByVal buyOrSell As BridgeTraderBuyIndicator) As Boolean
            Dim allDone As Boolean = objOrder.mOrderResults.Count > 0
            Dim failure As String = Nothing
            For Each result As IOrderResult In objOrder.mOrderResults
                If result Is Nothing Then
                    allDone = False
                    failure = If(failure, mStrings.GetValue("error.unknown.order.result"))
                    Continue For
                End If
                allDone = allDone AndAlso result.SuccessCode = 1
                Dim status As String = If(result.SuccessCode = 1, mStrings.GetValue("status.order.sucess.processed"), PTOrder.ResultToString(CType(result.SuccessCode, PTOrder.PTActivitySuccessEnum), mStrings))
                If result.SuccessCode <> 1 Then failure = If(failure, String.Format(mStrings.GetValue("error.order.failed") & " ({0})", status))
                mGridView.MergeData(New PTGridRow From {{"col.account", result.PersonNumber}}, New PTGridRow From {{"col.status", status}}, Nothing, False)
            Next
            SetStatus(If(failure, mStrings.GetValue(If(allDone, "status.order.sucess.processed", "error.unknown.order.result"))))
            Return allDone
        End Function

    End Class

End Namespace
