Namespace Base

    Partial Public Class PTApplication

        ''' <summary>
        ''' The lot sizes a screen offers: the user's ten presets (Edit lot size), or the factory
        ''' presets when the user kept none or factoryPresets is True.
        ''' </summary>
        Public Function GetLotSizeList(ByVal factoryPresets As Boolean) As List(Of Models.PTListItem(Of Long))
            Dim presets As IEnumerable(Of Long) = [Enum].GetValues(GetType(Forms.PTLotSizeEditDialog.LotSizeFactoryPresets)).Cast(Of Forms.PTLotSizeEditDialog.LotSizeFactoryPresets)().Select(Function(p) CLng(p))
            Dim kept As List(Of UInteger) = Main.Main.config.GetAccountInfo(PTUser.currentUser).tradingDefaults.lotsSizePresets
            If Not factoryPresets AndAlso kept IsNot Nothing AndAlso kept.Count > 0 Then presets = kept.Select(Function(p) CLng(p))
            Return presets.Select(Function(p) New Models.PTListItem(Of Long)(p, CStr(p))).ToList()
        End Function

        ''' <summary>
        ''' The server tells whose positions and margin changed (an order filled, closed or was
        ''' cancelled): that person's account and the user's, which holds it, load again, and the
        ''' screens showing them follow.
        ''' </summary>
        Private Sub RemotingClient_PersonMarginUpdate(ByVal personNumber As Integer) Handles mRemotingClient.PersonMarginUpdate
            If Not running Then Return
            For Each number As String In {CStr(personNumber), bridgeTrader.UserID}.Distinct()
                bridgeTrader.Accounts.GetAccount(number).Reload()
            Next
        End Sub

    End Class

End Namespace
