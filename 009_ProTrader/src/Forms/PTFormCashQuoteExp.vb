Imports FxBPricesInterfaces
Imports ProTrader.Controls

Namespace Forms

    ''' <summary>
    ''' The base of the option screens: the quote grid's one row holds the product (picked in its
    ''' first cell), and the screen's options follow it. Every update of the product's prices runs
    ''' BackgroundWork, then PostBackgroundWork, on the form's thread (UpdateData); a request made
    ''' meanwhile by the user (mParametersGUID, under mSyncRoot) makes an older update drop its rows.
    ''' </summary>
    Public MustInherit Class PTFormCashQuoteExp
        Inherits PTFormCashQuoteGrid

        Protected ReadOnly mSyncRoot As New Object
        ''' <summary>The user's latest request (expiry, call or put); replaced, it voids the rows of an older update.</summary>
        Protected mParametersGUID As Guid = Guid.NewGuid()
        ''' <summary>Set to scroll the at-the-money strikes into the middle after the next update.</summary>
        Protected mCenterATMRows As Boolean = True

        Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean, ByVal handleConfigurationEvents As Boolean)
            MyBase.New(LoadedByWorkspace, dockableWindow, handleConfigurationEvents)
            Category = workspace.FxbCategory.Quote
        End Sub

        ''' <summary>Whether the user may add and delete rows of the quote grid.</summary>
        Protected Overridable ReadOnly Property CanAddRemoveRows As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Sub OnLoadCore()
            If CanAddRemoveRows Then
                PTQuoteGridView.ContextMenuCreateAddRowItem()
                PTQuoteGridView.ContextMenuCreateDeleteRowItem()
            End If
            MyBase.OnLoadCore()
        End Sub

        ''' <summary>
        ''' The product of the quote grid's row (its long name). Set by a workspace, it is shown
        ''' with the next prices.
        ''' </summary>
        Public Property Product As String
            Get
                Return If(PTQuoteGridView.DataRowCount = 0, "", PTQuoteGridView.GetRowCellDisplayText(0, "col.cross.rate"))
            End Get
            Set(ByVal value As String)
                Dim match As New PTGridRow, update As New PTGridRow
                match.Add("col.cross.rate", If(Product = "", Nothing, Product))
                update.Add("col.cross.rate", value)
                PTQuoteGridView.MergeData(match, update, Nothing, False)
            End Set
        End Property

        ''' <summary>False once the form closes or the program logs off: an update under way stops.</summary>
        Protected Function CanContinuePriceUpdate() As Boolean
            Return Not mClosing AndAlso Not IsDisposed AndAlso mApplication.running
        End Function

        ''' <summary>Shows the prices of the product in the quote grid's row; the screens add their options.</summary>
        Protected Overridable Sub BackgroundWork(ByVal symbol As String, ByRef companyPrice As ICompanyPrices, ByVal ClearBeforeMerge As Boolean, ByVal forceBestFit As Boolean)
            If companyPrice IsNot Nothing Then UpdateRowsWithPrice(companyPrice)
            If forceBestFit Then PTQuoteGridView.BestFitColumns()
        End Sub

        ''' <summary>Runs on the form's thread once BackgroundWork is done.</summary>
        Protected Overridable Sub PostBackgroundWork(ByVal symbol As String, ByRef companyPrices As ICompanyPrices)
        End Sub

        ''' <summary>Updates the screen with the prices (Nothing: the product's current ones), on the form's thread.</summary>
        Protected Sub UpdateData(ByVal symbol As String, ByVal companyPrice As ICompanyPrices, ByVal ClearBeforeMerge As Boolean, ByVal forceBestFit As Boolean)
            If InvokeRequired Then
                BeginInvoke(New Action(Of String, ICompanyPrices, Boolean, Boolean)(AddressOf UpdateData), symbol, companyPrice, ClearBeforeMerge, forceBestFit)
                Return
            End If
            If Not CanContinuePriceUpdate() Then Return
            Try
                BackgroundWork(symbol, companyPrice, ClearBeforeMerge, forceBestFit)
                If CanContinuePriceUpdate() Then PostBackgroundWork(symbol, companyPrice)
            Catch ex As Exception
                mMsgBox.LogErrorMsg(ex)
            End Try
        End Sub

        ''' <summary>Every symbol: whether it is the row's product is asked on the form's thread.</summary>
        Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As ISymbol) As Boolean
            Return True
        End Function

        Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As ICompanyPrices)
            BeginInvoke(New MethodInvoker(Sub() If companyPrice.Prices.SymbolLongName = Product Then UpdateData(Product, companyPrice, False, False)))
        End Sub

        ''' <summary>A product picked in the row: the screen shows it, its columns fitted anew (historic screens fetch their own).</summary>
        Private Sub PTQuoteGridView_SymbolComboValueChanged(ByVal sender As Object, ByVal e As PTGridDEView.SymbolComboEventArgs) Handles PTQuoteGridView.SymbolComboValueChanged
            If mIsHistoricalData Then Return
            mCenterATMRows = True
            UpdateData(e.NewSymbol, Nothing, True, True)
            NotifyWorkspaceChanged()
        End Sub

    End Class

End Namespace
