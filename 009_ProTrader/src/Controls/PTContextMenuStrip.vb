' Context menu strip that applies the workspace's main-form style through the base class's
' UpdateStyle in both constructors.
Imports EvtaTro.Tools.Common.Services.Style.Data

Namespace Controls
    Public Class PTContextMenuStrip
        Inherits EvtaTro.Tools.Common.UI.DevEx.Controls.PTContextMenuStripBase

        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            MyBase.New(container)
            MyBase.UpdateStyle()
        End Sub

        Public Sub New()
            MyBase.UpdateStyle()
        End Sub

        ''' <summary>
        ''' Read on each access, so it returns whatever main-form style the workspace holds at that
        ''' moment.
        ''' </summary>
        Protected Overrides ReadOnly Property ContextMenuStyle As IContextMenuStyle
            Get
                Return Main.workspace.styles.mainForm
            End Get
        End Property

    End Class
End Namespace
