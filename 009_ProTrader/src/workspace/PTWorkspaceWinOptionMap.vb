' Keeps the product shown by an option map window. Restoring re-initializes the form for that
' product. The window counts as enabled only while the application's ShowOptionMap setting is on.
Option Explicit On
Option Strict On

Imports ProTrader.Forms

Namespace workspace
Public Class PTWorkspaceWinOptionMap
    Inherits PTWorkspaceWindow
    Public product As String

    Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
        MyBase.CopyToCore(target)
        With CType(target, PTFormOptionMap)
            ' Only the product comes from saved state; the user operation type is read at restore
            ' time, and the remaining arguments are fixed values.
            .InitializeForm(Main.Main.GetUserOperationType(), Me.product, 0, Nothing, FxBPricesInterfaces.fxbOptionType.fxbOption, 0.0, String.Empty)
        End With
    End Sub

    Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
        MyBase.SetFrom(source)
        With CType(source, PTFormOptionMap)
            Me.product = .Product
        End With
    End Sub

    Public Overrides ReadOnly Property IsWindowEnabled() As Boolean
        Get
            Return Main.Main.ptApplication.ShowOptionMap
        End Get
    End Property

End Class
End Namespace
