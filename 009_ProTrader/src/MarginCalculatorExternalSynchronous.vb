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
