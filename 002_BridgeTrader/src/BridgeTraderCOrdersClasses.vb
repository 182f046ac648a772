''' <summary>
''' Defines serializable order-request shapes and a report object whose members read their settings
''' from an XML node. The order classes keep private fields tagged for both data-contract and
''' Newtonsoft opt-in serialization, so the JSON names come from the DataMember attributes. The
''' values are reachable only through the explicitly implemented interface properties. COrdersClose
''' adds close-only overrides and order settings, COrdersGroupClose extends it with a group number,
''' and COrdersGroupOpen and COrdersIndependent derive directly from COrders. CReport must first
''' receive its site-tree node and parent through Initialize; its query builder combines node
''' attributes with the parent's session, user and server clock, and its results call sends that
''' query as a GET and returns the page text.
''' </summary>
<Newtonsoft.Json.JsonObject(Newtonsoft.Json.MemberSerialization.OptIn), _
    System.Runtime.Serialization.DataContract()> Public Class COrdersClose
    Inherits COrders
    Implements BridgeTraderInterfaces.IOrdersClose
    ''' <summary>
    ''' Stays Nothing until set through the interface; with EmitDefaultValue False an unset override
    ''' is left out of the serialized output, so no clerk_override key appears at all.
    ''' </summary>
    <System.Runtime.Serialization.DataMember(Name:="clerk_override", EmitDefaultValue:=False)> Private _ClerkOverride As String = Nothing



    ''' <summary>
    ''' Explicit implementation behind a private name: callers reach the field only by casting the
    ''' object to IOrdersClose.
    ''' </summary>
    Private Property IOrdersClose_ClerkOverride() As String Implements BridgeTraderInterfaces.IOrdersClose.ClerkOverride
        Get
            Return Me._ClerkOverride
        End Get
        Set(ByVal value As String)
            Me._ClerkOverride = value
        End Set
    End Property
    ''' <summary>
    ''' Nullable, so "no override" (Nothing, omitted on output) stays distinct from an override of
    ''' zero, which is still emitted.
    ''' </summary>
    <System.Runtime.Serialization.DataMember(Name:="commission_override", EmitDefaultValue:=False)> Private _CommissionOverride As Double? = Nothing
    Private Property IOrdersClose_CommissionOverride() As Double? Implements BridgeTraderInterfaces.IOrdersClose.CommissionOverride
        Get
            Return Me._CommissionOverride
        End Get
        Set(ByVal value As Double?)
            Me._CommissionOverride = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as Market and has no EmitDefaultValue setting, so this key is written on every
    ''' serialization; the StringEnumConverter makes Newtonsoft write the member name instead of its
    ''' number.
    ''' </summary>
    <Newtonsoft.Json.JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter)), System.Runtime.Serialization.DataMember(Name:="order_type")> Private _OrdersCloseType As BridgeTraderInterfaces.BridgeTraderOrderType = BridgeTraderInterfaces.BridgeTraderOrderType.Market

    Private Property IOrdersClose_OrderType() As BridgeTraderInterfaces.BridgeTraderOrderType Implements BridgeTraderInterfaces.IOrdersClose.OrderType
        Get
            Return Me._OrdersCloseType
        End Get
        Set(ByVal value As BridgeTraderInterfaces.BridgeTraderOrderType)
            Me._OrdersCloseType = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as Day; EmitDefaultValue False drops the key only when the value equals the enum's
    ''' zero value, which depends on how BridgeTraderTimeInForce numbers its members.
    ''' </summary>
    <Newtonsoft.Json.JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter)), System.Runtime.Serialization.DataMember(Name:="time_in_force", EmitDefaultValue:=False)> Private _TimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce = BridgeTraderInterfaces.BridgeTraderTimeInForce.Day

    Private Property IOrdersClose_TimeInForce() As BridgeTraderInterfaces.BridgeTraderTimeInForce Implements BridgeTraderInterfaces.IOrdersClose.TimeInForce
        Get
            Return Me._TimeInForce
        End Get
        Set(ByVal value As BridgeTraderInterfaces.BridgeTraderTimeInForce)
            Me._TimeInForce = value
        End Set
    End Property

End Class
<Newtonsoft.Json.JsonObject(Newtonsoft.Json.MemberSerialization.OptIn), System.Runtime.Serialization.DataContract()> _
    Public Class COrdersGroupClose
    Inherits COrdersClose
    Implements BridgeTraderInterfaces.IOrdersGroupClose
    ''' <summary>
    ''' Written even while still Nothing, since EmitDefaultValue is not turned off, and it travels
    ''' alongside every close field inherited from COrdersClose.
    ''' </summary>
    <System.Runtime.Serialization.DataMember(Name:="group_number")> Private _GroupNumber As String
    Private Property IOrdersGroupClose_GroupNumber() As String Implements BridgeTraderInterfaces.IOrdersGroupClose.GroupNumber
        Get
            Return Me._GroupNumber
        End Get
        Set(ByVal value As String)
            Me._GroupNumber = value
        End Set
    End Property

