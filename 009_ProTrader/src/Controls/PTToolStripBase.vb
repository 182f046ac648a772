' Base tool strip painted by a PTMainMenuRenderer built from the subclass's MainMenuStyle, which
' the base constructor reads before the subclass's fields are initialized.
Namespace Controls
Friend MustInherit Class PTToolStripBase
    Inherits ToolStrip

#Region "Constructors"

    'Default constructor
    Protected Sub New()
        MyBase.New()
        UpdateStyle()
    End Sub

#End Region

#Region "Protected Properties"

    Public MustOverride ReadOnly Property MainMenuStyle As workspace.PTMainMenuStyle

#End Region

#Region "Public Methods"

    Public Sub UpdateStyle()
        Renderer = New PTMainMenuRenderer(MainMenuStyle)
    End Sub

#End Region
End Class
End Namespace
