Imports FxBPrices
Imports FxBPricesInterfaces
Imports Xunit

''' <summary>
''' The pricing-model settings of company prices: XML export and import, merge and difference,
''' and the entry that a tenor resolves to.
''' </summary>
Public Class CompanySettingsTests

    Private Shared ReadOnly Entered As New Date(2025, 3, 4)
    Private Shared ReadOnly April As New Date(2025, 4, 3, 14, 0, 0)
    Private Shared ReadOnly June As New Date(2025, 6, 4, 14, 0, 0)

    Private Shared Function Settings(aprilVol As Double) As ICompanyPrices
        Dim prices As ICompanyPrices = CompanyPrices("1001", "")
        AddSettings(prices, Entered, Tuple.Create(April, aprilVol), Tuple.Create(June, 0.12))
        Return prices
    End Function

    Private Shared Function Atm(prices As ICompanyPrices, expiry As Date) As Double
        Return prices.Settings.PricesSettings(expiry).SettingsData(SettingValueTypes.AtmVolatility)
    End Function

    <Fact>
    Public Sub Exported_settings_import_equal()
        Dim xml As String = Settings(0.11).SettingsModels.ExportXML()
        Dim imported As ICompanyPrices = CompanyPrices("1002", "")
        imported.SettingsModels.ImportXML(xml)

        Assert.Equal(xml, imported.SettingsModels.ExportXML())
        Assert.Equal(0.11, Atm(imported, April))
        Assert.Equal(June, imported.Settings.PricesSettings(June).ExpirationDate)
        Assert.Equal(Entered, imported.Settings.PricesSettings(June).EntryDate)

        ' A text that begins with an XML declaration imports the same.
        Dim declared As ICompanyPrices = CompanyPrices("1003", "")
        declared.SettingsModels.ImportXML("<?xml version=""1.0"" encoding=""utf-8""?>" & xml)
        Assert.Equal(0.11, Atm(declared, April))
    End Sub

    <Fact>
    Public Sub Merge_changes_only_what_the_second_document_holds()
        Dim prices As ICompanyPrices = Settings(0.11)
        Dim change As ICompanyPrices = CompanyPrices("1001", "")
        Dim entry As New CPricesSettings(change, change.Calendar) With {.ExpirationDate = April}
        entry.SettingsData(SettingValueTypes.AtmVolatility) = 0.2
        Dim model As ICompanySettings = New CCompanySettings(change)
        model.Add(entry)
        change.SettingsModels.Add(model)

        prices.SettingsModels.ImportXmlMerge(change.SettingsModels.ExportXML())

        Assert.Equal(0.2, Atm(prices, April))
        Assert.Equal(0.01, prices.Settings.PricesSettings(April).SettingsData(SettingValueTypes.PutSkew))
        Assert.Equal(Entered, prices.Settings.PricesSettings(April).EntryDate)
        Assert.Equal(0.12, Atm(prices, June))
    End Sub

    <Fact>
    Public Sub The_difference_holds_just_the_changed_settings_and_merges_into_the_other()
        Dim before As ICompanyPrices = Settings(0.11)
        Dim after As ICompanyPrices = Settings(0.15)

        Dim diff As String = before.SettingsModels.ExportXmlDiff(after.SettingsModels)

        Assert.Contains("AtmVolatility=""0.15""", diff)
        Assert.DoesNotContain("0.12", diff)
        Assert.DoesNotContain("PutSkew", diff)
        before.SettingsModels.ImportXmlMerge(diff)
        Assert.Equal(after.SettingsModels.ExportXML(), before.SettingsModels.ExportXML())

        ' In the element layout, a period that only this side holds is removed by the merge.
        Dim withJune As ICompanyPrices = Settings(0.11), withoutJune As ICompanyPrices = CompanyPrices("1001", "")
        AddSettings(withoutJune, Entered, Tuple.Create(April, 0.11))
        withJune.SettingsModels.XMLFormat = FxBXMLFormat.fbxErrorString
        withJune.SettingsModels.ImportXmlMerge(withJune.SettingsModels.ExportXmlDiff(withoutJune.SettingsModels))
        Assert.Equal(1, withJune.SettingsModels(0).Count)
    End Sub

    <Fact>
    Public Sub Company_prices_of_an_account_read_the_settings_of_a_tenor()
        Dim prices As ICompanyPrices = CompanyPrices("1001", Settings(0.11).SettingsModels.ExportXML())
        Dim trade As New Date(2025, 3, 4, 15, 0, 0)

        ' 1M expires on 3 April, an entry of the settings; 2M on 2 May, which takes the next entry.
        Assert.Equal(0.11, prices.Settings.PricesSettings("1M", trade).SettingsData(SettingValueTypes.AtmVolatility))
        Dim twoMonths As IPricesSettings = prices.Settings.PricesSettings("2M", trade)
        Assert.Equal(0.12, twoMonths.SettingsData(SettingValueTypes.AtmVolatility))
        Assert.Equal(New Date(2025, 5, 2, 14, 0, 0), twoMonths.ExpirationDate)

        ' Settings made without company prices have no calendar to work a tenor out with.
        Dim alone As ICompanySettings = New CCompanySettings(CType(Nothing, ICompanyPrices))
        alone.Add(New CPricesSettings(Nothing, Nothing) With {.ExpirationDate = April})
        Assert.Null(alone.PricesSettings("2M", trade))
    End Sub

End Class
