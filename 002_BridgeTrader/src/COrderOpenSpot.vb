' Spot open order that adds no members of its own and inherits everything from COrderOpen, adding
' only the IOrderOpenSpot interface.
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports Newtonsoft.Json
Imports System.Runtime.Serialization

<JsonObject(MemberSerialization.OptIn)>
<DataContract>
Public Class COrderOpenSpot : Inherits COrderOpen : Implements IOrderOpenSpot

End Class
