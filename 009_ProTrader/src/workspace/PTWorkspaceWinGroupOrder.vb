' Adds three values to the order window state: the data-entry grid's left and top, and whether the
' account panel is visible. SetFrom captures them after the base state. CopyToCore writes them
' back after the base copy has run. IsEqual compares them only once the base comparison has
' already matched.
Option Explicit On
Option Strict On

Imports ProTrader.Forms

Namespace workspace
Public Class PTWorkspaceWinGroupOrder
    Inherits PTWorkspaceWinOrder

    Public gridLeft As Integer
    Public gridTop As Integer
    Public acctPanelVisible As Boolean

    Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
        MyBase.CopyToCore(target)
        With CType(target, PTFormGroupOrder)
            ' The base copy runs first, so these values are applied last and win over any grid
            ' position or panel visibility the base copy may set.
            CType(.PtGridDE, System.Windows.Forms.Control).Left = Me.gridLeft
            CType(.PtGridDE, System.Windows.Forms.Control).Top = Me.gridTop
            CType(.PanelAccount, System.Windows.Forms.Control).Visible = Me.acctPanelVisible
        End With
    End Sub

    Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
        MyBase.SetFrom(source)
        With CType(source, PTFormGroupOrder)
            ' The grid and panel are cast to Control to reach Left, Top and Visible; the form must
            ' be a PTFormGroupOrder or the cast fails.
            Me.gridLeft = CType(.PtGridDE, System.Windows.Forms.Control).Left
            Me.gridTop = CType(.PtGridDE, System.Windows.Forms.Control).Top
            Me.acctPanelVisible = CType(.PanelAccount, System.Windows.Forms.Control).Visible
        End With
    End Sub

    ''' <summary>
    ''' The base window state, the grid position and the panel visibility decide equality here.
    ''' </summary>
    Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
        ' A base mismatch returns before the form is cast, so the cheaper base check decides most
        ' cases.
        If Not MyBase.IsEqual(source) Then
            Return False
        End If
        With CType(source, PTFormGroupOrder)
            If Me.gridLeft <> CType(.PtGridDE, System.Windows.Forms.Control).Left Then Return False
            If Me.gridTop <> CType(.PtGridDE, System.Windows.Forms.Control).Top Then Return False
            If Me.acctPanelVisible <> CType(.PanelAccount, System.Windows.Forms.Control).Visible Then Return False
        End With
        Return True
    End Function
End Class
End Namespace
