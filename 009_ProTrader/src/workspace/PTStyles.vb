' Holds the default-backed style settings for a chart window and a chat control. Each class keeps
' its settings in public PTXmlColor and PTXmlFont fields. Initialize creates only the fields that
' are still Nothing, so values already assigned are kept. Reset first calls Initialize, so that
' every field exists, and then overwrites each field in place with the same defaults. The chart
' style can also look up a study or drawing color by reflection: it builds a field name from a
' ChartFX enum value, which means those field names are part of the lookup contract. Callers can
' read fields directly only after Initialize has run; the two lookup methods call Initialize
' themselves.
Imports System.Xml.Serialization
Imports ProTrader.Config

Namespace workspace

#Region " PTFXChartStyle "

    ''' <summary>
    ''' Chart appearance settings: menu style, fonts, border, price-series colors, study line
    ''' colors, drawing tool colors and order text colors. The names of the study and drawing fields
    ''' must follow the pattern expected by FindStudyColor and FindDrawingFeatureColor.
    ''' </summary>
    Public Class PTFXChartStyle

        Implements IPTStyle

#Region " Members "
        ' Menu
        Public menuStyle As PTMainMenuStyle

        ' Label and border attributes
        Public legendFont As PTXmlFont
        ''' <summary>
        ''' Defaults to Arial 8 with a White fore color, set in both Initialize and Reset.
        ''' </summary>
        Public balloonLabelFont As PTXmlFont
        ''' <summary>
        ''' Defaults to Silver; Reset restores Silver even if Initialize has just created it.
        ''' </summary>
        Public borderColor As PTXmlColor

#Region " Chart Colors "

        ' Chart line colors
        Public lineChartColor As PTXmlColor
        ''' <summary>
        ''' Shares its default with ohlcChartWickColor, TypicalPriceLineColor,
        ''' CommodityChannelIndexLineColor and MACDLineColor. These are separate objects, so
        ''' changing one does not change the others.
        ''' </summary>
        Public hlcChartColor As PTXmlColor
        ''' <summary>
        ''' The wick color applies to every candle, while the up and down colors below default to
        ''' Green and Red.
        ''' </summary>
        Public ohlcChartWickColor As PTXmlColor
        Public ohlcChartPriceUpColor As PTXmlColor
        Public ohlcChartPriceDownColor As PTXmlColor

        ' Study upper line color
        Public SimpleMovingAverageLineColor As PTXmlColor
        ''' <summary>
        ''' Study color fields are found by FindStudyColor only when the text before "LineColor"
        ''' exactly matches, case included, the name of an AnalyticalStudy member. Renaming a field
        ''' silently makes its lookup return Nothing.
        ''' </summary>
        Public SimpleMovingAverage10LineColor As PTXmlColor
        Public SimpleMovingAverage50LineColor As PTXmlColor
        Public SimpleMovingAverage200LineColor As PTXmlColor
        ''' <summary>
        ''' The defaults cycle through one small palette. For example, this field,
        ''' NegativeVolumeIndexLineColor and PercentualRateOfChangeLineColor all start with the same
        ''' four values.
        ''' </summary>
        Public ExponentialMovingAverageLineColor As PTXmlColor
        Public TriangularMovingAverageLineColor As PTXmlColor
        Public WeightedMovingAverageLineColor As PTXmlColor
        Public BollingerBandsLineColor As PTXmlColor
        Public EnvelopesLineColor As PTXmlColor
        Public MedianPriceLineColor As PTXmlColor
        Public TypicalPriceLineColor As PTXmlColor
        Public WeightedCloseLineColor As PTXmlColor
        ''' <summary>
        ''' Defaults to the same values as lineChartColor.
        ''' </summary>
        Public VolumeLineColor As PTXmlColor
        Public MassIndexLineColor As PTXmlColor
        Public PriceAndVolumeTrendLineColor As PTXmlColor
        Public VolumeOscillatorLineColor As PTXmlColor
        Public VolatilityChaikinsLineColor As PTXmlColor
        Public OnBalanceVolumeLineColor As PTXmlColor
        Public NegativeVolumeIndexLineColor As PTXmlColor
        Public PositiveVolumeIndexLineColor As PTXmlColor
        Public EaseOfMovementLineColor As PTXmlColor
        Public WilliamsRLineColor As PTXmlColor
        Public AverageTrueRangeLineColor As PTXmlColor
        Public CommodityChannelIndexLineColor As PTXmlColor
        ''' <summary>
        ''' Last of the upper study colors; Initialize and Reset handle the lower study colors right
        ''' after it in the same way.
        ''' </summary>
        Public StochasticsLineColor As PTXmlColor

        ' Study lower line color
        Public AccumulationDistributionLineColor As PTXmlColor
        ''' <summary>
        ''' Lower study colors follow the same naming rule as the upper ones, so FindStudyColor
        ''' reaches them as well.
        ''' </summary>
        Public ChaikinOscillatorLineColor As PTXmlColor
        Public MoneyFlowIndexLineColor As PTXmlColor
        Public StandardDeviationLineColor As PTXmlColor
        Public RateOfChangeLineColor As PTXmlColor
        Public PercentualRateOfChangeLineColor As PTXmlColor
        Public PerformanceLineColor As PTXmlColor
        Public MomentumLineColor As PTXmlColor
        Public DetrendedPriceOscillatorLineColor As PTXmlColor
        Public RelativeStrengthIndexLineColor As PTXmlColor
        Public VerticalHorizontalFilterLineColor As PTXmlColor
        Public TRIXLineColor As PTXmlColor
        ''' <summary>
        ''' MACD is written in capitals, so an enum member spelled differently in case would not
        ''' find this field.
        ''' </summary>
        Public MACDLineColor As PTXmlColor

#End Region

#Region " Drawing Colors "
        ' Drawing studies default colors
        Public gannFanLineColor As PTXmlColor
        ' Drawings default colors
        Public fibonacciArcsLineColor As PTXmlColor
        ''' <summary>
        ''' Drawing color fields start with a lowercase letter because FindDrawingFeatureColor
        ''' lowers only the first character of the enum name. For example, FibonacciFan becomes
        ''' "fibonacciFanLineColor".
        ''' </summary>
        Public fibonacciFanLineColor As PTXmlColor
        Public fibonacciRetracementLineColor As PTXmlColor
        Public fibonacciTimeZonesLineColor As PTXmlColor
        ''' <summary>
        ''' Found only if an AnalyticalDrawing member is named exactly like this prefix apart from
        ''' its first letter.
        ''' </summary>
        Public midpointTironeLevelsLineColor As PTXmlColor
        Public meanTironeLevelsLineColor As PTXmlColor
        Public speedResistanceLinesLineColor As PTXmlColor
        Public quadrantLinesLineColor As PTXmlColor
        ''' <summary>
        ''' The prefix here is "trend", so the lookup reaches this field only for a drawing member
        ''' whose name, with its first letter lowered, is "trend".
        ''' </summary>
        Public trendLineColor As PTXmlColor

