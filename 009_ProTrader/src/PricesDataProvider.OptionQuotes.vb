Imports FxBPricesInterfaces

''' <summary>The screens' option quotes of a tenor, now (PTOptionQuoteRow).</summary>
Partial Public NotInheritable Class PricesDataProvider

    ''' <summary>The option quotes of the tenor, set up from the company prices at the server's time.</summary>
    Public Shared Function CurrentPTOptionQuoteRow(ByVal tenor As String, ByVal companyPrice As ICompanyPrices) As Base.PTOptionQuoteRow
        Dim row As New Base.PTOptionQuoteRow(Main.ptApplication)
        row.Initialize(tenor, companyPrice, Main.ptApplication.GetServerTime())
        Return row
    End Function

    ''' <summary>The quotes of the tenor's strikes that may be traded, of the calls or of the puts.</summary>
    Public Shared Function CurrentOptionQuoteRange(ByVal optionType As fxbOptionType, ByVal tenor As String, ByVal companyPrice As ICompanyPrices) As IOptionQuoteRange
        Return CurrentPTOptionQuoteRow(tenor, companyPrice).newUpdatedOptionQuoteRange(optionType, False, Date.MinValue)
    End Function

End Class
