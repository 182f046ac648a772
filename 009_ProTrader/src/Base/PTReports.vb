Imports BridgeTraderInterfaces

Namespace Base

    ''' <summary>
    ''' The report catalogue: the categories and reports of the trading server's reports list (002's
    ''' IBridgeTrader.ReportCategories, read at the log-in), and the address of a report's page on
    ''' the trading site. A category's reports are for the kind of person the user is.
    ''' </summary>
    Public Class PTReports

        Public Class PTReport
            Friend report As IReport
            Public id As String
            Public name As String
            Public Hidden As Boolean
            Public allowEnterPersonNumber As Boolean
            Public defaultPersonNumber As String
            Public enableDTD As Boolean
            Public enableMTD As Boolean
            Public enableYTD As Boolean
            Public enableITD As Boolean
        End Class

        Public Class PTReportCategory
            Public id As String
            Public name As String
            Public hidden As Boolean
            Public personType As BridgeTraderPersonTypes
            Public ReadOnly reports As New List(Of PTReport)

            Public ReadOnly Property isAdmin As Boolean
                Get
                    Return personType = BridgeTraderPersonTypes.BridgeTraderAdmin
                End Get
            End Property

            Public ReadOnly Property isAdminEmployee As Boolean
                Get
                    Return personType = BridgeTraderPersonTypes.CallCenterRep
                End Get
            End Property

            Public ReadOnly Property isOffice As Boolean
                Get
                    Return personType = BridgeTraderPersonTypes.Advisor OrElse personType = BridgeTraderPersonTypes.MultiFirmRep
                End Get
            End Property

            Public ReadOnly Property isOfficeEmployee As Boolean
                Get
                    Return personType = BridgeTraderPersonTypes.tbrptClerk OrElse personType = BridgeTraderPersonTypes.tbrptTellerAgent
                End Get
            End Property

            Public ReadOnly Property isCustomer As Boolean
                Get
                    Return personType = BridgeTraderPersonTypes.ForeignExchangeTraderCustomer OrElse personType = BridgeTraderPersonTypes.ThirtyForexCustomer
                End Get
            End Property

            ''' <summary>The category's report of the id, Nothing when it has none.</summary>
            Public Function GetReport(ByVal id As String) As PTReport
                Return reports.FirstOrDefault(Function(r) r.id = id)
            End Function
        End Class

        Friend ReadOnly bridgeTrader As IBridgeTrader
        Public ReadOnly categories As New List(Of PTReportCategory)

        Public Sub New(ByVal bridgeTrader As IBridgeTrader)
            Me.bridgeTrader = bridgeTrader
            Dim list As IReportCategoryCollection = bridgeTrader.ReportCategories
            If list Is Nothing Then Return
            For i As Integer = 1 To list.Count()
                Dim source As IReportCategory = list.Item(i)
                Dim category As New PTReportCategory With {.id = source.ID, .name = source.Name, .hidden = source.Hidden, .personType = bridgeTrader.PersonType}
                For j As Integer = 1 To source.Reports.Count()
                    Dim report As IReport = source.Reports.Item(j)
                    category.reports.Add(New PTReport With {
                        .report = report, .id = report.ID, .name = report.Name, .Hidden = report.Hidden,
                        .allowEnterPersonNumber = report.AllowEnterPersonNumber, .defaultPersonNumber = report.DefaultPersonNumber,
                        .enableDTD = report.DateCoverageAvailable(BridgeTraderReportCoverages.dtd),
                        .enableMTD = report.DateCoverageAvailable(BridgeTraderReportCoverages.mtd),
                        .enableYTD = report.DateCoverageAvailable(BridgeTraderReportCoverages.ytd),
                        .enableITD = report.DateCoverageAvailable(BridgeTraderReportCoverages.itd)})
                Next
                categories.Add(category)
            Next
        End Sub

        ''' <summary>The category of the id, Nothing when the list has none.</summary>
        Public Function GetCategory(ByVal id As String) As PTReportCategory
            Return categories.FirstOrDefault(Function(c) c.id = id)
        End Function

        ''' <summary>
        ''' The address of the report's page on the trading site, for the person (or office) and
        ''' the coverage: as at the close of reportDate, or as of now.
        ''' </summary>
        Public Function GetQueryString(ByVal categoryId As String, ByVal reportId As String, ByVal personNumber As String,
                                       ByVal coverage As BridgeTraderReportCoverages, ByVal atClose As Boolean, ByVal reportDate As Date) As String
            Dim report As PTReport = GetCategory(categoryId).GetReport(reportId)
            Dim query As String = report.report.GetQueryString(coverage, personNumber, If(atClose, reportDate, bridgeTrader.ServerDateTime()))
            Return bridgeTrader.SiteURL & [Module].t(Of String)(3583909470UI) & modBridgeTraderHelper.RespondReportInfoCommand & [Module].u(Of String)(3023792930UI) & query
        End Function

    End Class

End Namespace