#End Region

#Region " Trades Colors "
        ' SpotOrderTicket
        Public spotOrderTextColor As PTXmlColor

        ''' <summary>
        ''' Each pending order variant defaults to a darker or related shade of its non-pending
        ''' counterpart: Red and DarkRed here.
        ''' </summary>
        Public spotPendingOrderTextColor As PTXmlColor

        ''' <summary>
        ''' Limit orders default to Orange, and pending limit orders to DarkOrange.
        ''' </summary>
        Public spotLimitOrderTextColor As PTXmlColor

        ''' <summary>
        ''' Set to DarkOrange by both Initialize and Reset.
        ''' </summary>
        Public spotPendingLimitOrderTextColor As PTXmlColor

        ''' <summary>
        ''' Stop orders default to Peru, and pending stop orders to Brown.
        ''' </summary>
        Public spotStopOrderTextColor As PTXmlColor

        ''' <summary>
        ''' The trade text fields end in "TextColor", so neither lookup method can return them.
        ''' </summary>
        Public spotPendingStopOrderTextColor As PTXmlColor
        ' Option
        Public optionOrderTextColor As PTXmlColor

        ''' <summary>
        ''' The option order colors use a green and blue family (Green, DarkGreen, Blue, DarkBlue,
        ''' BlueViolet, DarkMagenta) to set them apart from the red and orange spot family.
        ''' </summary>
        Public optionPendingOrderTextColor As PTXmlColor

        ''' <summary>
        ''' Defaults to Blue.
        ''' </summary>
        Public optionLimitOrderTextColor As PTXmlColor

        ''' <summary>
        ''' Defaults to DarkBlue.
        ''' </summary>
        Public optionPendingLimitOrderTextColor As PTXmlColor

        ''' <summary>
        ''' Defaults to BlueViolet.
        ''' </summary>
        Public optionStopOrderTextColor As PTXmlColor

        ''' <summary>
        ''' Defaults to DarkMagenta, the same named color as midpointTironeLevelsLineColor.
        ''' </summary>
        Public optionPendingStopOrderTextColor As PTXmlColor

#End Region

#End Region

#Region " IPTStyle Interface "

        ''' <summary>
        ''' Fills in missing settings without overwriting existing ones. Every field is checked for
        ''' Nothing on its own, so a partly filled instance ends up with the values it had plus
        ''' defaults for the gaps. Calling it more than once is harmless.
        ''' </summary>
        Public Sub Initialize() Implements IPTStyle.Initialize

            ' A new menu style is created only when missing, but its Initialize always runs, so an
            ' existing menu style also gets its own gaps filled.
            If (Me.menuStyle Is Nothing) Then
                Me.menuStyle = New PTMainMenuStyle
            End If
            Me.menuStyle.Initialize()

            ' The temporary GDI Font is disposed at End Using, so SetFrom has to take from it
            ' whatever it needs before that point.
            If (Me.legendFont Is Nothing) Then
                Me.legendFont = New PTXmlFont
                Using defaultFont As New Font("Arial", 10)
                    Me.legendFont.SetFrom(defaultFont)
                End Using
            End If

            ' Checked apart from the font itself, because an existing font object may still have
            ' no fore color.
            If (Me.legendFont.foreColor Is Nothing) Then
                Me.legendFont.foreColor = New PTXmlColor(Color.Black)
            End If

            ' Same pattern as the legend font, but with size 8 and a White fore color.
            If (Me.balloonLabelFont Is Nothing) Then
                Me.balloonLabelFont = New PTXmlFont
                Using defaultFont As New Font("Arial", 8)
                    Me.balloonLabelFont.SetFrom(defaultFont)
                End Using
            End If

            If (Me.balloonLabelFont.foreColor Is Nothing) Then
                Me.balloonLabelFont.foreColor = New PTXmlColor(Color.White)
            End If

            ' Plain color fields need only a single Nothing check.
            If (Me.borderColor Is Nothing) Then
                Me.borderColor = New PTXmlColor(Color.Silver)
            End If

            ' The numeric literals here are repeated in Reset; a default changed in one place must
            ' also be changed in the other, or the two methods will disagree.
            If (Me.lineChartColor Is Nothing) Then
                Me.lineChartColor = New PTXmlColor(255, 215, 65, 67)
            End If

            If (Me.hlcChartColor Is Nothing) Then
                Me.hlcChartColor = New PTXmlColor(255, 5, 47, 91)
            End If

            If (Me.ohlcChartWickColor Is Nothing) Then
                Me.ohlcChartWickColor = New PTXmlColor(255, 5, 47, 91)
            End If

            If (Me.ohlcChartPriceUpColor Is Nothing) Then
                Me.ohlcChartPriceUpColor = New PTXmlColor(Color.Green)
            End If

            If (Me.ohlcChartPriceDownColor Is Nothing) Then
                Me.ohlcChartPriceDownColor = New PTXmlColor(Color.Red)
            End If

            ' The study defaults start here and run in the same order as the field declarations.
            If (Me.SimpleMovingAverageLineColor Is Nothing) Then
                Me.SimpleMovingAverageLineColor = New PTXmlColor(255, 64, 109, 199)
            End If

            If (Me.SimpleMovingAverage10LineColor Is Nothing) Then
                Me.SimpleMovingAverage10LineColor = New PTXmlColor(255, 133, 173, 255)
            End If

            If (Me.SimpleMovingAverage50LineColor Is Nothing) Then
                Me.SimpleMovingAverage50LineColor = New PTXmlColor(255, 0, 133, 35)
            End If

            If (Me.SimpleMovingAverage200LineColor Is Nothing) Then
                Me.SimpleMovingAverage200LineColor = New PTXmlColor(255, 103, 207, 191)
            End If

            If (Me.ExponentialMovingAverageLineColor Is Nothing) Then
                Me.ExponentialMovingAverageLineColor = New PTXmlColor(255, 229, 122, 0)
            End If

            If (Me.TriangularMovingAverageLineColor Is Nothing) Then
                Me.TriangularMovingAverageLineColor = New PTXmlColor(255, 255, 51, 109)
            End If

            If (Me.WeightedMovingAverageLineColor Is Nothing) Then
                Me.WeightedMovingAverageLineColor = New PTXmlColor(255, 30, 157, 164)
            End If

            If (Me.BollingerBandsLineColor Is Nothing) Then
                Me.BollingerBandsLineColor = New PTXmlColor(255, 210, 89, 217)
            End If

            If (Me.EnvelopesLineColor Is Nothing) Then
                Me.EnvelopesLineColor = New PTXmlColor(255, 137, 0, 143)
            End If

            If (Me.MedianPriceLineColor Is Nothing) Then
                Me.MedianPriceLineColor = New PTXmlColor(255, 153, 27, 0)
            End If

            If (Me.TypicalPriceLineColor Is Nothing) Then
                Me.TypicalPriceLineColor = New PTXmlColor(255, 5, 47, 91)
            End If

            If (Me.WeightedCloseLineColor Is Nothing) Then
                Me.WeightedCloseLineColor = New PTXmlColor(255, 191, 235, 119)
            End If

            If (Me.VolumeLineColor Is Nothing) Then
                Me.VolumeLineColor = New PTXmlColor(255, 215, 65, 67)
            End If

            If (Me.MassIndexLineColor Is Nothing) Then
                Me.MassIndexLineColor = New PTXmlColor(255, 255, 197, 82)
            End If

            If (Me.PriceAndVolumeTrendLineColor Is Nothing) Then
                Me.PriceAndVolumeTrendLineColor = New PTXmlColor(255, 64, 109, 199)
            End If

            If (Me.VolumeOscillatorLineColor Is Nothing) Then
                Me.VolumeOscillatorLineColor = New PTXmlColor(255, 133, 173, 255)
            End If

            If (Me.VolatilityChaikinsLineColor Is Nothing) Then
                Me.VolatilityChaikinsLineColor = New PTXmlColor(255, 0, 133, 35)
            End If

            If (Me.OnBalanceVolumeLineColor Is Nothing) Then
                Me.OnBalanceVolumeLineColor = New PTXmlColor(255, 103, 207, 191)
            End If

            If (Me.NegativeVolumeIndexLineColor Is Nothing) Then
                Me.NegativeVolumeIndexLineColor = New PTXmlColor(255, 229, 122, 0)
            End If

            If (Me.PositiveVolumeIndexLineColor Is Nothing) Then
                Me.PositiveVolumeIndexLineColor = New PTXmlColor(255, 30, 157, 164)
            End If

            If (Me.EaseOfMovementLineColor Is Nothing) Then
                Me.EaseOfMovementLineColor = New PTXmlColor(255, 19, 23, 156)
            End If

            If (Me.WilliamsRLineColor Is Nothing) Then
                Me.WilliamsRLineColor = New PTXmlColor(255, 255, 122, 169)
            End If

            If (Me.AverageTrueRangeLineColor Is Nothing) Then
                Me.AverageTrueRangeLineColor = New PTXmlColor(255, 153, 27, 0)
            End If

            If (Me.CommodityChannelIndexLineColor Is Nothing) Then
                Me.CommodityChannelIndexLineColor = New PTXmlColor(255, 5, 47, 91)
            End If

            If (Me.StochasticsLineColor Is Nothing) Then
                Me.StochasticsLineColor = New PTXmlColor(255, 191, 235, 119)
            End If

            If (Me.AccumulationDistributionLineColor Is Nothing) Then
                Me.AccumulationDistributionLineColor = New PTXmlColor(255, 255, 197, 82)
            End If

            If (Me.ChaikinOscillatorLineColor Is Nothing) Then
                Me.ChaikinOscillatorLineColor = New PTXmlColor(255, 64, 109, 199)
            End If

            If (Me.MoneyFlowIndexLineColor Is Nothing) Then
                Me.MoneyFlowIndexLineColor = New PTXmlColor(255, 133, 173, 255)
            End If

            If (Me.StandardDeviationLineColor Is Nothing) Then
                Me.StandardDeviationLineColor = New PTXmlColor(255, 0, 133, 35)
            End If

            If (Me.RateOfChangeLineColor Is Nothing) Then
                Me.RateOfChangeLineColor = New PTXmlColor(255, 103, 207, 191)
            End If

            If (Me.PercentualRateOfChangeLineColor Is Nothing) Then
                Me.PercentualRateOfChangeLineColor = New PTXmlColor(255, 229, 122, 0)
            End If

            If (Me.PerformanceLineColor Is Nothing) Then
                Me.PerformanceLineColor = New PTXmlColor(255, 255, 51, 109)
            End If

            If (Me.MomentumLineColor Is Nothing) Then
                Me.MomentumLineColor = New PTXmlColor(255, 30, 157, 164)
            End If

            If (Me.DetrendedPriceOscillatorLineColor Is Nothing) Then
                Me.DetrendedPriceOscillatorLineColor = New PTXmlColor(255, 210, 89, 217)
            End If

            If (Me.RelativeStrengthIndexLineColor Is Nothing) Then
                Me.RelativeStrengthIndexLineColor = New PTXmlColor(255, 19, 23, 156)
            End If

            If (Me.VerticalHorizontalFilterLineColor Is Nothing) Then
                Me.VerticalHorizontalFilterLineColor = New PTXmlColor(255, 137, 0, 143)
            End If

            If (Me.TRIXLineColor Is Nothing) Then
                Me.TRIXLineColor = New PTXmlColor(255, 255, 122, 169)
            End If

            If (Me.MACDLineColor Is Nothing) Then
                Me.MACDLineColor = New PTXmlColor(255, 5, 47, 91)
            End If

            ' Drawing and trade defaults use named System.Drawing colors instead of numeric
            ' components.
            If (Me.gannFanLineColor Is Nothing) Then
                Me.gannFanLineColor = New PTXmlColor(Color.Blue)
            End If

            If (Me.fibonacciArcsLineColor Is Nothing) Then
                Me.fibonacciArcsLineColor = New PTXmlColor(Color.Green)
            End If

            If (Me.fibonacciFanLineColor Is Nothing) Then
                Me.fibonacciFanLineColor = New PTXmlColor(Color.Red)
            End If

            If (Me.fibonacciRetracementLineColor Is Nothing) Then
                Me.fibonacciRetracementLineColor = New PTXmlColor(Color.DarkRed)
            End If

            If (Me.fibonacciTimeZonesLineColor Is Nothing) Then
                Me.fibonacciTimeZonesLineColor = New PTXmlColor(Color.Brown)
            End If

            If (Me.midpointTironeLevelsLineColor Is Nothing) Then
                Me.midpointTironeLevelsLineColor = New PTXmlColor(Color.DarkMagenta)
            End If

            If (Me.meanTironeLevelsLineColor Is Nothing) Then
                Me.meanTironeLevelsLineColor = New PTXmlColor(Color.DarkOrange)
            End If

            If (Me.speedResistanceLinesLineColor Is Nothing) Then
                Me.speedResistanceLinesLineColor = New PTXmlColor(Color.Orange)
            End If

            If (Me.quadrantLinesLineColor Is Nothing) Then
                Me.quadrantLinesLineColor = New PTXmlColor(Color.DarkBlue)
            End If

            If (Me.trendLineColor Is Nothing) Then
                Me.trendLineColor = New PTXmlColor(Color.Black)
            End If

            ' The trade text defaults below must stay in step with the matching SetFrom calls at
            ' the end of Reset.
            If (Me.spotOrderTextColor Is Nothing) Then
                Me.spotOrderTextColor = New PTXmlColor(Color.Red)
            End If

            If (Me.spotPendingOrderTextColor Is Nothing) Then
                Me.spotPendingOrderTextColor = New PTXmlColor(Color.DarkRed)
            End If

            If (Me.spotLimitOrderTextColor Is Nothing) Then
                Me.spotLimitOrderTextColor = New PTXmlColor(Color.Orange)
            End If

            If (Me.spotPendingLimitOrderTextColor Is Nothing) Then
                Me.spotPendingLimitOrderTextColor = New PTXmlColor(Color.DarkOrange)
            End If

            If (Me.spotStopOrderTextColor Is Nothing) Then
                Me.spotStopOrderTextColor = New PTXmlColor(Color.Peru)
            End If

            If (Me.spotPendingStopOrderTextColor Is Nothing) Then
                Me.spotPendingStopOrderTextColor = New PTXmlColor(Color.Brown)
            End If

            If (Me.optionOrderTextColor Is Nothing) Then
                Me.optionOrderTextColor = New PTXmlColor(Color.Green)
            End If

            If (Me.optionPendingOrderTextColor Is Nothing) Then
                Me.optionPendingOrderTextColor = New PTXmlColor(Color.DarkGreen)
            End If

            If (Me.optionLimitOrderTextColor Is Nothing) Then
                Me.optionLimitOrderTextColor = New PTXmlColor(Color.Blue)
            End If

            If (Me.optionPendingLimitOrderTextColor Is Nothing) Then
                Me.optionPendingLimitOrderTextColor = New PTXmlColor(Color.DarkBlue)
            End If

            If (Me.optionStopOrderTextColor Is Nothing) Then
                Me.optionStopOrderTextColor = New PTXmlColor(Color.BlueViolet)
            End If

            If (Me.optionPendingStopOrderTextColor Is Nothing) Then
                Me.optionPendingStopOrderTextColor = New PTXmlColor(Color.DarkMagenta)
            End If

        End Sub

        ''' <summary>
        ''' Restores every setting to its default. The objects are changed in place instead of being
        ''' replaced, so any code that holds one of these PTXmlColor or PTXmlFont objects sees the
        ''' new values.
        ''' </summary>
        Public Sub Reset() Implements IPTStyle.Reset

            ' Without this call, any field still Nothing would make the SetFrom calls below throw
            ' a NullReferenceException.
            Me.Initialize()

            ' Delegates the menu defaults to the menu style itself.
            Me.menuStyle.Reset()

            ' A fresh Font is created and disposed for each SetFrom, just as in Initialize.
            Using defaultFont As New Font("Arial", 10)
                Me.legendFont.SetFrom(defaultFont)
            End Using
            ' The fore color is reset after the font, so the default color is in place whatever
            ' the font SetFrom does.
            Me.legendFont.foreColor.SetFrom(Color.Black)
            Using defaultFont As New Font("Arial", 8)
                Me.balloonLabelFont.SetFrom(defaultFont)
            End Using
            Me.balloonLabelFont.foreColor.SetFrom(Color.White)
            Me.borderColor.SetFrom(Color.Silver)

            ' These four-part values must match the literals in Initialize for the same fields.
            Me.lineChartColor.SetFrom(255, 215, 65, 67)
            Me.hlcChartColor.SetFrom(255, 5, 47, 91)
            Me.ohlcChartWickColor.SetFrom(255, 5, 47, 91)
            Me.ohlcChartPriceUpColor.SetFrom(Color.Green)
            Me.ohlcChartPriceDownColor.SetFrom(Color.Red)

            ' The study resets follow the declaration order; a new study field needs a line both
            ' here and in Initialize.
            Me.SimpleMovingAverageLineColor.SetFrom(255, 64, 109, 199)
            Me.SimpleMovingAverage10LineColor.SetFrom(255, 133, 173, 255)
            Me.SimpleMovingAverage50LineColor.SetFrom(255, 0, 133, 35)
            Me.SimpleMovingAverage200LineColor.SetFrom(255, 103, 207, 191)
            Me.ExponentialMovingAverageLineColor.SetFrom(255, 229, 122, 0)
            Me.TriangularMovingAverageLineColor.SetFrom(255, 255, 51, 109)
            Me.WeightedMovingAverageLineColor.SetFrom(255, 30, 157, 164)
            Me.BollingerBandsLineColor.SetFrom(255, 210, 89, 217)
            Me.EnvelopesLineColor.SetFrom(255, 137, 0, 143)

            Me.MedianPriceLineColor.SetFrom(255, 153, 27, 0)
            Me.TypicalPriceLineColor.SetFrom(255, 5, 47, 91)
            Me.WeightedCloseLineColor.SetFrom(255, 191, 235, 119)
            Me.VolumeLineColor.SetFrom(255, 215, 65, 67)
            Me.MassIndexLineColor.SetFrom(255, 255, 197, 82)
            Me.PriceAndVolumeTrendLineColor.SetFrom(255, 64, 109, 199)
            Me.VolumeOscillatorLineColor.SetFrom(255, 133, 173, 255)
            Me.VolatilityChaikinsLineColor.SetFrom(255, 0, 133, 35)
            Me.OnBalanceVolumeLineColor.SetFrom(255, 103, 207, 191)
            Me.NegativeVolumeIndexLineColor.SetFrom(255, 229, 122, 0)
            Me.PositiveVolumeIndexLineColor.SetFrom(255, 30, 157, 164)

            Me.EaseOfMovementLineColor.SetFrom(255, 19, 23, 156)
            Me.WilliamsRLineColor.SetFrom(255, 255, 122, 169)
            Me.AverageTrueRangeLineColor.SetFrom(255, 153, 27, 0)
            Me.CommodityChannelIndexLineColor.SetFrom(255, 5, 47, 91)
            Me.StochasticsLineColor.SetFrom(255, 191, 235, 119)
            Me.AccumulationDistributionLineColor.SetFrom(255, 255, 197, 82)
            Me.ChaikinOscillatorLineColor.SetFrom(255, 64, 109, 199)
            Me.MoneyFlowIndexLineColor.SetFrom(255, 133, 173, 255)
            Me.StandardDeviationLineColor.SetFrom(255, 0, 133, 35)
            Me.RateOfChangeLineColor.SetFrom(255, 103, 207, 191)
            Me.PercentualRateOfChangeLineColor.SetFrom(255, 229, 122, 0)
            Me.PerformanceLineColor.SetFrom(255, 255, 51, 109)
            Me.MomentumLineColor.SetFrom(255, 30, 157, 164)
            Me.DetrendedPriceOscillatorLineColor.SetFrom(255, 210, 89, 217)
            Me.RelativeStrengthIndexLineColor.SetFrom(255, 19, 23, 156)  'Dark Blue 19,23,156
            Me.VerticalHorizontalFilterLineColor.SetFrom(255, 137, 0, 143)
            Me.TRIXLineColor.SetFrom(255, 255, 122, 169)
            Me.MACDLineColor.SetFrom(255, 5, 47, 91)

            ' The drawing colors are reset to the same named colors that Initialize assigns.
            Me.gannFanLineColor.SetFrom(Color.Blue)
            Me.fibonacciArcsLineColor.SetFrom(Color.Green)
            Me.fibonacciFanLineColor.SetFrom(Color.Red)
            Me.fibonacciRetracementLineColor.SetFrom(Color.DarkRed)
            Me.fibonacciTimeZonesLineColor.SetFrom(Color.Brown)
            Me.midpointTironeLevelsLineColor.SetFrom(Color.DarkMagenta)
            Me.meanTironeLevelsLineColor.SetFrom(Color.DarkOrange)
            Me.speedResistanceLinesLineColor.SetFrom(Color.Orange)
            Me.quadrantLinesLineColor.SetFrom(Color.DarkBlue)
            Me.trendLineColor.SetFrom(Color.Black)

            ' The trade text colors are reset last, spot orders first and then option orders.
            Me.spotOrderTextColor.SetFrom(Color.Red)
            Me.spotPendingOrderTextColor.SetFrom(Color.DarkRed)
            Me.spotLimitOrderTextColor.SetFrom(Color.Orange)
            Me.spotPendingLimitOrderTextColor.SetFrom(Color.DarkOrange)
            Me.spotStopOrderTextColor.SetFrom(Color.Peru)
            Me.spotPendingStopOrderTextColor.SetFrom(Color.Brown)
            Me.optionOrderTextColor.SetFrom(Color.Green)
            Me.optionPendingOrderTextColor.SetFrom(Color.DarkGreen)
            Me.optionLimitOrderTextColor.SetFrom(Color.Blue)
            Me.optionPendingLimitOrderTextColor.SetFrom(Color.DarkBlue)
            Me.optionStopOrderTextColor.SetFrom(Color.BlueViolet)
            Me.optionPendingStopOrderTextColor.SetFrom(Color.DarkMagenta)

        End Sub

#End Region


        ''' <summary>
        ''' Returns the live PTXmlColor object for a study, so changes made by the caller change
        ''' this style. String.Format turns the enum value into its member name, and "LineColor" is
        ''' appended. For example, a member named MACD gives "MACDLineColor" and returns that field.
        ''' </summary>
        Public Function FindStudyColor(ByVal studyType As ChartFX.WinForms.Financial.AnalyticalStudy) As PTXmlColor

            ' Makes sure every color field exists, so the result is Nothing only when no field
            ' matches the name.
            Me.Initialize()

            ' GetField without binding flags finds only public instance or static fields, with a
            ' case-sensitive match. A value with no enum member formats as a number, matches no
            ' field, and gives Nothing.
            Dim info As System.Reflection.FieldInfo = Me.GetType().GetField(String.Format("{0}LineColor", studyType))
            If (info IsNot Nothing) Then
                ' TryCast returns Nothing instead of throwing when a field with a matching name
                ' has a different type.
                Dim color As PTXmlColor = TryCast(info.GetValue(Me), PTXmlColor)
                If (color IsNot Nothing) Then
                    Return color
                End If
            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' Works like FindStudyColor, but the drawing fields begin with a lowercase letter, so the
        ''' generated name is changed before the lookup. The result is also the live object and not
        ''' a copy.
        ''' </summary>
        Public Function FindDrawingFeatureColor(ByVal drawingType As ChartFX.WinForms.Financial.AnalyticalDrawing) As PTXmlColor

            Me.Initialize()

            ' The enum member name is used as the field name prefix.
            Dim fieldType As String = String.Format("{0}LineColor", drawingType)
            ' Only the first character is lowered. For example, FibonacciTimeZones gives
            ' "FibonacciTimeZonesLineColor", which becomes "fibonacciTimeZonesLineColor". A name
            ' that already starts in lowercase is left unchanged.
            fieldType = String.Format("{0}{1}", Char.ToLower(fieldType(0)), fieldType.Substring(1))
            ' The case-sensitive match means a field whose later letters differ in case from the
            ' enum member is not found.
            Dim info As System.Reflection.FieldInfo = Me.GetType().GetField(fieldType)
            If (info IsNot Nothing) Then
                ' A missing field and a field of another type both end in the same Nothing result
                ' below.
                Dim color As PTXmlColor = TryCast(info.GetValue(Me), PTXmlColor)
                If (color IsNot Nothing) Then
                    Return color
                End If
            End If

            Return Nothing

        End Function

    End Class

#End Region

#Region " PTChatCntrlStyle "

    ''' <summary>
    ''' Chat window fonts. All six default to Arial 10 and differ only in their fore colors.
    ''' Initialize and Reset follow the same fill-then-overwrite rules as the chart style.
    ''' </summary>
    Public Class PTChatCntrlStyle

        Implements IPTStyle

        ''' <summary>
        ''' Defaults to a Black fore color.
        ''' </summary>
        Public receivedTextFont As PTXmlFont

        ''' <summary>
        ''' Defaults to a Black fore color, the same as received text, so sent and received messages
        ''' look alike until one is changed.
        ''' </summary>
        Public sentTextFont As PTXmlFont

        ''' <summary>
        ''' Defaults to a Gray fore color.
        ''' </summary>
        Public dateTimeFont As PTXmlFont

        ''' <summary>
        ''' Defaults to a Blue fore color.
        ''' </summary>
        Public dealerIdFont As PTXmlFont

        ''' <summary>
        ''' Defaults to a Red fore color.
        ''' </summary>
        Public clientIdFont As PTXmlFont

        ''' <summary>
        ''' Defaults to a Black fore color.
        ''' </summary>
        Public enteredTextFont As PTXmlFont

        ''' <summary>
        ''' Creates each missing font as Arial 10 and then, as a separate step, gives it a fore
        ''' color if it has none. Fonts and colors that already exist are left as they are.
        ''' </summary>
        Public Sub Initialize() Implements IPTStyle.Initialize

            ' The fields are used without the Me prefix here, unlike in the chart style; they are
            ' the same instance fields.
            If (receivedTextFont Is Nothing) Then
                receivedTextFont = New PTXmlFont
                Using defaultFont As New Font("Arial", 10)
                    receivedTextFont.SetFrom(defaultFont)
                End Using
            End If

            ' An existing font without a color gets only the color, and its other settings are
            ' kept.
            If (receivedTextFont.foreColor Is Nothing) Then
                receivedTextFont.foreColor = New PTXmlColor(Color.Black)
            End If

            If (sentTextFont Is Nothing) Then
                sentTextFont = New PTXmlFont
                Using defaultFont As New Font("Arial", 10)
                    sentTextFont.SetFrom(defaultFont)
                End Using
            End If

            If (sentTextFont.foreColor Is Nothing) Then
                sentTextFont.foreColor = New PTXmlColor(Color.Black)
            End If

            ' The date and time font is the only chat font that defaults to Gray.
            If (dateTimeFont Is Nothing) Then
                dateTimeFont = New PTXmlFont
                Using defaultFont As New Font("Arial", 10)
                    dateTimeFont.SetFrom(defaultFont)
                End Using
            End If

            If (dateTimeFont.foreColor Is Nothing) Then
                dateTimeFont.foreColor = New PTXmlColor(Color.Gray)
            End If

            ' The dealer and client fonts default to Blue and Red, so the two parties can be told
            ' apart.
            If (dealerIdFont Is Nothing) Then
                dealerIdFont = New PTXmlFont
                Using defaultFont As New Font("Arial", 10)
                    dealerIdFont.SetFrom(defaultFont)
                End Using
            End If

            If (dealerIdFont.foreColor Is Nothing) Then
                dealerIdFont.foreColor = New PTXmlColor(Color.Blue)
            End If

            If (clientIdFont Is Nothing) Then
                clientIdFont = New PTXmlFont
                Using defaultFont As New Font("Arial", 10)
                    clientIdFont.SetFrom(defaultFont)
                End Using
            End If

            If (clientIdFont.foreColor Is Nothing) Then
                clientIdFont.foreColor = New PTXmlColor(Color.Red)
            End If

            ' The entered text font follows the same rules as the other five fonts.
            If (enteredTextFont Is Nothing) Then
                enteredTextFont = New PTXmlFont
                Using defaultFont As New Font("Arial", 10)
                    enteredTextFont.SetFrom(defaultFont)
                End Using
            End If

            If (enteredTextFont.foreColor Is Nothing) Then
                enteredTextFont.foreColor = New PTXmlColor(Color.Black)
            End If

        End Sub

        ''' <summary>
        ''' Calls Initialize first so that no font or fore color is Nothing, and then overwrites
        ''' each one in place with the Arial 10 default and its color.
        ''' </summary>
        Public Sub Reset() Implements IPTStyle.Reset

            Me.Initialize()

            ' Each font is reset from its own disposable Font, and then its fore color is set.
            Using defaultFont As New Font("Arial", 10)
                Me.receivedTextFont.SetFrom(defaultFont)
            End Using
            Me.receivedTextFont.foreColor.SetFrom(Color.Black)

            ' The same reset steps apply to the sent text font.
            Using defaultFont As New Font("Arial", 10)
                Me.sentTextFont.SetFrom(defaultFont)
            End Using
            Me.sentTextFont.foreColor.SetFrom(Color.Black)

            ' The date and time font is reset to Gray, matching Initialize.
            Using defaultFont As New Font("Arial", 10)
                Me.dateTimeFont.SetFrom(defaultFont)
            End Using
            Me.dateTimeFont.foreColor.SetFrom(Color.Gray)

            ' The dealer font is reset to Blue.
            Using defaultFont As New Font("Arial", 10)
                Me.dealerIdFont.SetFrom(defaultFont)
            End Using
            Me.dealerIdFont.foreColor.SetFrom(Color.Blue)

            ' The client font is reset to Red.
            Using defaultFont As New Font("Arial", 10)
                Me.clientIdFont.SetFrom(defaultFont)
            End Using
            Me.clientIdFont.foreColor.SetFrom(Color.Red)

            ' The entered text font is reset last, to Black.
            Using defaultFont As New Font("Arial", 10)
                Me.enteredTextFont.SetFrom(defaultFont)
            End Using
            Me.enteredTextFont.foreColor.SetFrom(Color.Black)

        End Sub

    End Class

#End Region

End Namespace
