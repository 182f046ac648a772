' Customises the banded view's mouse behaviour. A band-header click sorts by that band's first
' column, and a single press toggles a checkbox cell. Link-type cells show a hand cursor and raise
' a link event when clicked, combo box cells open their popup on click, and double-clicks auto-fit
' a band or report the row. OnMouseMove maintains the view's hover state, MouseOverRowHandle
' (Integer.MinValue meaning no row) and MouseOverColumnFieldName; OnMouseLeave clears it and
' OnClick requires it. The view's Resizing flag is set by a band-edge press and cleared on every
' release; while set, it pauses hover tracking and keeps a resize from counting as a sort click.
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.BandedGrid.Handler
Imports DevExpress.XtraGrid.Views.BandedGrid.ViewInfo
Imports PTModels.Trader.FX
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils

Namespace Controls


    Public Class PTGridDEHandler
        Inherits BandedGridHandler

        ''' <summary>
        ''' Typed access to the owning view; the cast throws if the handler was built for another
        ''' view type.
        ''' </summary>
        Public Shadows ReadOnly Property View() As PTGridDEBandedGridViewBase
            Get
                Return DirectCast(MyBase.View, PTGridDEBandedGridViewBase)
            End Get
        End Property

        Public Sub New(ByVal gridView As DevExpress.XtraGrid.Views.Grid.GridView)
            MyBase.New(CType(gridView, BandedGridView))
        End Sub

        Protected Overrides Function OnMouseDown(ByVal ev As System.Windows.Forms.MouseEventArgs) As Boolean
            Dim hi As BandedGridHitInfo = Me.View.CalcHitInfo(ev.Location)
            ' A press on a band edge starts a resize; the flag makes OnMouseMove skip hover
            ' updates and OnMouseUp skip sorting until release.
            If hi.HitTest = BandedGridHitTest.BandEdge Then
                Me.View.Resizing = True
            ElseIf hi.HitTest = BandedGridHitTest.RowCell AndAlso TypeOf hi.Column.RealColumnEdit Is RepositoryItemCheckEdit Then

                ' Focusing the clicked cell before ShowEditor makes the editor open on that
                ' checkbox, so Toggle flips its value in the same press.
                Me.View.FocusedColumn = hi.Column
                Me.View.FocusedRowHandle = hi.RowHandle
                Me.View.ShowEditor()

                Dim editor As CheckEdit = DirectCast(Me.View.ActiveEditor, CheckEdit)
                If editor IsNot Nothing Then
                    editor.Toggle()
                    DXMouseEventArgs.GetMouseArgs(ev).Handled = True
                End If
            End If

            Return MyBase.OnMouseDown(ev)
        End Function

        Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
            ' Hover state is left alone while the view is showing a popup.
            If Not Me.View.ShowingPopup Then
                Dim oldIndex As Integer = Me.View.MouseOverRowHandle
                ' Integer.MinValue is the no-hovered-row marker; the previous row is refreshed so
                ' it redraws without hover state.
                Me.View.MouseOverRowHandle = Integer.MinValue
                Me.View.MouseOverColumnFieldName = ""
                Me.View.RefreshRow(oldIndex)

                If (Me.View.GridControl IsNot Nothing AndAlso Me.View.GridControl.ToolTipController IsNot Nothing) Then Me.View.GridControl.ToolTipController.HideHint()

            End If

            MyBase.OnMouseLeave(e)
        End Sub

        Protected Overrides Function OnMouseUp(ByVal ev As System.Windows.Forms.MouseEventArgs) As Boolean
            Dim hi As BandedGridHitInfo = Me.View.CalcHitInfo(ev.Location)

            ' Only a click inside a band header that holds at least one column sorts; a release
            ' that ends a band resize is ignored.
            If hi.InBandPanel And (Not Me.View.Resizing) AndAlso hi.Band IsNot Nothing AndAlso hi.Band.Columns.Count > 0 Then
                'Sort by columns of the band: 
                For Each band As GridBand In Me.View.BandCollection.Values
                    Me.View.setBandSortImage(band, DevExpress.Data.ColumnSortOrder.None)
                Next

                ' An Ascending first column becomes Descending; None or Descending becomes
                ' Ascending. Three clicks therefore give Ascending, Descending, Ascending.
                Dim sortOrder As DevExpress.Data.ColumnSortOrder = DevExpress.Data.ColumnSortOrder.Ascending
                If hi.Band.Columns(0).SortOrder = DevExpress.Data.ColumnSortOrder.Ascending Then
                    sortOrder = DevExpress.Data.ColumnSortOrder.Descending
                End If

                ' Clearing all sorting first leaves the band's first column as the single sort
                ' column.
                Me.View.ClearSorting()
                hi.Band.Columns(0).SortOrder = sortOrder
                Me.View.setBandSortImage(hi.Band, sortOrder)
            End If


            ' Cleared on every release, so a finished resize does not suppress later hover
            ' tracking or sorting.
            Me.View.Resizing = False
            Return MyBase.OnMouseUp(ev)
        End Function

        Protected Overrides Function OnMouseMove(ByVal ev As System.Windows.Forms.MouseEventArgs) As Boolean
            If Me.View.Resizing = False And Not Me.View.ShowingPopup Then
                Dim oldIndex As Integer = Me.View.MouseOverRowHandle

                Dim hi As GridHitInfo = Me.View.CalcHitInfo(ev.Location)
                ' Acts only when the pointer enters a different cell (another row, or another
                ' column in the same row), not on every move inside one cell.
                If hi.InRowCell AndAlso (Me.View.MouseOverRowHandle <> hi.RowHandle Or hi.Column.FieldName <> Me.View.MouseOverColumnFieldName) Then

                    Me.View.MouseOverRowHandle = hi.RowHandle
                    Me.View.MouseOverColumnFieldName = hi.Column.FieldName

                    ' Repaints the previously hovered row, if any, then the new one, skipping the
                    ' second refresh when both are the same row.
                    If oldIndex <> Integer.MinValue Then Me.View.RefreshRow(oldIndex)
                    If oldIndex <> Me.View.MouseOverRowHandle Then Me.View.RefreshRow(Me.View.MouseOverRowHandle)

                    ' The view's per-column 'cellType' setting decides whether this cell behaves
                    ' as a link.
                    Dim gridColumnType As Object = Me.View(Me.View.MouseOverColumnFieldName, "cellType")

                    If Me.View.GridControl IsNot Nothing Then
                        ' The hand cursor appears only on link or linked-colour cells with
                        ' non-empty display text; an empty link cell keeps the default cursor.
                        If (gridColumnType IsNot Nothing AndAlso _
                            (gridColumnType = PTGridColumnType.HigherLowerColorStyleAndLink OrElse gridColumnType = PTGridColumnType.Link) AndAlso _
                            Me.View.GetRowCellDisplayText(Me.View.MouseOverRowHandle, Me.View.MouseOverColumnFieldName).Length > 0) Then

                            Me.View.GridControl.Cursor = Cursors.Hand
                        Else
                            Me.View.GridControl.Cursor = Cursors.Default
                        End If

                        If (Me.View.GridControl.ToolTipController IsNot Nothing) Then Me.View.GridControl.ToolTipController.HideHint()
                    End If

                    ' Raised once per change of hovered cell, with that cell's row handle and
                    ' column.
                    Dim args As New PTGridDEBandedGridViewBase.hoverRowCellArgs(hi.RowHandle, hi.Column)
                    Me.View.OnHoverRowCell(args)

                ElseIf Not hi.InRowCell Then
                    Dim hitType = hi.HitTest
                    ' Over band headers, empty space, or the filter, column or group panels, the
                    ' grid's tooltip text is cleared.
                    If hitType = BandedGridHitTest.Band OrElse _
                       hitType = BandedGridHitTest.None OrElse _
                       hi.InFilterPanel OrElse _
                       hi.InColumnPanel OrElse _
                       hi.InGroupPanel Then

                        If Me.View.GridControl IsNot Nothing Then
                            CType(Me.View.GridControl, PTGridDE).SetToolTip("")
                        End If

                    End If

                    If Me.View.GridControl IsNot Nothing AndAlso Me.View.GridControl.ToolTipController IsNot Nothing Then
                        Me.View.GridControl.ToolTipController.HideHint()
                    End If

                    ' Leaving the cell area resets hover state. The old row is repainted and the
                    ' cursor reset only if a row had been hovered.
                    Me.View.MouseOverRowHandle = Integer.MinValue
                    Me.View.MouseOverColumnFieldName = ""

                    If oldIndex <> Integer.MinValue AndAlso oldIndex <> Me.View.MouseOverRowHandle Then
                        Me.View.RefreshRow(oldIndex)

                        If Me.View.GridControl IsNot Nothing Then
                            Me.View.GridControl.Cursor = Cursors.Default
                        End If
                    End If
                End If
            End If

            Return MyBase.OnMouseMove(ev)
        End Function

        Protected Overrides Sub OnClick(ByVal ev As System.Windows.Forms.MouseEventArgs)
            ' Acts only when OnMouseMove has recorded a hovered cell; the hit test then confirms
            ' the click landed on a row cell.
            If Me.View.MouseOverColumnFieldName.Length > 0 And Me.View.MouseOverRowHandle <> Integer.MinValue Then
                Dim hi As BandedGridHitInfo = Me.View.CalcHitInfo(ev.Location)

                If hi.InRowCell Then
                    'the mouse over click is used by logic in other grids, also now PTGridDE
                    'The end result is a ShowPopup() can be called via mouse-click on a RowcellEdit contained Combobox

                    If TypeOf hi.Column.RealColumnEdit Is EvtaTro.Tools.Common.UI.DevEx.Repositories.PTDevxRepositoryItemComboBox Then

                        ' Opening the editor and then its popup drops the list down on one click;
                        ' if the active editor is not a ComboBoxEdit, nothing more happens.
                        Me.View.ShowEditor()
                        Dim c As PopupBaseEdit = TryCast(Me.View.ActiveEditor, ComboBoxEdit)
                        If c IsNot Nothing Then c.ShowPopup()

                    Else

                        Dim gridColumnType = Me.View(Me.View.MouseOverColumnFieldName, "cellType")

                        ' Uses the same link test as the hover cursor, so only cells that showed a
                        ' hand cursor raise OnLinkedCellClicked, with the hovered row handle and
                        ' column.
                        If (gridColumnType IsNot Nothing AndAlso _
                            (gridColumnType = PTGridColumnType.HigherLowerColorStyleAndLink OrElse gridColumnType = PTGridColumnType.Link) AndAlso _
                            Me.View.GetRowCellDisplayText(Me.View.MouseOverRowHandle, Me.View.MouseOverColumnFieldName).Length > 0) Then

                            Me.View.OnLinkedCellClicked(New LinkCellEventArgs(Me.View.MouseOverRowHandle, Me.View.Columns(Me.View.MouseOverColumnFieldName)))

                        End If

                    End If

                End If
            End If

            MyBase.OnClick(ev)
        End Sub

        Protected Overrides Sub OnDoubleClick(ByVal ev As System.Windows.Forms.MouseEventArgs)
            Dim hi As BandedGridHitInfo = Me.View.CalcHitInfo(ev.Location)

            If hi.HitTest = BandedGridHitTest.BandEdge Then
                ' A band-edge double-click best-fits the band's first column; bands with no
                ' columns are ignored.
                If hi.Band.Columns.Count > 0 Then
                    Me.View.Resizing = True
                    hi.Band.Columns(0).BestFit()
                    ' After the best fit, stores -1 under that column's 'customWidth' setting.
                    Me.View(hi.Band.Columns(0).FieldName, "customWidth") = -1
                End If
            ElseIf hi.HitTest = BandedGridHitTest.RowCell Then
                Dim c As New PTGridDEBandedGridViewBase.rowCellClickArgs()
                ' The handler receives the underlying DataRow, not the row handle.
                c.Row = Me.View.GetDataRow(hi.RowHandle)
                Me.View.OnDoubleClickRowCell(c)
            End If

            MyBase.OnDoubleClick(ev)
        End Sub

    End Class

End Namespace
