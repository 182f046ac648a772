Imports ProTrader.Controls

Namespace Forms
''' <summary>
''' A derived form must contain a PTXtraPanel named PanelFilter or docked to the top, or OnLoadCore
''' throws.
''' </summary>
Public MustInherit Class PTFormFilterDetail
    Inherits PTFormPrices

    Public Sub New()
        Me.New(False, True)
    End Sub
    Public Sub New(ByVal dockableWindow As Boolean)
        Me.New(False, dockableWindow)
    End Sub
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow, False)

        Category = workspace.FxbCategory.Blotter

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private mPanelFilterHeight As Integer
    Private mPanelFilter As PTXtraPanel
    Private mFormActivated As Boolean = False

    Private Sub PTFormFilterDetail_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        'Note: This code runs BEFORE LoadCore()
        If mPanelFilterHeight <> 0 Then
            'Make the filter panel large enough to hold the horizontal scrollbar
            If mPanelFilter.HorizontalScroll.Visible Then
                Dim newHeight As Integer = SystemInformation.HorizontalScrollBarHeight

                ' Height is the design height plus the scrollbar height, e.g. 40 + 17 = 57. The
                ' comparison skips setting an unchanged height.
                If mPanelFilter.Height <> mPanelFilterHeight + newHeight Then
                    mPanelFilter.Height = mPanelFilterHeight + newHeight
                End If
            Else
                If mPanelFilter.Height <> mPanelFilterHeight Then
                    mPanelFilter.Height = mPanelFilterHeight
                End If
            End If
        End If

    End Sub

    Protected Overrides Sub OnLoadCore()
        ' Find the PTXtraPanel that contains the Filter User Control
        For Each c As Control In Me.Controls
            ' Or evaluates both tests. The first match in Controls order wins.
            If TypeOf c Is PTXtraPanel AndAlso _
                ((c.Name = "PanelFilter") Or (c.Dock = DockStyle.Top)) Then
                mPanelFilter = c
                Exit For
            End If
        Next
        If mPanelFilter Is Nothing Then
            Throw New System.Exception(Me.Name & " requires a panel with the name 'PanelFilter' or one docked to the top")
        End If
        ' The recorded height is the base height without a scrollbar.
        mPanelFilterHeight = mPanelFilter.Height

    End Sub
    ' Adjust filter panel height after load, because otherwise it seems Resize event does get called before form is visible
    Private Sub PTFormFilterDetail_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        If Me.Visible Then
            PTFormFilterDetail_Resize(Me, Nothing)
        End If

    End Sub
End Class
End Namespace
