Namespace workspace

    ''' <summary>A live cash quotes window: its grid's layout and its rows' products.</summary>
    Public Class PTWorkspaceWinCashQuotes
        Inherits PTWorkspaceWindow

        Public xmlGrid As PTXmlGrid
        Public products As String()

        Protected Overrides Sub CopyToCore(ByVal target As Form)
            MyBase.CopyToCore(target)
            Dim form As Forms.PTFormCashQuotes = CType(target, Forms.PTFormCashQuotes)
            If xmlGrid IsNot Nothing Then form.PTQuoteGridView.Load(xmlGrid)
            If products IsNot Nothing Then form.Products = products
        End Sub

        Public Overrides Sub SetFrom(ByRef source As Form)
            MyBase.SetFrom(source)
            If xmlGrid Is Nothing Then xmlGrid = New PTXmlGrid
            CType(source, Forms.PTFormCashQuotes).PTQuoteGridView.Save(xmlGrid)
            products = CType(source, Forms.PTFormCashQuotes).Products
        End Sub

        Public Overrides Function IsEqual(ByRef source As Form) As Boolean
            Dim grid As New PTXmlGrid
            CType(source, Forms.PTFormCashQuotes).PTQuoteGridView.Save(grid)
            Return MyBase.IsEqual(source) AndAlso grid.Equals(xmlGrid) AndAlso CType(source, Forms.PTFormCashQuotes).Products.SequenceEqual(If(products, {}))
        End Function

    End Class

End Namespace
