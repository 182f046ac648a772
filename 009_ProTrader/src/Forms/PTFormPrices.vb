Imports FxBPricesInterfaces

Namespace Forms

    ''' <summary>
    ''' The base of the screens that follow the prices. Each price that PTApplication announces is
    ''' handed to OnFormUpdatePriceCore, on the thread it came on, when HasSymbolForUpdate wants its
    ''' symbol; with handleConfigurationEvents, a change of the symbol's price settings calls
    ''' PriceConfigChange on the form's thread. Errors of an order's work are shown through
    ''' AlertExceptionUI, and ResetForm readies the form again, both on the form's thread.
    ''' </summary>
    Public MustInherit Class PTFormPrices
        Inherits PTForm

        Private ReadOnly mHandleConfigurationEvents As Boolean

        Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean, Optional ByVal handleConfigurationEvents As Boolean = False)
            MyBase.New(LoadedByWorkspace, dockableWindow)
            mHandleConfigurationEvents = handleConfigurationEvents
            If DesignMode OrElse Main.Main.ptApplication Is Nothing Then Return
            AddHandler Main.Main.ptApplication.OnApplicationUpdatePrice, AddressOf Application_OnApplicationUpdatePrice
            If handleConfigurationEvents Then AddHandler Main.Main.ptApplication.OnApplicationUpdateSettings, AddressOf Application_OnApplicationUpdateSettings
        End Sub

        ''' <summary>Whether the form shows prices of the symbol.</summary>
        Protected MustOverride Function HasSymbolForUpdate(ByVal Symbol As ISymbol) As Boolean

        ''' <summary>Shows the new prices of a symbol the form wants; may run off the form's thread.</summary>
        Protected MustOverride Sub OnFormUpdatePriceCore(ByVal companyPrice As ICompanyPrices)

        ''' <summary>The price settings of a symbol the form shows changed (strikes, spreads...).</summary>
        Protected Overridable Sub PriceConfigChange()
        End Sub

        ''' <summary>Hands the prices to OnFormUpdatePriceCore when the form wants their symbol.</summary>
        Protected Sub OnFormUpdatePrice(ByVal companyPrice As ICompanyPrices)
            If companyPrice IsNot Nothing AndAlso HasSymbolForUpdate(companyPrice.Symbol) Then OnFormUpdatePriceCore(companyPrice)
        End Sub

        Private Sub Application_OnApplicationUpdatePrice(ByRef companyPrice As ICompanyPrices)
            If Not IsHandleCreated OrElse IsDisposed OrElse mClosing Then Return
            Try
                OnFormUpdatePrice(companyPrice)
            Catch ex As Exception
                mMsgBox.LogErrorMsg(ex)
            End Try
        End Sub

        Private Sub Application_OnApplicationUpdateSettings(ByRef companyPrice As ICompanyPrices)
            If Not IsHandleCreated OrElse IsDisposed OrElse mClosing OrElse companyPrice Is Nothing Then Return
            Try
                If HasSymbolForUpdate(companyPrice.Symbol) Then BeginInvoke(New MethodInvoker(AddressOf PriceConfigChange))
            Catch ex As Exception
                mMsgBox.LogErrorMsg(ex)
            End Try
        End Sub

        ''' <summary>Shows the error of the form's work (on the form's thread) and logs it.</summary>
        Protected Sub AlertException(ByVal ex As Exception)
            mMsgBox.LogErrorMsg(ex)
            If InvokeRequired Then
                BeginInvoke(New Action(Of String, Exception)(AddressOf AlertExceptionUI), "error.technical.difficulties", ex)
            Else
                AlertExceptionUI("error.technical.difficulties", ex)
            End If
        End Sub

        ''' <summary>Shows the text of the key with the error's message.</summary>
        Protected Overridable Sub AlertExceptionUI(ByVal statusToken As String, ByVal exCaught As Exception)
            mMsgBox.ErrorMsg(statusToken, exCaught)
        End Sub

        ''' <summary>Readies the form for the next request (ResetFormUI), on the form's thread.</summary>
        Protected Sub ResetForm()
            If InvokeRequired Then
                BeginInvoke(New MethodInvoker(AddressOf ResetFormUI))
            Else
                ResetFormUI()
            End If
        End Sub

        ''' <summary>Outside a workspace, the form opens at its normal size (else its own), snapped to the window grid.</summary>
        Protected Sub InitializeFormSize()
            If mCreatedByWorkspaceLoad Then Return
            Dim formSize As Size = If(NormalSize.IsEmpty, Size, NormalSize)
            adjustSizeToGrid(formSize)
            Size = formSize
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Main.Main.ptApplication IsNot Nothing Then
                RemoveHandler Main.Main.ptApplication.OnApplicationUpdatePrice, AddressOf Application_OnApplicationUpdatePrice
                If mHandleConfigurationEvents Then RemoveHandler Main.Main.ptApplication.OnApplicationUpdateSettings, AddressOf Application_OnApplicationUpdateSettings
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