End Class
<System.Runtime.Serialization.DataContract(), Newtonsoft.Json.JsonObject(Newtonsoft.Json.MemberSerialization.OptIn)> _
Public Class COrdersGroupOpen
    Inherits COrders
    Implements BridgeTraderInterfaces.IOrdersGroupOpen
    ''' <summary>
    ''' Same group_number key as the close variant, but this class inherits COrders directly, so
    ''' none of the close overrides, order type or time in force are serialized with it.
    ''' </summary>
    <System.Runtime.Serialization.DataMember(Name:="group_number")> _
    Private _GroupNumber As String
    Private Property IOrdersGroupOpen_GroupNumber() As String Implements BridgeTraderInterfaces.IOrdersGroupOpen.GroupNumber
        Get
            Return Me._GroupNumber
        End Get
        Set(ByVal value As String)
            Me._GroupNumber = value
        End Set
    End Property

End Class
''' <summary>
''' Adds no members: it serializes exactly what COrders declares and is the type that satisfies
''' IOrdersIndependent.
''' </summary>
<System.Runtime.Serialization.DataContract(), Newtonsoft.Json.JsonObject(Newtonsoft.Json.MemberSerialization.OptIn)> _
Public Class COrdersIndependent
    Inherits COrders
    Implements BridgeTraderInterfaces.IOrdersIndependent

