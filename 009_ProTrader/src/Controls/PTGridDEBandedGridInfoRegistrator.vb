' Plugs the custom banded grid view into the DevExpress grid. For the view kind named here, these
' factories supply the view, its layout calculator (PTGridDEViewInfo) and its mouse handler
' (PTGridDEHandler). Both the calculator and the handler work against the same
' PTGridDEBandedGridViewBase.
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Base.Handler
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.BandedGrid.ViewInfo
Imports DevExpress.Data
Imports DevExpress.XtraGrid.Views.Base.ViewInfo
Imports DevExpress.XtraGrid.Registrator

Namespace Controls

    Public Class PTGridDEBandedGridInfoRegistrator
        Inherits DevExpress.XtraGrid.Registrator.BandedGridInfoRegistrator

        ''' <summary>
        ''' Identifies the view kind this registrator produces.
        ''' </summary>
        Public Overrides ReadOnly Property ViewName() As String
            Get
                Return "PTGridDEView"
            End Get
        End Property

        Public Overrides Function CreateView(ByVal grid As DevExpress.XtraGrid.GridControl) As DevExpress.XtraGrid.Views.Base.BaseView
            ' The grid must be a PTGridDE; DirectCast throws InvalidCastException for any other
            ' GridControl.
            Return New PTGridDEView(DirectCast(grid, PTGridDE), False)
        End Function

        Public Overrides Function CreateViewInfo(ByVal view As DevExpress.XtraGrid.Views.Base.BaseView) As DevExpress.XtraGrid.Views.Base.ViewInfo.BaseViewInfo
            ' TryCast yields Nothing when the view is not a PTGridDEBandedGridViewBase.
            Return New PTGridDEViewInfo(TryCast(view, PTGridDEBandedGridViewBase))
        End Function

        Public Overrides Function CreateHandler(ByVal view As DevExpress.XtraGrid.Views.Base.BaseView) As DevExpress.XtraGrid.Views.Base.Handler.BaseViewHandler
            Return New PTGridDEHandler(TryCast(view, PTGridDEBandedGridViewBase))
        End Function

    End Class

End Namespace
