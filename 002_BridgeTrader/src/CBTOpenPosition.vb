' Supplies the market-data side of an open position by fetching the option quote and the company
' prices from the bridge trader's connector and turning them into a price on a requested side.
' Each object is fetched on first use and kept in a field, and nothing here refreshes it once it
' is set. The interface part of the class reads these prices for its marks, greeks and valuations.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Xml.Serialization
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces

<Serializable()> _
Public Class CBTOpenPosition : Inherits CBTPosition : Implements IBTOpenPosition

#Region "Member variables"

    Protected m_dblFactor As Double = 0

#End Region

#Region "Properties"

    Public ReadOnly Property OptionQuote As IOptionQuote
        Get

            'option quote is requested once, at the expiration cut time
            If Me.m_option Is Nothing Then
                If Me.isOption Then
                    Me.m_option = CType(Me.BTL, CBridgeTrader).BTConnector.AccountOptionQuote(Me.AccountNumber, Me.Product, Me.ExpirationDate, Me.ExpirationDate.TimeOfDay, Me.Strike, Me.isPut, Me.Strategy, Me.Barrier)
                End If
            End If

            Return Me.m_option

        End Get
    End Property

#End Region

#Region "Private methods"

    Private Function PriceData(ByVal PriceValue As FxBPricesInterfaces.PriceValueTypes) As Double

        ' Positions that are not transactions return 0 without any lookup.
        PriceData = 0

        If Me.isTransaction Then

            Try

                'closed position: fill price
                If Me.isClose Then

                    ' A closing trade is priced at its own fill, whatever side is requested.
                    Return Me.Filled

                ElseIf Me.isSpot OrElse Me.isForward Then

                    'spot and forwards from the account company prices
                    If Me.m_cp Is Nothing Then
                        Me.m_cp = CType(Me.BTL, CBridgeTrader).BTConnector.AccountCompanyPrices(Me.AccountNumber, Me.Product)
                    End If

                    If Me.m_cp IsNot Nothing Then
                        PriceData = Me.m_cp.Prices.PriceData(PriceValue)
                    Else
                        Throw New Exception("Company prices are not available.")
                    End If

                Else

                    'options from the option quote
                    If Me.OptionQuote IsNot Nothing Then
                        ' Option prices are rounded to the product symbol's decimal places, while
                        ' spot and forward prices come back unrounded.
                        PriceData = modBridgeTraderHelper.Round(Me.m_option.PriceData(PriceValue), CType(Me.BTL, CBridgeTrader).Symbols(Me.Product).DecimalPlaces)
                    Else
                        Throw New Exception("Option quote is not available.")
                    End If

                End If

            Catch ex As Exception

                ' Builds a message such as "Unable to get the ask price of the sold put option:
                ' account, product, expiration, strike" and wraps the original exception. Spot
                ' messages omit expiration and strike, and forward messages omit strike.
                Dim strAssetClass As String = ""
                Dim strOperation As String = String.Format("account {0}, product {1}", Me.AccountNumber, Me.Product)

                If Me.isSpot Then
                    strAssetClass = "spot"
                ElseIf Me.isOption OrElse Me.isForward Then
                    strOperation &= String.Format(", expiration {0}", Me.ExpirationDate)
                    If Me.isOption Then
                        strAssetClass = String.Format("{0} option", If(Me.isCall, "call", "put"))
                        strOperation &= String.Format(", strike {0}", Me.Strike)
                    Else
                        strAssetClass = "forward"
                    End If
                End If

                If Not String.IsNullOrEmpty(strAssetClass) Then
                    strAssetClass = String.Format(" of the {0} {1}", If(Me.isBuy, "bought", "sold"), strAssetClass)
                End If

                Throw New Exception(String.Format("Unable to get the {0} price{1}: {2}", PriceValue.ToString.ToLower, strAssetClass, strOperation), ex)

            End Try

        End If

    End Function

#End Region

End Class
