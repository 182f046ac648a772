Imports System.Xml.Serialization

Namespace workspace

    Partial Public Class PTWorkspace
        Public priceAlerts As New PTWorkspacePriceAlerts
    End Class

    ''' <summary>The price alerts the user set, kept with the workspace.</summary>
    Public Class PTWorkspacePriceAlerts

        ''' <summary>Raised when an alert is added, changed or removed.</summary>
        Public Event OnChange()

        <XmlElement("alert")>
        Public items As New List(Of Base.PTPriceAlert)

        Public Sub Add(ByVal alert As Base.PTPriceAlert)
            items.Add(alert)
            Watch(alert)
            RaiseEvent OnChange()
        End Sub

        ''' <summary>The alert's changes (an edit saved) are the list's.</summary>
        Friend Sub Watch(ByVal alert As Base.PTPriceAlert)
            AddHandler alert.OnChange, Sub() RaiseEvent OnChange()
        End Sub

        Public Sub Remove(ByVal alert As Base.PTPriceAlert)
            If items.Remove(alert) Then RaiseEvent OnChange()
        End Sub

        Public Sub Remove(ByVal alertID As String)
            If items.RemoveAll(Function(a) a.alertID = alertID) > 0 Then RaiseEvent OnChange()
        End Sub

    End Class

End Namespace
