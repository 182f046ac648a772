' Holds a country and a language string for COM clients under the BTLNET.CLocale ProgId. Both
' properties are private, so callers reach them only through IBridgeTraderLocale.
Option Explicit

Imports BridgeTraderInterfaces
Imports System.Runtime.InteropServices

<ProgId("BTLNET.CLocale")> Public Class CLocale
    Implements IBridgeTraderLocale

    ''' <summary>
    ''' Both fields stay Nothing until their property is set.
    ''' </summary>
    Private mCountry As String
    Private mLanguage As String
    Private Property Country() As String Implements IBridgeTraderLocale.Country
        Get
            Return mCountry
        End Get
        Set(ByVal Value As String)
            mCountry = Value
        End Set
    End Property

    Private Property Language() As String Implements IBridgeTraderLocale.Language
        Get
            Return mLanguage
        End Get
        Set(ByVal Value As String)
            mLanguage = Value
        End Set
    End Property
End Class
