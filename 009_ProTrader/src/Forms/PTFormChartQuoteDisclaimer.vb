Namespace Forms
Public Class PTFormChartQuoteDisclaimer : Inherits PTForm

    Public Enum ChartType
        Standard
        Premium
    End Enum

    Public ReadOnly Property SelectedChartType() As ChartType
        Get
            Return m_chartType
        End Get
    End Property
    ''' <summary>
    ''' Stays Standard when the user declines, so callers must check DialogResult first.
    ''' </summary>
    Private m_chartType As ChartType = ChartType.Standard

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)

        MyBase.New(LoadedByWorkspace, dockableWindow)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Paired with the RemoveHandler in Dispose under the same check. Keep them together so the
        ' workspace event does not hold on to a closed form.
        If Not Main.workspace Is Nothing Then
            AddHandler Main.workspace.OnLanguageUpdate, AddressOf Me.UpdateLanguage
        End If
        'Add any initialization after the InitializeComponent() call


    End Sub

#Region " Chart Properties "


    ''' <summary>
    ''' The default title of the form.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides ReadOnly Property DefaultTitle() As String

        Get

            Return mStrings.GetValue("title.chart.quotes.disclaimer")

        End Get
    End Property


#End Region

#Region " Methods "

    ''' <summary>
    ''' Called when the form loads.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub OnLoadCore()

        ' Both choices stay disabled until chkAgree is ticked. Hiding Premium below is what keeps
        ' it out of reach when the account lacks premium access, since chkAgree_CheckedChanged
        ' enables it anyway.
        Me.ButtonStandard.Enabled = False
        Me.ButtonPremium.Enabled = False
        If Main.ptApplication.CanViewPremiumCharts Then
            Me.ButtonPremium.Visible = True
        Else
            Me.ButtonPremium.Visible = False
        End If

        Me.RichTextBox.Multiline = True
        Me.RichTextBox.ReadOnly = True

        SetLanguage()

        ' Clears the title selection left by SetLanguage so the title does not show as
        ' highlighted.
        Me.RichTextBox.SelectionLength = 0
        Me.RichTextBox.Focus()

    End Sub

    Public Overrides Sub UpdateLanguage()
        SetLanguage()
        MyBase.UpdateLanguage()
    End Sub

    Private Sub SetLanguage()
        Me.chkAgree.Text = mStrings.GetValue("button.agree")
        Me.ButtonDisagree.Text = mStrings.GetValue("button.disagree")
        Me.ButtonStandard.Text = mStrings.GetValue("button.charts.standard")
        Me.ButtonPremium.Text = mStrings.GetValue("button.charts.premium")

        ' siteName fills paragraphs 1, 2 and 4. Paragraph 3 takes no parameters.
        Dim parms(0) As Object : parms(0) = Main.ptApplication.siteName

        Me.RichTextBox.Lines = New String(){
            Me.Title, _
            "", _
            mStrings.GetValueWithParms("paragraph.chart.quote.disclaimer.1", parms), _
            "", _
            mStrings.GetValueWithParms("paragraph.chart.quote.disclaimer.2", parms), _
            "", _
            mStrings.GetValue("paragraph.chart.quote.disclaimer.3"), _
            "", _
            mStrings.GetValueWithParms("paragraph.chart.quote.disclaimer.4", parms), _
            ""
        }
        With Me.RichTextBox
            .SelectionStart = 0
            ' Bolds the title only: Lines starts with Me.Title, so its first Me.Title.Length
            ' characters are the title. This must follow the Lines assignment, which replaces all
            ' text and formatting.
            .SelectionLength = Me.Title.Length
            .SelectionFont = New Font("arial", 12, FontStyle.Bold)
        End With
    End Sub


    ''' <summary>
    '''  Called to update the theme style modifier for this form.
    ''' </summary>
    Public Overrides Sub UpdateStyle()

        MyBase.UpdateStyle()

        '  This form's appearance never changes from its initialization.
        Me.MinimizeBox = False
        ' Set after the base call so these values override anything it sets.
        Me.MaximizeBox = False

    End Sub

#End Region

    Private Sub chkAgree_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAgree.CheckedChanged
        Me.ButtonStandard.Enabled = chkAgree.Checked
        Me.ButtonPremium.Enabled = chkAgree.Checked
    End Sub

    Private Sub ButtonStandard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonStandard.Click
        m_chartType = ChartType.Standard

        Me.DialogResult = Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub

    Private Sub ButtonPremium_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonPremium.Click
        m_chartType = ChartType.Premium

        Me.DialogResult = Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub

    Private Sub ButtonDisagree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDisagree.Click

        Me.DialogResult = Windows.Forms.DialogResult.No
        Me.Close()

    End Sub
End Class
End Namespace
