Imports System.ComponentModel
Imports System.IO
Imports ProTrader.Base
Imports ProTrader.config
Imports Xunit

''' <summary>
''' The configuration keeps the trading defaults of each account apart, announces changes of the
''' trading properties, and keeps them through a save into the user's data folder.
''' </summary>
Public Class ConfigurationTests

    <Fact>
    Public Sub TradingDefaultsAreKeptPerAccount()
        PTConfiguration.DataFolder = Path.Combine(Path.GetTempPath(), "pt-config-" & Guid.NewGuid().ToString("N"))
        Dim config As PTConfiguration = PTConfiguration.Load()
        Dim first As New PTUser With {.ID = "1001"}
        Dim second As New PTUser With {.ID = "1002"}
        Dim changes As New List(Of String)
        AddHandler config.GetAccountInfo(first).TradingProperties.PropertyChanged, Sub(sender As Object, e As PropertyChangedEventArgs) changes.Add(e.PropertyName)

        config.GetAccountInfo(first).TradingProperties.orderSize = 5
        config.GetAccountInfo(first).tradingDefaults.stopLimitGap = 25
        config.GetAccountInfo(second).TradingProperties.orderMode = Models.OrderMode.DoubleClick

        Assert.Equal({"orderSize"}, changes)
        Assert.Same(config.GetAccountInfo(first), config.GetAccountInfo(New PTUser With {.ID = "1001"}))
        Assert.Equal(5, config.GetAccountInfo(first).tradingDefaults.orderSize)

        config.Save()
        Dim reloaded As PTConfiguration = PTConfiguration.Load()

        Assert.Equal(5, reloaded.GetAccountInfo(first).tradingDefaults.orderSize)
        Assert.Equal(25, reloaded.GetAccountInfo(first).tradingDefaults.stopLimitGap)
        Assert.Equal(Models.OrderMode.Interactive, reloaded.GetAccountInfo(first).TradingProperties.orderMode)
        Assert.Equal(1, reloaded.GetAccountInfo(second).TradingProperties.orderSize)
        Assert.Equal(Models.OrderMode.DoubleClick, reloaded.GetAccountInfo(second).tradingDefaults.orderMode)
        Assert.Equal(3, reloaded.workspaceTemplates.general.Count)
    End Sub

End Class