End Class
<Global.System.Runtime.InteropServices.ProgId("BTLNET.CReport")> Public Class CReport
    Implements BridgeTraderInterfaces.IReport

    ''' <summary>
    ''' Holds every report setting as attributes; the read-only properties below call the helper on
    ''' each access, so nothing is cached.
    ''' </summary>
    Private MeSiteTreeNode As System.Xml.XmlNode
    Private MeParent As BridgeTraderInterfaces.IBridgeTrader
    ''' <summary>
    ''' Must run before any other member, since each one reads MeSiteTreeNode or MeParent; the node
    ''' reference is only stored, never reassigned.
    ''' </summary>
    Friend Sub Initialize(ByRef SiteTreeNode As System.Xml.XmlNode, ByVal Parent As BridgeTraderInterfaces.IBridgeTrader)
        Me.MeSiteTreeNode = SiteTreeNode
        Me.MeParent = Parent
    End Sub
    Private ReadOnly Property IReport_AllowEnterPersonNumber() As Boolean Implements BridgeTraderInterfaces.IReport.AllowEnterPersonNumber
        Get
            ' Decides whether GetQueryString includes the person number; False is the fallback
            ' handed to the helper.
            Return modBridgeTraderHelper.ReadAttributeBoolean(Me.MeSiteTreeNode, _
                    modBridgeTraderHelper.XS_WorksheetEnterPersonNumber, _
                        False)
        End Get
    End Property
    ''' <summary>
    ''' Maps each of the four coverages to its own attribute name and returns that attribute as a
    ''' Boolean, with False as the fallback.
    ''' </summary>
    Private Function IReport_DateCoverageAvailable(ByVal reportCoverage As BridgeTraderInterfaces.BridgeTraderReportCoverages) As Boolean Implements BridgeTraderInterfaces.IReport.DateCoverageAvailable
        Dim attrString As String = ""
        Select Case reportCoverage
            Case BridgeTraderInterfaces.BridgeTraderReportCoverages.Annual
                attrString = modBridgeTraderHelper.XS_ReportCoverageAnnual
            Case BridgeTraderInterfaces.BridgeTraderReportCoverages.Monthly
                attrString = modBridgeTraderHelper.XS_ReportCoverageMonthly
            Case BridgeTraderInterfaces.BridgeTraderReportCoverages.Daily
                attrString = modBridgeTraderHelper.XS_ReportCoverageDaily
            Case BridgeTraderInterfaces.BridgeTraderReportCoverages.PermitDateSelection
                attrString = modBridgeTraderHelper.XS_ReportCoverageSelect
        End Select
        Return modBridgeTraderHelper.ReadAttributeBoolean(Me.MeSiteTreeNode, attrString, False)
    End Function
    ''' <summary>
    ''' Builds the parameters in a fixed order (session, optional person, report ID, date, optional
    ''' app target, AppName, requestName, coverage), and the result begins with an ampersand because
    ''' the session prefix does.
    ''' </summary>
    Private Function IReport_GetQueryString(ByVal reportCoverage As BridgeTraderInterfaces.BridgeTraderReportCoverages, ByVal personNumber As String, ByVal dateRequested As Date) As String Implements BridgeTraderInterfaces.IReport.GetQueryString
        IReport_GetQueryString = ""
        Const SC_SESSION_ID = "&Session="
        Const SC_APP_TARGET_START = "&app="
        Const SC_APP_TARGET_LOC = ""
        Const SC_PERSON_NUMBER = "&PersonNbr="
        Const SC_REPORT_ID = "&ReportID="
        Const SC_REPORT_YEAR = "&ReportYear="
        Const SC_REPORT_MONTH_Start = "&ReportMonth="
        Const SC_REPORT_DAY_Start = "&ReportDay="
        Const SC_APP_NAME = "&AppName"

        Dim coverageName As String
        Dim targetApplication As String
        Dim servletTarget As String
        ' The fallback runs in two stages: Nothing takes DefaultPersonNumber, and an empty value,
        ' whether passed in or defaulted, then takes the parent's UserID.
        If personNumber Is Nothing Then personNumber = Me.IReport_DefaultPersonNumber
        If Len(personNumber) = 0 Then
            personNumber = Me.MeParent.UserID
        End If
        IReport_GetQueryString = SC_SESSION_ID & Me.MeParent.SessionID
        If Me.IReport_AllowEnterPersonNumber Then
            IReport_GetQueryString = IReport_GetQueryString & SC_PERSON_NUMBER & personNumber
        End If
        '++ 9.0.2
        IReport_GetQueryString = IReport_GetQueryString & SC_REPORT_ID & Me.IReport_ID

        ' The comparison includes the time of day, so a value later than the server clock, even on
        ' the same day, raises the error; parts are unpadded, so month 3 and day 5 give
        ' ReportMonth=3&ReportDay=5.
        If dateRequested <= Me.MeParent.ServerDateTime Then
            IReport_GetQueryString = IReport_GetQueryString & _
                SC_REPORT_YEAR & Year(dateRequested) & _
                    SC_REPORT_MONTH_Start & Month(dateRequested) & _
                        SC_REPORT_DAY_Start & Day(dateRequested)
        Else
            ' Err.Raise throws, so for a future date no query string is returned and the remaining
            ' appends never run.
            Err.Raise(-2147211500, modBridgeTraderHelper.ErrSource, modBridgeTraderHelper.ErrReportsDateCannotBeInFuture)

        End If
        ' Read with an empty default; the application part is added only when this comes back
        ' non-empty.
        targetApplication = GetAttributeValue(Me.MeSiteTreeNode, modBridgeTraderHelper.XS_WorksheetTarget, "")
        servletTarget = GetAttributeValue(Me.MeSiteTreeNode, modBridgeTraderHelper.XS_WorksheetTargetServlet, "")
        '+++ VID 2430
        If targetApplication.Length > 0 And Not Me.IReport_ServletTarget.Equals(btlWorksheetTargetType.X_Web.ToString()) Then ' Handle for VID 2421
            ' Requires a non-empty worksheet target and a report servlet target whose text differs
            ' from the X_Web member name of btlWorksheetTargetType; SC_APP_TARGET_LOC is empty, so
            ' only "&app=" plus the target is added.
            IReport_GetQueryString = IReport_GetQueryString & SC_APP_TARGET_START & targetApplication & _
                SC_APP_TARGET_LOC
        End If
        '--- End of VID 2430

        IReport_GetQueryString = IReport_GetQueryString & SC_APP_NAME & "=" & Me.IReport_ServletTarget
        '-- 9.0.2

        IReport_GetQueryString = IReport_GetQueryString & "&requestName=" & Me.IReport_Name
        ' The helper turns the coverage enum into its code, which is appended last, after
        ' requestName carries the report's name attribute.
        coverageName = modBridgeTraderHelper.GetCoverageCode(reportCoverage)
        IReport_GetQueryString = IReport_GetQueryString & "&coverage=" & coverageName

    End Function
    ''' <summary>
    ''' Sends the GetQueryString result, which may raise for a future date, to the parent's site URL
    ''' with the report-info command as a GET, using the parent's report timeout; MeParent must be a
    ''' CBridgeTrader, or the CType cast fails.
    ''' </summary>
    Private Function IReport_GetReportResults(ByVal reportCoverage As BridgeTraderInterfaces.BridgeTraderReportCoverages, ByVal personNumber As String, ByVal dateRequested As Date) As String Implements BridgeTraderInterfaces.IReport.GetReportResults
        Dim returnData As String
        ' The query already holds the target application, when the report has one.
        Dim requestData As String = Me.IReport_GetQueryString(reportCoverage, personNumber, dateRequested)
        Dim pageData As String
        Dim errorMessage As String = ""

        '-- 9.0.2 
        pageData = CBridgeTrader.GetWebPage(CType(Me.MeParent, CBridgeTrader), _
                Me.MeParent.SiteURL, _
                    modBridgeTraderHelper.RespondReportInfoCommand, requestData, _
                            modBridgeTraderHelper.btlGetPost.btlGET, _
                                     Me.MeParent.TimeoutReports, errorMessage, True)

        ' The page text is returned as-is, with no parsing in this method.
        returnData = pageData
        Return returnData
    End Function
    ''' <summary>
    ''' Chooses a default by comparing the node's allowed user type with the parent's PersonType;
    ''' for example attribute "2" gives "" for a clerk or teller-agent parent and OfficeNumber for
    ''' any other non-matching parent.
    ''' </summary>
    Private ReadOnly Property IReport_DefaultPersonNumber() As String Implements BridgeTraderInterfaces.IReport.DefaultPersonNumber
        Get
            Dim tString As String
            Dim userType As Short
            ' Covers every type not matched below, such as 4, 5 or 6 when they differ from the
            ' parent's type.
            IReport_DefaultPersonNumber = ""

            '--  AllowOnlyForUserType    = 3      'Levels 0 through X
            '   Person   X = 2
            '   Clerk   X = 3
            '   Client   X = 4
            '   Session Sweeps   X = 6
            '   TellerAgent  X = 5

            'Note: Ascending numerical values for personType indicate progressive access levels
            '      eg: 5=most access, 4={1,2,3,4}, etc.
            tString = modBridgeTraderHelper.GetAttributeValue(Me.MeSiteTreeNode, _
                        modBridgeTraderHelper.XS_WorksheetAllowUser, "")

            ' A missing or non-numeric attribute leaves userType at 0, so the first test then
            ' matches only a parent whose PersonType is 0; numeric text outside the Short range
            ' makes the implicit conversion throw.
            If IsNumeric(tString) Then
                userType = tString
            End If

            ' Equal type is tested first, so a type-2 parent on a type-2 report gets its own
            ' UserID rather than the office number.
            If userType = Me.MeParent.PersonType Then   'Same access type
                IReport_DefaultPersonNumber = Me.MeParent.UserID
            ElseIf userType = 2 Then
                If Me.MeParent.PersonType = BridgeTraderInterfaces.BridgeTraderPersonTypes.tbrptClerk _
                      Or Me.MeParent.PersonType = BridgeTraderInterfaces.BridgeTraderPersonTypes.tbrptTellerAgent Then
                    ' When GetQueryString was given Nothing, this empty default is then replaced
                    ' there by the parent's UserID.
                    IReport_DefaultPersonNumber = ""
                Else
                    IReport_DefaultPersonNumber = Me.MeParent.OfficeNumber      'Use Office # as Clerk #
                End If
            ElseIf userType = 3 Then
                IReport_DefaultPersonNumber = ""
            End If

        End Get
    End Property
    ''' <summary>
    ''' Private and write-only; it stores the helper's true or false text in the same attribute that
    ''' Hidden reads back.
    ''' </summary>
    Private WriteOnly Property SetHidden() As Boolean
        Set(ByVal value As Boolean)
            modBridgeTraderHelper.WriteAttribute(Me.MeSiteTreeNode, _
                modBridgeTraderHelper.XA_RptHidden, IIf(value, modBridgeTraderHelper.XS_True, modBridgeTraderHelper.XS_False))
        End Set
    End Property

    Private ReadOnly Property IReport_Hidden() As Boolean Implements BridgeTraderInterfaces.IReport.Hidden
        Get
            Return modBridgeTraderHelper.ReadAttributeBoolean(Me.MeSiteTreeNode, _
                    modBridgeTraderHelper.XA_RptHidden, False)
        End Get
    End Property

    ''' <summary>
    ''' Empty when the attribute is absent, and appended to the query as ReportID as-is.
    ''' </summary>
    Private ReadOnly Property IReport_ID() As String Implements BridgeTraderInterfaces.IReport.ID
        Get
            Return modBridgeTraderHelper.GetAttributeValue(Me.MeSiteTreeNode, _
                        modBridgeTraderHelper.XA_RptID, "")
        End Get
    End Property

    Private ReadOnly Property IReport_Name() As String Implements BridgeTraderInterfaces.IReport.Name
        Get
            Return modBridgeTraderHelper.GetAttributeValue(Me.MeSiteTreeNode, _
                        modBridgeTraderHelper.XA_RptName, "")
        End Get
    End Property

    ''' <summary>
    ''' Serves both as the AppName value in the query and as the text compared to the X_Web name
    ''' when deciding whether to add the app target.
    ''' </summary>
    Private ReadOnly Property IReport_ServletTarget() As String Implements BridgeTraderInterfaces.IReport.ServletTarget
        Get
            Return modBridgeTraderHelper.GetAttributeValue(Me.MeSiteTreeNode, _
                    modBridgeTraderHelper.XA_RptServletTarget, "")
        End Get
    End Property

End Class
