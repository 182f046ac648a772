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

    End Class

End Namespace
