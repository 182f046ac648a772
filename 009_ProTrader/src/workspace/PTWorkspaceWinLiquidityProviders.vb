' Keeps the grid layout of a liquidity providers window as a PTXmlGrid. SetFrom saves the form's
' grid into it, and CopyToCore loads it back. IsEqual compares the stored layout with a fresh save
' of the live grid, after the base window state has matched.
Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports ProTrader.Forms

Namespace workspace
Public Class PTWorkspaceWinLiquidityProviders
    Inherits PTWorkspaceWindow

    Public xmlGrid As PTXmlGrid

    Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
        MyBase.CopyToCore(target)
        Dim form As PTFormLiquidityProviders = CType(target, PTFormLiquidityProviders)
        ' When nothing has been captured, the form keeps the grid layout it was built with.
        If Not Me.xmlGrid Is Nothing Then
            form.PtGridView.Load(Me.xmlGrid)
        End If

    End Sub

    Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
        MyBase.SetFrom(source)
        If (Me.xmlGrid Is Nothing) Then
            Me.xmlGrid = New PTXmlGrid
        End If
        CType(source, PTFormLiquidityProviders).PtGridView.Save(Me.xmlGrid)

    End Sub

    Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
        If Not MyBase.IsEqual(source) Then
            Return False
        End If
        With CType(source, PTFormLiquidityProviders)
            ' A separate object is used per comparison so the stored layout is not overwritten by
            ' the check.
            Dim xmlGrid2 As New PTXmlGrid
            .PtGridView.Save(xmlGrid2)
            If (Not Me.xmlGrid.Equals(xmlGrid2)) Then
                Return False
            End If
        End With
        Return True
    End Function


End Class
End Namespace
