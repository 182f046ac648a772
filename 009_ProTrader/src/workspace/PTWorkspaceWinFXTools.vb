' Records which FX tool a window shows and for which symbol. SetFrom reads both from a live form,
' CreateFormCore builds a new form from them, and IsWindowEnabled reports the window as disabled
' while the application hides that tool type.
Option Explicit On
Option Strict On

Imports ProTrader.Forms

Namespace workspace
Public Class PTWorkspaceWinFXTools
    Inherits PTWorkspaceWindow
    Public symbol As String = String.Empty
    Public fxToolType As PTFormFXTools.FXToolTypes = PTFormFXTools.FXToolTypes.OptionCalculator
    Public Overrides ReadOnly Property IsWindowEnabled() As Boolean
        Get
            Return Main.Main.ptApplication.FXToolTypeVisible(Me.fxToolType)
        End Get
    End Property

    Protected Overrides Function CreateFormCore() As System.Windows.Forms.Form
        ' The stored tool type and symbol go straight into the new form, so a window captured by
        ' SetFrom comes back with the same tool.
        Return New ProTrader.Forms.PTFormFXTools(True, True, fxToolType, symbol)
    End Function

    Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
        MyBase.SetFrom(source)
        With CType(source, ProTrader.Forms.PTFormFXTools)
            Me.symbol = .Symbol
            Me.fxToolType = .FXToolType
        End With
    End Sub
End Class
End Namespace
