' Cancel order that adds a required open transaction number to the shared COrder fields. The field
' starts as an empty string, and because of JsonRequired, Json.NET rejects input without it.
Imports Newtonsoft.Json
Imports System.Runtime.Serialization
Imports BridgeTraderInterfaces

<JsonObject(MemberSerialization:=MemberSerialization.OptIn), DataContract()> _
Public Class COrderCancel : Inherits COrder : Implements IOrderCancel
    <DataMember(Name:="open_transaction_number"), JsonRequired()> _
    Private _openTransactionNumber As String = ""

    Private Property OpenTransactionNumber() As String Implements IOrderCancel.OpenTransactionNumber
        Get
            Return _openTransactionNumber
        End Get
        Set(ByVal Value As String)
            _openTransactionNumber = Value
        End Set
    End Property
End Class
