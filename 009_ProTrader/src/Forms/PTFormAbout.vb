Imports mssp = ProTrader.Main
Imports msspe = ProTrader.Main.Main
Imports PTWorkspace = ProTrader.workspace.PTWorkspace
Imports System.Windows.Forms.Control
Imports PTXmlColor = ProTrader.workspace.PTXmlColor
Imports DevExpress.XtraGrid.Views.Base
Imports ProTrader.Controls.PTGridDEBandedGridViewBase
Imports PTGridRow = ProTrader.Controls.PTGridRow
Imports CT = ProTrader.Controls
Imports _strings = ProTrader.Strings.Strings
Imports Mediator = ProTrader.Main.GlobalMediator
Imports System.Windows.Forms.DialogResult
Imports System.Reflection


Namespace Forms
Public Class PTFormAbout
    Inherits PTForm

    ''' <summary>
    ''' Rebuilt by SetGridStyle on construction and on every style update, so the grid always keeps
    ''' the white row scheme.
    ''' </summary>
    Private mGridStyle As New ProTrader.workspace.PTGridStyle
    ''' <summary>
    ''' Set to False in the Activated handler's Finally block, so that handler's body runs only on
    ''' the first activation, even if filling the grid failed.
    ''' </summary>
    Private mInitializeGrid As Boolean = True

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Only subscribes when a workspace exists, so without one the texts change only through
        ' direct UpdateLanguage calls.
        If mssp.workspace IsNot Nothing Then
            AddHandler mssp.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
        End If
        ' All four odd/even top/bottom row colours are white, so alternating rows look the same.
        SetGridStyle()

    End Sub
    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.AboutTitle(msspe.ptApplication.ApplicationName)

        End Get
    End Property
    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        ' Re-applied after the base update, together with the product label colour taken from the
        ' window style's font.
        SetGridStyle()
        LabelProduct.ForeColor = mWindowStyle.font.foreColor.ToColor()
    End Sub
    Private Sub SetGridStyle()
        mGridStyle.Initialize()

        mGridStyle.backColorOddRowTop.SetFrom(Color.White)
        mGridStyle.backColorOddRowBottom.SetFrom(Color.White)

        mGridStyle.backColorEvenRowTop.SetFrom(Color.White)
        mGridStyle.backColorEvenRowBottom.SetFrom(Color.White)

        gridReferences.Style = mGridStyle
        MaximizeBox = False
        MinimizeBox = False

    End Sub
    Private Sub InitializeReferences()
        ' Columns are read back by position in ButtonCopy_Click, so file, version and path must
        ' stay in this order.
        gridReferences.CreateDataColumn("col.file", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near, CT.ptGridColumnType.Normal, CT.ptGridFormatType.Normal)
        gridReferences.CreateDataColumn("col.version", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near, CT.ptGridColumnType.Normal, CT.ptGridFormatType.Normal)
        gridReferences.CreateDataColumn("col.full.path", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near, CT.ptGridColumnType.Normal, CT.ptGridFormatType.Normal)
        gridReferences.CreateLayout(DockStyle.None, DevExpress.Utils.WordWrap.NoWrap)
        With gridReferences
            .BeginDataUpdate()
            Dim p As New Process()
            Dim objMod As ProcessModule
            Dim objModules As ProcessModuleCollection
            ' One row per loaded module, so the row count equals objModules.Count.
            objModules = p.GetCurrentProcess().Modules
            Dim j As Integer
            Dim i As Integer = 0
            For j = 0 To objModules.Count - 1

                objMod = objModules.Item(j)
                Dim row As New PTGridRow
                row.Item("col.file") = objMod.ModuleName
                row.Item("col.version") = objMod.FileVersionInfo.FileVersion
                row.Item("col.full.path") = objMod.FileVersionInfo.FileName
                .AddData(row, False)
                i += 1
            Next
        End With
        gridReferences.EndDataUpdate()
        ' Sorting is set after EndDataUpdate, so the rows are ordered by module name only once all
        ' of them are added.
        gridReferences.Columns("col.file").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
        PTAboutGrid.ForceInitialize()
        gridReferences.TopRowIndex = 0
        gridReferences.BestFitColumns()

    End Sub
    Protected Overrides Sub OnLoadCore()
        SetLanguage()

        Me.Icon = Nothing
        ' Fixed dialog border, with maximize and minimize already turned off in SetGridStyle.
        mFormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog

        Dim assemblyName = Assembly.GetExecutingAssembly().GetName()
        LabelVersion.Text = mStrings.GetValue("lbl.about.version") & " " & assemblyName.Version.ToString

    End Sub

 
    Private Sub ButtonCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCopy.Click
        Try
            Cursor = Cursors.WaitCursor
            Dim str As String
            str = LabelProduct.Text & vbCrLf & LabelVersion.Text & vbCrLf & LabelCopyright.Text & vbCrLf & LabelReferences.Text & vbCrLf
            For i = 0 To gridReferences.RowCount - 1
                Dim rowView As DataRowView = CType(gridReferences.GetRow(i), DataRowView)
                str &= "   " & CStr(rowView.Item(0)) & ", " & CStr(rowView.Item(1)) & ", " & CStr(rowView.Item(2)) & vbCrLf
            Next
            Clipboard.SetDataObject(str)
        Catch ex As Exception
            ' The Finally block also resets the cursor, so the wait cursor is cleared on both
            ' success and failure.
            Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub
    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub PTFormAbout_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If mInitializeGrid Then
            ' A Static local in an instance method is kept per form instance, so a second About
            ' window fills its own grid.
            Static alreadyInitialized As Boolean = False
            Try
                Cursor = Cursors.WaitCursor
                ButtonCopy.Enabled = False
                ' Repaints with the wait cursor and the copy button disabled before the slow
                ' module enumeration.
                Refresh()
                If Not alreadyInitialized Then
                    InitializeReferences()
                End If
                alreadyInitialized = True
                ButtonCopy.Enabled = True
                mInitializeGrid = True
                Refresh()
            Catch ex As Exception
                Cursor = Cursors.Default
                mMsgBox.ErrorMsg(ex)
            Finally
                mInitializeGrid = False
                Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sets this form's texts first, then lets the base form apply its own language update.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        SetLanguage()
        MyBase.UpdateLanguage()
    End Sub

    Private Sub SetLanguage()

        LabelProduct.Text = msspe.ptApplication.ApplicationName
        LabelCopyright.Text = msspe.ptApplication.Copyright
        LabelReferences.Text = mStrings.GetValue("lbl.about.references")

        ButtonOK.Text = mStrings.GetValue("button.ok")
        ButtonCopy.Text = mStrings.GetValue("button.copy")


    End Sub

End Class
End Namespace
