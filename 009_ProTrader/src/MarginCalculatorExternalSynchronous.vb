Imports BridgeTraderInterfaces

''' <summary>
''' ReadOnly fixes only the list references; the caller's ArrayLists are shared, so their contents
''' can still change.
''' </summary>
Friend Class MarginInputParameters
	Public ReadOnly mSellOrdersList As ArrayList
	Public ReadOnly mBuyOrdersList As ArrayList
	Public ReadOnly mOrderAccount As IBTAccount
	Public ReadOnly mPersonNumber As String

	Public Sub New(sellOrdersList As ArrayList, buyOrdersList As ArrayList, orderAccount As IBTAccount, personNumber As String)
		mSellOrdersList = sellOrdersList
		mBuyOrdersList = buyOrdersList
		mOrderAccount = orderAccount
		mPersonNumber = personNumber
	End Sub
End Class

''' <summary>
''' Both results are set once here and never reassigned.
''' </summary>
Friend Class MarginOutputParameters
	Public ReadOnly bidBalanceInfo As IBTAccountBalanceInfo
	Public ReadOnly askBalanceInfo As IBTAccountBalanceInfo

	Public Sub New(bidBalanceInfo As IBTAccountBalanceInfo, askBalanceInfo As IBTAccountBalanceInfo)
		Me.bidBalanceInfo = bidBalanceInfo
		Me.askBalanceInfo = askBalanceInfo
	End Sub
End Class

''' <summary>
''' The host's margin calculator of the FX tools: the order account's balance as it would stand
''' after the sell orders (bid) and after the buy orders (ask), worked out at once on the caller's
''' thread through the account's margin of new orders (002's CBTAccount.BalanceWithOrders).
''' </summary>
Friend Class MarginCalculatorExternalSynchronous
	Public Function Calculate(input As MarginInputParameters) As MarginOutputParameters
		Dim account As CBTAccount = CType(input.mOrderAccount, CBTAccount)
		Return New MarginOutputParameters(account.BalanceWithOrders(input.mSellOrdersList.Cast(Of IOrderOpen)()), account.BalanceWithOrders(input.mBuyOrdersList.Cast(Of IOrderOpen)()))
	End Function
End Class
