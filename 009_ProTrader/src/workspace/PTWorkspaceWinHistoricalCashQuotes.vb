' Keeps the quote grid layout of a historical cash quote window as a PTXmlGrid. SetFrom saves the
' live grid into the stored object. CopyToCore loads it back only when one was captured. IsEqual
' saves the live grid into a fresh object and compares it with the stored one.
Option Explicit On
Option Strict On

Namespace workspace
Public Class PTWorkspaceWinHistoricalCashQuotes
    Inherits PTWorkspaceWindow

    Public xmlGrid As PTXmlGrid
    Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
        MyBase.CopyToCore(target)
        If (Not Me.xmlGrid Is Nothing) Then
            CType(target, ProTrader.Forms.PTFormHistoricalCashQuote).PTQuoteGridView.Load(Me.xmlGrid)
        End If
    End Sub

    Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
        MyBase.SetFrom(source)
        ' Created on the first capture only; later captures save into the same object.
        If (Me.xmlGrid Is Nothing) Then
            Me.xmlGrid = New PTXmlGrid
        End If
        CType(source, ProTrader.Forms.PTFormHistoricalCashQuote).PTQuoteGridView.Save(xmlGrid)
    End Sub

    Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
        If Not MyBase.IsEqual(source) Then
            Return False
        End If
        With CType(source, ProTrader.Forms.PTFormHistoricalCashQuote)
            ' A fresh object is used so the check leaves the stored layout untouched.
            Dim xmlGrid2 As New PTXmlGrid
            .PTQuoteGridView.Save(xmlGrid2)
            If (Not Me.xmlGrid.Equals(xmlGrid2)) Then
                Return False
            End If
        End With
        Return True
    End Function

End Class
End Namespace
