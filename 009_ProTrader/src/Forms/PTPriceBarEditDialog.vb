' Modal dialog for choosing a bar count, held in a numeric up-down limited to 1 through MaxBars
' and returned as OK by its button; its button text is set on load, on style updates and whenever
' the workspace raises its language event.
Option Strict On
Namespace Forms
Public Class PTPriceBarEditDialog
    Inherits PTForm

    Const MinBars As Integer = 1, MaxBars As Integer = 500

#Region "Constructors"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        PriceBarNumericUpDown.Maximum = MaxBars
        PriceBarNumericUpDown.Minimum = 1


        ' The handler is attached only when a workspace already exists, so a dialog built earlier
        ' never receives live language updates.
        If ProTrader.Main.Main.workspace IsNot Nothing Then
            AddHandler ProTrader.Main.Main.workspace.OnLanguageUpdate, AddressOf Me.UpdateLanguage
        End If
    End Sub

#End Region

#Region "Public Properties"

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.select.bars")
        End Get
    End Property

#End Region

#Region "Protected Methods"

    Protected Overrides Sub OnLoadCore()
        Me.SetLanguage()
    End Sub

#End Region

#Region "Public Methods"

    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()

        ' apply the style to the form controls

        UpdateLanguage()

        Me.OkButton.BackColor = mWindowStyle.buttonBackColor.ToColor

        Me.MaximizeBox = False
        Me.MinimizeBox = False
    End Sub

#End Region

#Region "Private"

    Private Sub OkButton_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles OkButton.Click

        ' Setting DialogResult before closing lets a ShowDialog caller see OK.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

#End Region

#Region "Public Properties"

    Public Property Bars() As Integer
        Get
            Return CType(Me.PriceBarNumericUpDown.Value, Integer)
        End Get
        Set(ByVal value As Integer)
            ' A value outside 1 to 500 makes the NumericUpDown throw an
            ' ArgumentOutOfRangeException instead of being clamped.
            Me.PriceBarNumericUpDown.Value = value
        End Set
    End Property

#End Region

#Region "Public Methods"
    Public Overrides Sub UpdateLanguage()
        SetLanguage()
        MyBase.UpdateLanguage()
    End Sub
#End Region

    Private Sub SetLanguage()
        Me.OkButton.Text = mStrings.GetValue("button.ok")
    End Sub

End Class
End Namespace
