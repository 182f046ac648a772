' Grid view scroll info whose scroll bars are styled from PT.Main.workspace.styles.window, which
' is read again each time ScrollBarStyle is queried.
Imports EvtaTro.Tools.Common.UI.DevEx.Controls
Imports EvtaTro.Tools.Common.Services.Style.Data
Imports PT = ProTrader
Imports PTPres = PTPresentation
Imports DevExpress.XtraGrid.Views.Base

Namespace Controls
Public Class PTGridDEScrollInfo
    Inherits PTScrollInfoBase

    Public Sub New(ByVal view As BaseView)
        MyBase.New(view)
    End Sub

    Protected Overrides ReadOnly Property ScrollBarStyle As IScrollBarStyle
        Get
            Return PT.Main.workspace.styles.window
        End Get
    End Property
End Class
End Namespace
