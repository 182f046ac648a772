' Horizontal scroll bar view info for scrollable controls, styled from
' PT.Main.workspace.styles.window, which is read again on every ScrollBarStyle query.
Imports EvtaTro.Tools.Common.UI.DevEx.Controls
Imports EvtaTro.Tools.Common.Services.Style.Data
Imports PT = ProTrader
Imports PTPres = PTPresentation
Imports DevExpress.XtraEditors

Namespace Controls
Public Class PTHScrollBarViewInfo
    Inherits PTHScrollBarViewInfoBase

    Public Sub New(ByVal owner As XtraScrollableControl)
        MyBase.New(owner)
    End Sub

    Protected Overrides ReadOnly Property ScrollBarStyle As IScrollBarStyle
        Get
            Return PT.Main.workspace.styles.window
        End Get
    End Property
End Class
End Namespace
