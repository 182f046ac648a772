' Hosts the presentation layer's order view inside a Windows Forms dialog and hands back OK or
' Cancel through DialogResult. The view is created in the constructor, but it is only placed into
' the ElementHost in OnLoadCore, where the button captions are also set. Callers supply and read
' the order data through Model, which is simply the view's DataContext. Later language changes
' re-run SetLanguage, either through the workspace event or through UpdateLanguage.
Imports PTPresentation.ViewModels
Namespace Forms
''' <summary>
''' This will wrap the <see cref="PTPresentation.Views.OrderView"/> 
''' </summary>
''' <remarks></remarks>
Partial Public Class PTFormOrderView : Inherits PTForm

    Private orderView As PTPresentation.Views.OrderView

    Public Sub New()
        ' Both shorter constructors pass False for LoadedByWorkspace.
        Me.New(False, False)
    End Sub

    Public Sub New(dockableWindow As Boolean)
        Me.New(False, dockableWindow)
    End Sub
    Public Sub New(LoadedByWorkspace As Boolean, dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)
        Me.Visible = False
        InitializeComponent()

        ' Create a new order view, but notice that we are using PTPresentation project's view and viewmodels
        Me.orderView = New PTPresentation.Views.OrderView()
        ' The form only subscribes if a workspace already exists. Otherwise its captions follow
        ' language changes only through UpdateLanguage.
        If Main.Main.workspace IsNot Nothing Then
            AddHandler Main.Main.workspace.OnLanguageUpdate, AddressOf SetLanguage
        End If

    End Sub

    Public Property Model As OrderViewModel
        Get
            ' Nothing is stored on the form itself, so whatever is assigned here is exactly what
            ' the view binds to.
            Return orderView.DataContext
        End Get
        Set(value As OrderViewModel)
            orderView.DataContext = value
        End Set
    End Property

    Protected Overrides ReadOnly Property DefaultTitle As String
        Get
            Return mStrings.GetValue("title.order.view")
        End Get
    End Property

    Public Overrides Sub UpdateLanguage()
        SetLanguage()
        MyBase.UpdateLanguage()
    End Sub

    Private Sub SetLanguage()
        Button1.Text = mStrings.GetValue("button.ok")
        Button2.Text = mStrings.GetValue("button.cancel")
    End Sub

    ''' <summary>
    ''' Button2 acts as Cancel. The caller reads DialogResult once the form has closed.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button1_Click(sender As Object, e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Protected Overrides Sub OnLoadCore()
        ' The view is attached only at load time. The captions are set here too, so they are
        ' correct when the form is first shown.
        Me.ElementHost.Child = Me.orderView
        SetLanguage()
    End Sub
End Class
End Namespace
