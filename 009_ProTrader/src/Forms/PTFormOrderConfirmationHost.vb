Namespace Forms

    ''' <summary>
    ''' The server's answer to an order a quote sent straight away, without a ticket: the product,
    ''' the order number, the result, the price it was settled at and the time.
    ''' </summary>
    Public Class PTFormOrderConfirmationHost
        Inherits PTForm

        Private ReadOnly mDetails As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .HeaderStyle = ColumnHeaderStyle.None, .FullRowSelect = True}

        Public Sub New(ByVal dockableWindow As Boolean)
            MyBase.New(dockableWindow)
            mDetails.Columns.Add("", 120)
            mDetails.Columns.Add("", 220)
            Me.Controls.Add(mDetails)
            Me.ClientSize = New Size(480, 100)
        End Sub

        Protected Overrides ReadOnly Property DefaultTitle As String
            Get
                Return mStrings.GetValue("col.result")
            End Get
        End Property

        Public Sub SetOrderConfirmation(ByVal confirmation As Models.OrderConfirmation)
            Dim product As String = confirmation.Order.Instrument.ID
            Dim result As String = mStrings.GetValue("status.order.sucess.processed")
            If confirmation.Code <> Models.ResponseCode.Success Then
                result = mStrings.GetValue("error.order.failed") & ": " & Base.PTOrder.ResultToString(CType(confirmation.Reason, Base.PTOrder.PTActivitySuccessEnum), mStrings)
            End If
            mDetails.Items.Clear()
            For Each row As String() In {New String() {"col.product", product},
                                         New String() {"col.order.number", confirmation.OrderId},
                                         New String() {"col.result", result},
                                         New String() {"col.filled", Utilities.Format.FormatPrice(confirmation.Price, product, False)},
                                         New String() {"col.time", confirmation.Time.ToString()}}
                mDetails.Items.Add(New ListViewItem(New String() {mStrings.GetValue(row(0)), row(1)}))
            Next
            mDetails.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        End Sub

    End Class

End Namespace
