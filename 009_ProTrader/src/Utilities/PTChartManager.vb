' Opens a chart window for a symbol at a chosen price bar duration. The string overload maps a
' menu command key to a duration value and passes it to the enum overload. That overload builds
' the chart form, registers it with the workspace main group under a new id, makes it dockable and
' displays it under the same id. Errors in any of these steps are shown in a message box and are
' not passed to the caller.
Imports BridgeTraderInterfaces
Imports PTPresentation
Imports ProTrader.Main
Imports ProTrader.Forms

Namespace Utilities

Friend Module PTChartManager

   Public Sub LaunchChart(ByVal symbol As String, ByVal priceBarDurationStringID As String)
      ' Daily is the fallback: a key that matches none of the cases below, including Nothing,
      ' leaves this value unchanged, so the chart opens with daily bars.
      Dim priceBarDurationID As Models.PriceBarDurationCommandIDs = Models.PriceBarDurationCommandIDs.Daily

      Select Case priceBarDurationStringID

         Case "menu.show.chart.one.minute.titlecase"
            priceBarDurationID = Models.PriceBarDurationCommandIDs.OneMinute
         Case "menu.show.chart.two.minutes.titlecase"
            priceBarDurationID = Models.PriceBarDurationCommandIDs.TwoMinutes
         Case "menu.show.chart.five.minutes.titlecase"
            priceBarDurationID = Models.PriceBarDurationCommandIDs.FiveMinutes
         Case "menu.show.chart.fifteen.minutes.titlecase"
            priceBarDurationID = Models.PriceBarDurationCommandIDs.FifteenMinutes
         Case "menu.show.chart.sixty.minutes.titlecase"
            priceBarDurationID = Models.PriceBarDurationCommandIDs.SixtyMinutes
         Case "menu.show.chart.thirty.minutes.titlecase"
            priceBarDurationID = Models.PriceBarDurationCommandIDs.ThirtyMinutes
         Case "menu.show.chart.ticks.titlecase"
            priceBarDurationID = Models.PriceBarDurationCommandIDs.Ticks
         Case "menu.show.chart.daily.titlecase"
            priceBarDurationID = Models.PriceBarDurationCommandIDs.Daily
         Case "menu.show.chart.monthly.titlecase"
            priceBarDurationID = Models.PriceBarDurationCommandIDs.Monthly

      End Select

      LaunchChart(symbol, priceBarDurationID)

   End Sub

   Public Sub LaunchChart(ByVal symbol As String, ByVal priceBarDurationId As Models.PriceBarDurationCommandIDs)

      Try
         ' The cursor is reset to Default on both the success path and in the Catch block, so a
         ' failure does not leave the wait cursor showing.
         mainForm.Cursor = Cursors.WaitCursor

         Dim newForm As New PTFormChartFX(False, True)
         newForm.Symbol = symbol
         newForm.PriceBarDurationID = priceBarDurationId

         'Add form to workspace
         Dim chartFXId As Guid = Main.workspace.mainGroup.GetNewFormId()
         ' The same id is passed here and later to DisplayForm, which ties the workspace entry to
         ' the displayed window.
         Main.workspace.mainGroup.AddForm(CType(newForm, Form), GetType(workspace.PTWorkspaceWinChartFX), chartFXId)
         Main.workspace.mainGroup.SetFormDockableProperties(CType(newForm, Form))

         mainForm.DisplayForm(CType(newForm, Form), chartFXId)

         mainForm.Cursor = Cursors.Default

      Catch ex As Exception

         mainForm.Cursor = Cursors.Default

         ' The exception is shown to the user and not rethrown, so the caller cannot tell that the
         ' chart failed to open.
         Models.Application.ApplicationModel.AppMsgBox.ErrorMsg(ex)

      End Try

   End Sub


End Module

End Namespace
