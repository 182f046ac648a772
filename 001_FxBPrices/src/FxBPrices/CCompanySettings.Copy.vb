Imports FxBPricesInterfaces

Namespace FxBPrices

Partial Public Class CCompanySettings

    Public Sub New(ByVal CompanyPrices As ICompanyPrices)
        Me.New(CompanyPrices, Nothing)
    End Sub

    ''' <summary>A copy of source's settings as they are now (see getSettings).</summary>
    Friend Sub New(ByVal source As CCompanySettings)
        Me.New(source.mCompanyPrices, source.mSettingsData.GetOrCreateChild(source))
        mSymbol = source.mSymbol
    End Sub

    ''' <summary>Identifies the content: the expiries with their versions, so it changes with any change.</summary>
    Friend ReadOnly Property GID As String
        Get
            SyncLock (CType(mSettingsData.SettingsCollection, ICollection).SyncRoot)
                Return String.Join(";", mSettingsData.SettingsCollection.Select(Function(s) s.Key.Ticks & ":" & CType(s.Value, CPricesSettings).Version))
            End SyncLock
        End Get
    End Property

    Friend Function Clone() As CCompanySettings
        Return New CCompanySettings(Me)
    End Function

End Class

End Namespace
