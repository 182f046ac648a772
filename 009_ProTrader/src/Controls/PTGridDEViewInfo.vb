' Lays out the banded grid with rows three pixels taller than the base minimum. When
' AutoSynchronizeDetailsLayout is on, it also lines up a detail view's bands and columns with its
' parent view. After the base class places each band or column, the matching parent element is
' found, bands by name and columns by visible index. The element is then resized so its right edge
' meets the parent's right edge, and lastLeft is corrected so later elements shift along.
' Indicator and empty-column cells keep their base layout.
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Drawing
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraGrid.Views.BandedGrid.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid.Drawing
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base

Namespace Controls

    Public Class PTGridDEViewInfo
        Inherits BandedGridViewInfo

        Public Sub New(ByVal gridView As DevExpress.XtraGrid.Views.Grid.GridView)
            MyBase.New(DirectCast(gridView, BandedGridView))
        End Sub

        ''' <summary>
        ''' Adds 3 pixels to whatever minimum row height the base calculation returns.
        ''' </summary>
        Protected Overrides Function CalcMinRowHeight() As Integer
            Return MyBase.CalcMinRowHeight + 3
        End Function

        Public Shadows ReadOnly Property View() As PTGridDEBandedGridViewBase
            Get
                Return DirectCast(MyBase.View, PTGridDEBandedGridViewBase)
            End Get
        End Property

        Protected Overrides Sub CalcBandInfo(ByVal bi As GridBandInfoArgs, ByRef lastLeft As Integer, ByVal rows As Integer, ByVal posInfo As BandPositionInfo)
            MyBase.CalcBandInfo(bi, lastLeft, rows, posInfo)

            If bi.Type = GridColumnInfoType.Indicator OrElse bi.Type = GridColumnInfoType.EmptyColumn OrElse Not Me.View.OptionsView.AutoSynchronizeDetailsLayout Then Return

            ' With no parent banded view, parent view info or parent band info, the base layout
            ' stands.
            Dim parentView As BandedGridView = TryCast(Me.View.ParentView, BandedGridView)

            If parentView IsNot Nothing Then

                Dim bvi As BandedGridViewInfo = DirectCast(parentView.GetViewInfo, BandedGridViewInfo)

                If bvi IsNot Nothing Then

                    Dim bandsInfo As GridBandInfoCollection = bvi.BandsInfo

                    If bandsInfo IsNot Nothing Then

                        ' The parent band is looked up by this band's Name, so detail and parent
                        ' bands must share names.
                        Dim gridBand As GridBand = parentView.Bands(bi.Band.Name)
                        Dim currBand As GridBandInfoArgs = bandsInfo(gridBand)
                        If currBand IsNot Nothing Then
                            ' lastLeft is rolled back by the old width and forward by the new one,
                            ' so the next band starts right after this one.
                            lastLeft -= bi.Bounds.Width
                            ' New width is the parent's right edge minus this band's left edge.
                            ' For a parent band at Left 20, Width 100 (right edge 120) and this
                            ' band at Left 30, the width becomes 90.
                            bi.Bounds = New Rectangle(bi.Bounds.Location, New Size(currBand.Bounds.Width - bi.Bounds.Left + currBand.Bounds.Left, bi.Bounds.Height))
                            ' Recomputes the band's inner element bounds for the new rectangle.
                            MyBase.Painter.ElementsPainter.Band.CalcObjectBounds(bi)
                            lastLeft += bi.Bounds.Width
                        End If
                    End If
                End If

            End If

        End Sub

        Protected Overrides Sub CalcColumnInfo(ByVal ci As GridColumnInfoArgs, ByRef lastLeft As Integer)
            MyBase.CalcColumnInfo(ci, lastLeft)

            If ci.Type = GridColumnInfoType.Indicator OrElse ci.Type = GridColumnInfoType.EmptyColumn OrElse Not Me.View.OptionsView.AutoSynchronizeDetailsLayout Then Return

            Dim parentView As GridView = TryCast(Me.View.ParentView, GridView)
            If parentView IsNot Nothing Then
                Dim info As GridColumnsInfo = DirectCast(parentView.GetViewInfo, GridViewInfo).ColumnsInfo
                ' Columns are paired by visible index; a detail column whose index lies beyond the
                ' parent's column info keeps its base width.
                If info.ColumnsCount > ci.Column.VisibleIndex Then
                    Dim current As GridColumnInfoArgs = info(parentView.VisibleColumns(ci.Column.VisibleIndex))
                    If current IsNot Nothing Then
                        lastLeft -= ci.Bounds.Width
                        ' Same right-edge alignment as bands. For a parent column at Left 50,
                        ' Width 80 and this column at Left 60, the width becomes 70.
                        ci.Bounds = New Rectangle(ci.Bounds.Location, New Size(current.Bounds.Width - ci.Bounds.Left + current.Bounds.Left, ci.Bounds.Height))
                        DirectCast(MyBase.Painter.ElementsPainter, GridElementsPainter).Column.CalcObjectBounds(ci)
                        lastLeft += ci.Bounds.Width
                    End If
                End If
            End If

        End Sub

    End Class

End Namespace
