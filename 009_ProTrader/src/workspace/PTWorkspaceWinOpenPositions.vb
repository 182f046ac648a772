' Keeps two parts of an open positions window: the grid layout as a PTXmlGrid and the account
' manager state as a PTXmlAccount. SetFrom saves both from the form. CopyToCore loads back each
' part that was captured. IsEqual saves the live form into fresh holders and compares both with
' the stored ones, after the base state has matched.
Option Explicit On
Option Strict On

Imports ProTrader.Forms
Imports ProTrader.Forms.PTFormOpenPositions

Imports ProTrader.workspace.PTWorkspaceWinMain

Namespace workspace
Public Class PTWorkspaceWinOpenPositions
    Inherits PTWorkspaceWindow

    Public xmlGrid As PTXmlGrid
    Public xmlAccount As PTXmlAccount

    Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
        MyBase.CopyToCore(target)
        With CType(target, PTFormOpenPositions)
            ' Each part is restored only if it was captured; a missing part leaves that part of
            ' the form as it was built. The account state is loaded before the grid layout.
            If (Not (Me.xmlAccount Is Nothing)) Then
                .AccountManager.Load(Me.xmlAccount)
            End If
            If (Not (Me.xmlGrid Is Nothing)) Then
                .PTOpenPositionsGridView.Load(Me.xmlGrid)
            End If
        End With
    End Sub

    Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
        MyBase.SetFrom(source)
        ' Both holders are created on the first capture and reused afterwards. The grid is saved
        ' before the account state.
        If (Me.xmlGrid Is Nothing) Then
            Me.xmlGrid = New PTXmlGrid
        End If
        If (Me.xmlAccount Is Nothing) Then
            Me.xmlAccount = New PTXmlAccount
        End If
        With CType(source, ProTrader.Forms.PTFormOpenPositions)
            .PTOpenPositionsGridView.Save(Me.xmlGrid)
            .AccountManager.Save(Me.xmlAccount)
        End With
    End Sub

    Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
        If Not MyBase.IsEqual(source) Then
            Return False
        End If
        With CType(source, ProTrader.Forms.PTFormOpenPositions)
            ' Fresh holders keep the stored state from being overwritten by the check. The grid is
            ' compared first, and a grid mismatch returns before the account state is saved.
            Dim xmlGrid2 As New PTXmlGrid
            .PTOpenPositionsGridView.Save(xmlGrid2)
            If (Not Me.xmlGrid.Equals(xmlGrid2)) Then
                Return False
            End If
            Dim xmlAccount2 As New PTXmlAccount
            .AccountManager.Save(xmlAccount2)
            If (Not Me.xmlAccount.Equals(xmlAccount2)) Then
                Return False
            End If
        End With
        Return True
    End Function

End Class
End Namespace
