' Builds the COM-visible trader object that a host creates with a prices calendar. The constructor
' sets up the calendar, timeouts, remoting client and defaults, and most read-only settings are
' then read on demand from the resource XML document, each with its own fallback value. The client
' ID is derived once from the system drive, through kernel32 on Windows or from the root file
' system size under Mono, and is cached until InitDefaults clears it. Several trading permissions
' combine an XML flag with the trader or person type. Any such Boolean getter that ends without a
' Return yields False. The connector defaults to the object itself and can be replaced through
' BTConnector or sBTC.
Imports BridgeTraderInterfaces
Imports ElsymLogger
Imports FxBPricesInterfaces
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Xml

<ProgId("BTLNET.CBridgeTrader")>
Partial Public Class CBridgeTrader
    Implements System.IDisposable, BridgeTraderInterfaces.IBridgeTrader, IBTConnector

    ''' <summary>
    ''' The default locale's language part; InitDefaults builds the default locale from the same
    ''' literal values.
    ''' </summary>
    Private Const DEFAULT_LANGUAGE As String = "en"
    Private Const DEFAULT_LOCALE As String = "US"

    Private mxmlCurrentSystem As XmlDocument
    Private msAppPrefix As String
    Private msAppName As String
    Private msVersion As String
    Private mnDefaultInterval As Integer
    Private mbLoadedSuccessfully As Boolean
    Private mReportCats As IReportCategoryCollection
    Private nTimeoutMilliSec As Integer
    Private msMinimumServerVersion As String
    Private msExeVersion As String
    Private mColLocales() As IBridgeTraderLocale
    Private mDefaultLocale As IBridgeTraderLocale

    Private WithEvents m_btRemote As BTRemotingClient
    Private m_accounts As BridgeTraderInterfaces.IBTAccounts
    Private m_btConnector As IBTConnector
    Private mbOnline As Boolean

    Private mFXBStats As CFXBStats
    Private msApplicationName As String
    Private mcFXCalendar As FxBPricesInterfaces.IFXCalendar
    Public _asisms As Boolean
    Friend ServerCalendarVersion As System.Version
    ''' <summary>
    ''' Upper bound for private messages, kept as a constant on the class.
    ''' </summary>
    Private Const mnMaxPrivateMessages As Integer = 1024
    ''' <summary>
    ''' Both dictionaries are keyed by Guid and are created empty once in the constructor;
    ''' InitDefaults does not reset them.
    ''' </summary>
    Private mOrderEvents As Dictionary(Of Guid, System.Threading.AutoResetEvent)
    Private mPendingOrders As Dictionary(Of Guid, BridgeTraderInterfaces.IOrders)

    ''' <summary>
    ''' Declared as a Sub, so the Win32 success flag is discarded. If the call fails, the ByRef
    ''' serial keeps the 0 it was passed.
    ''' </summary>
    <DllImport("kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Sub GetVolumeInformation(ByVal lpRootPathName As String, ByVal lpVolumeNameBuffer As StringBuilder, ByVal nVolumeNameSize As Integer, ByRef lpVolumeSerialNumber As Integer, ByRef lpMaximumComponentLength As UInteger, ByRef lpFileSystemFlags As UInteger, ByVal lpFileSystemNameBuffer As StringBuilder, ByVal nFileSystemNameSize As Integer)
    End Sub

    ''' <summary>
    ''' Only lpTotalNumberOfBytes is read by getGetFreeSpaceNumber; the other two outputs fill
    ''' required ByRef slots.
    ''' </summary>
    <DllImport("kernel32.dll")> _
    Private Shared Function GetDiskFreeSpaceEx(ByVal lpRootPathName As String, ByRef lpFreeBytesAvailable As ULong, ByRef lpTotalNumberOfBytes As ULong, ByRef lpTotalNumberOfFreeBytes As ULong) As Boolean
    End Function

    ''' <summary>
    ''' The calendar is stored before getPricesCalendar runs, because that first call needs it.
    ''' </summary>
    Public Sub New(ByRef fxCalendar As FxBPricesInterfaces.IFXCalendar)

        ' The object acts as its own connector until BTConnector or sBTC replaces it.
        m_btConnector = Me
        mbOnline = False
        _asisms = False

        mOrderEvents = New Dictionary(Of Guid, System.Threading.AutoResetEvent)
        mPendingOrders = New Dictionary(Of Guid, BridgeTraderInterfaces.IOrders)

        ' The default interval is 60000 ms, one minute. The request timeout is 600000 ms, ten
        ' minutes.
        mnDefaultInterval = 60000
        nTimeoutMilliSec = 600000
        ' Reports wait as long as the other requests until the host sets their own timeout.
        _timeoutReports = nTimeoutMilliSec
        msMinimumServerVersion = MINIMUMSERVERVERSION
        mcFXCalendar = fxCalendar
        getPricesCalendar()

        ' The concrete cast throws InvalidCastException unless the calendar is a
        ' FxBPrices.CFXCalendar. Once subscribed, every DaysReloaded event re-runs
        ' getPricesCalendar, so the cached prices calendar follows reloads.
        AddHandler CType(Calendar, FxBPrices.CFXCalendar).FXDays.DaysReloaded, AddressOf getPricesCalendar
        ' The remoting client receives Me. It is created after the calendar is loaded, so the
        ' calendar is in place before the client exists.
        m_btRemote = New BTRemotingClient(Me)

        ' Passing True also creates the statistics object. This happens last so CFXBStats receives
        ' an object whose defaults are already set.
        InitDefaults(True)

    End Sub

    ''' <summary>
    ''' Resets identity strings and cached values to empty. Blank or Nothing values make ClientID
    ''' and ExeVersion recompute on their next read. Settings backed by the resource document read
    ''' from Nothing until it is loaded again.
    ''' </summary>
    Private Sub InitDefaults(ByVal bCreateStats As Boolean)
        Dim cLocale As BridgeTraderInterfaces.IBridgeTraderLocale
        msAppPrefix = ""
        msAppName = ""
        msVersion = ""
        msExeVersion = ""
        msClientId = ""
        msApplicationName = ""
        msUIVersion = Nothing
        m_resourceXMLDoc = Nothing
        mxmlCurrentSystem = Nothing
        mReportCats = New CReportCatCol
        cLocale = New CLocale()
        cLocale.Country = "US"
        cLocale.Language = "en"
        ' The locale list always restarts with exactly one entry, en-US, and that same instance
        ' becomes the default locale.
        ReDim Me.mColLocales(0)
        Me.mColLocales(0) = cLocale
        mDefaultLocale = cLocale
        ' With False, the existing statistics object is kept rather than replaced.
        If bCreateStats Then
            mFXBStats = New CFXBStats(Me)
        End If
    End Sub

    Friend Property BTConnector As IBTConnector
        Get
            Return m_btConnector
        End Get
        Set(ByVal value As IBTConnector)
            m_btConnector = value
        End Set
    End Property

    ''' <summary>
    ''' Does the same as the BTConnector setter but is Public; the argument is ByRef, yet only its
    ''' value is stored.
    ''' </summary>
    Public Sub sBTC(ByRef btConn As IBTConnector)
        m_btConnector = btConn
    End Sub

    ''' <summary>
    ''' Replaces the collection instead of clearing it, so code still holding the old collection
    ''' keeps its entries.
    ''' </summary>
    Private Sub ResetReportCategories()
        mReportCats = New CReportCatCol
    End Sub

    Private ReadOnly Property AppPrefix() As String Implements BridgeTraderInterfaces.IBridgeTrader.AppPrefix
        Get
            Return msAppPrefix
        End Get
    End Property

#Region "get client ID"
    Private msClientId As String
    Public ReadOnly Property ClientID() As String
        Get
            ' Returns the cached ID only when it is non-empty. Length is converted to Boolean, so
            ' 0 is False. The empty string set by InitDefaults therefore triggers a recomputation.
            If Me.msClientId IsNot Nothing Then
                If Me.msClientId.Length Then Return Me.msClientId
            End If

            Dim num As Integer = 0I
            Dim nSerialNum As ULong = 0I

            Try
                ' The two branches produce the same "serial/size" shape, so IDs from either
                ' platform are compared as plain strings.
                If Environment.OSVersion.Platform = PlatformID.Unix Then
                    ' Under Mono there is no kernel32 and no system drive letter: the root file
                    ' system's total size stands for the drive's, and the volume serial, which .NET
                    ' cannot read, stays 0 as for a drive the call cannot read.
                    nSerialNum = CULng(New IO.DriveInfo("/").TotalSize)
                Else
                ' Get system drive volume serial number
                num = GetVolumeSerialNumber(System.Environment.SystemDirectory.Substring(0, 1))

                ' Get total size of the system drive
                nSerialNum = getGetFreeSpaceNumber(System.Environment.SystemDirectory.Substring(0, 1))
                End If

                ' Construct client ID
                Me.msClientId = num.ToString & "/" & nSerialNum.ToString

            Catch ex As Exception
                ' The wrapped message carries whatever num and nSerialNum held when the failure
                ' happened, which helps show which step failed.
                Throw New Exception("Failed to get a unique client ID (" & num & "/" & nSerialNum & ")", ex)
            End Try

            Return msClientId
        End Get
    End Property

    ''' <summary>
    ''' Reads the volume serial of a drive letter such as "C"; the letter is turned into the root
    ''' path "C:\". The 300-character buffers receive the volume and file system names, which are
    ''' then discarded.
    ''' </summary>
    Private Function GetVolumeSerialNumber(ByVal Drive As String) As Integer
        Dim VolumeName As StringBuilder
        VolumeName = New StringBuilder(300)
        Dim VolumeSerialNumber As Integer
        Dim MaxComponentLength As UInteger
        Dim FileSystemFlags As UInteger
        Dim FileSystemNameBuffer As StringBuilder
        FileSystemNameBuffer = New StringBuilder(300)
        ' Get volume details
        GetVolumeInformation((Drive & ":\"), VolumeName, VolumeName.Capacity, VolumeSerialNumber, MaxComponentLength, FileSystemFlags, FileSystemNameBuffer, FileSystemNameBuffer.Capacity)
        Return VolumeSerialNumber
    End Function

    ''' <summary>
    ''' Despite its name, returns the total size of the drive, not its free space. For example, a
    ''' 500107862016-byte drive with serial 12345 gives the client ID "12345/500107862016". If the
    ''' call fails, the result is 0.
    ''' </summary>
    Private Function getGetFreeSpaceNumber(ByVal drive As String) As ULong
        Dim myfreebytes, totalbytes, totalfreebytes As ULong
        GetDiskFreeSpaceEx((drive + ":\"), myfreebytes, totalbytes, totalfreebytes)
        Return totalbytes
    End Function

#End Region

#Region "app"
    ''' <summary>
    ''' GetEntryAssembly returns Nothing when the process was not started from a managed executable,
    ''' as when loaded through COM. In that case this library's own assembly is used.
    ''' </summary>
    Private Function GetAppAssembly() As Reflection.Assembly
        Dim sAssName As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
        If sAssName Is Nothing Then sAssName = Reflection.Assembly.GetExecutingAssembly()
        Return sAssName
    End Function
    ''' <summary>
    ''' Builds the per-user application data folder named after the assembly file without its
    ''' extension, ending with a separator. For example, App.exe gives ApplicationData\App\. Returns
    ''' "" only if no assembly is found.
    ''' </summary>
    Friend Function GetAppDataPath() As String
        Dim sAssName As Reflection.Assembly

        Dim sAppDataPath As String = ""
        sAssName = GetAppAssembly()
        If Not sAssName Is Nothing Then
            sAppDataPath = String.Concat(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), IO.Path.DirectorySeparatorChar, System.IO.Path.GetFileNameWithoutExtension(sAssName.CodeBase), IO.Path.DirectorySeparatorChar)
        End If
        Return sAppDataPath
    End Function

    Private msUIVersion As System.Version
    Public ReadOnly Property ExeVersion() As System.Version
        Get
            ' Cached after the first read; InitDefaults sets it back to Nothing so it is read
            ' again.
            If msUIVersion Is Nothing Then
                msUIVersion = GetAppAssembly.GetName.Version
            End If

            Return msUIVersion
        End Get
    End Property
    Public ReadOnly Property AppName() As String
        Get
            Return msAppName
        End Get
    End Property
#End Region


    Private ReadOnly Property BaseCurrency() As String Implements BridgeTraderInterfaces.IBridgeTrader.BaseCurrency
        Get
            ' This setting and the others below are read from the resource document on every
            ' access rather than cached.
            Return GetNodeText(m_resourceXMLDoc, gstrBASECURRENCY)
        End Get
    End Property

    Private ReadOnly Property CanViewPremiumCharts() As Boolean _
        Implements BridgeTraderInterfaces.IBridgeTrader.CanViewPremiumCharts
        Get
            ' Len returns 0 for both Nothing and "", so a missing or empty download URL means no
            ' premium charts.
            If Len(PremiumChartsDownloadURL) > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

#Region " typing "
    Private ReadOnly Property GroupNumber() As Integer Implements IBridgeTrader.GroupNumber
        Get
            ' A missing group number reads as 0.
            Return GetNodeInteger(m_resourceXMLDoc, gstrGROUPNUMBER, 0)
        End Get
    End Property


    Private ReadOnly Property CanGroupTrade() As Boolean Implements IBridgeTrader.CanGroupTrade
        Get
            Return GetNodeBoolean(m_resourceXMLDoc, gstrCANGROUPTRADE, False)
        End Get
    End Property



    Private ReadOnly Property CanOverrideCommission() As Boolean Implements IBridgeTrader.CanOverrideCommission
        Get
            Return GetNodeBoolean(m_resourceXMLDoc, gstrCANOVERRIDECOMMISSION, False)
        End Get
    End Property

    Private ReadOnly Property CanTradeCash() As Boolean Implements IBridgeTrader.CanTradeCash
        Get
            ' Cash trading needs both the XML flag and the administrative trader type; every other
            ' combination returns False.
            If GetNodeBoolean(m_resourceXMLDoc, gstrCAN_TRADE_CASH, False) Then
                If Me.TraderType = BridgeTraderInterfaces.BridgeTraderTraderTypes.beTraderTypeAdministrative Then
                    Return True
                End If
            End If

        End Get
    End Property

    Private ReadOnly Property CanTradeForOthers() As Boolean Implements IBridgeTrader.CanTradeForOthers
        Get
            ' When the flag is set, only market makers are refused. When the flag is off, the
            ' getter ends without a Return and yields False.
            If GetNodeBoolean(m_resourceXMLDoc, gstrCANTRADEFOROTHERS, False) Then
                If Me.PersonType = BridgeTraderInterfaces.BridgeTraderPersonTypes.ptMarketMaker Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The flag "Y" maps to beTraderTypeNone. Any other value, including "" or Nothing, maps to
    ''' beTraderTypeAdministrative. The result is returned as the enum's Integer value.
    ''' </summary>
    Friend Function TraderTypeFromFlag(ByVal sFlag As String) As Integer
        If sFlag = "Y" Then
            Return BridgeTraderInterfaces.BridgeTraderTraderTypes.beTraderTypeNone
        Else
            Return BridgeTraderInterfaces.BridgeTraderTraderTypes.beTraderTypeAdministrative
        End If

    End Function
    Private ReadOnly Property CanTradeOptions() As Boolean Implements IBridgeTrader.CanTradeOptions
        Get
            ' Follows the same rule as CanTradeCash: the XML flag plus the administrative trader
            ' type, otherwise False.
            If GetNodeBoolean(m_resourceXMLDoc, gstrCAN_TRADE_OPTIONS, False) Then
                If Me.TraderType = BridgeTraderInterfaces.BridgeTraderTraderTypes.beTraderTypeAdministrative Then
                    Return True
                End If
            End If
        End Get
    End Property

    Private ReadOnly Property CashRoundingLength() As Integer Implements IBridgeTrader.CashRoundingLength
        Get
            Return GetNodeInteger(m_resourceXMLDoc, gstrCASH_ROUNDING_LENGTH, 0)
        End Get
    End Property

    Private ReadOnly Property CompanyID() As Integer Implements IBridgeTrader.CompanyID
        Get
            ' Passes -99 rather than the 0 used by the other integer settings.
            Return GetNodeInteger(m_resourceXMLDoc, gstrCOMPANYID, -99)
        End Get
    End Property

    Private ReadOnly Property CurrentLocale() As IBridgeTraderLocale Implements IBridgeTrader.CurrentLocale
        Get
            'locale is used to internationalize text and pass back value
            'to the order object (it translates the value back to english
            'when returning the XML request to be sent to the server
            Return mDefaultLocale
        End Get
    End Property

    Private ReadOnly Property DisableOpenSellOptions() As Boolean Implements IBridgeTrader.DisableOpenSellOptions
        Get
            Return GetNodeBoolean(m_resourceXMLDoc, gstrDISABLE_OPEN_SELL_OPTIONS, False)
        End Get
    End Property

    Private ReadOnly Property IsDealer() As Boolean Implements IBridgeTrader.IsDealer
        Get
            Return GetNodeBoolean(m_resourceXMLDoc, gstrISDEALER, False)
        End Get
    End Property


    Public ReadOnly Property IsDemo As Boolean Implements BridgeTraderInterfaces.IBridgeTrader.IsDemo
        Get
            Return GetNodeBoolean(m_resourceXMLDoc, gstrISDEMO, False)
        End Get
    End Property

    Private ReadOnly Property MarginPercentMaintenance() As Double Implements IBridgeTrader.MarginPercentMaintenance
        Get
            Return GetNodeDouble(m_resourceXMLDoc, gstrMARGINPERCENTMAINTENANCE, 0)
        End Get
    End Property

    Private ReadOnly Property MarginPercentMinimum() As Double Implements IBridgeTrader.MarginPercentMinimum
        Get
            Return GetNodeDouble(m_resourceXMLDoc, gstrMARGINPERCENTMINIMUM, 0)
        End Get
    End Property

    Private ReadOnly Property MaxCommission() As Double Implements IBridgeTrader.MaxCommission
        Get
            Return GetNodeDouble(m_resourceXMLDoc, gstrMAXCOMMISSION, 0)
        End Get
    End Property

    Private ReadOnly Property MaxOrderQuantity() As Integer Implements IBridgeTrader.MaxOrderQuantity
        Get
            Return GetNodeInteger(m_resourceXMLDoc, gstrMAXORDERQUANTITY, 0)
        End Get
    End Property

    ''' <summary>
    ''' Starts as MINIMUMSERVERVERSION from the constructor, and a caller may overwrite it through
    ''' the interface.
    ''' </summary>
    Private Property MinimumServerVersion() As String Implements IBridgeTrader.MinimumServerVersion
        Get
            Return msMinimumServerVersion
        End Get
        Set(ByVal Value As String)
            msMinimumServerVersion = Value
        End Set
    End Property

    Private ReadOnly Property OfficeNumber() As String Implements IBridgeTrader.OfficeNumber
        Get
            Return GetNodeText(m_resourceXMLDoc, gstrOFFICE)
        End Get
    End Property

    Private ReadOnly Property PersonLevel() As Integer Implements IBridgeTrader.PersonLevel
        Get
            Return GetNodeInteger(m_resourceXMLDoc, gstrPERSONLEVEL, 0)
        End Get
    End Property

    Private ReadOnly Property PersonType() As BridgeTraderInterfaces.BridgeTraderPersonTypes Implements IBridgeTrader.PersonType
        Get
            ' The stored integer is converted implicitly to the person type enum, so 0 maps to
            ' that enum's zero member.
            Return GetNodeInteger(m_resourceXMLDoc, gstrPERSONTYPE, 0)
        End Get
    End Property

    Private ReadOnly Property PremiumChartsDownloadURL() As String Implements IBridgeTrader.PremiumChartsDownloadURL
        Get
            Return GetNodeText(m_resourceXMLDoc, gstrPREMIUMCHARTS_DOWNLOAD_URL)
        End Get
    End Property

    Private ReadOnly Property PremiumChartsLogin() As String Implements IBridgeTrader.PremiumChartsLogin
        Get
            Return GetNodeText(m_resourceXMLDoc, gstrPREMIUMCHARTS_LOGON)
        End Get
    End Property

    Private ReadOnly Property PremiumChartsPassword() As String Implements IBridgeTrader.PremiumChartsPassword
        Get
            ' Returned as it is stored in the resource document, with no processing here.
            Return GetNodeText(m_resourceXMLDoc, gstrPREMIUMCHARTS_PASSWORD)
        End Get
    End Property

    Private ReadOnly Property ChatURL() As String Implements IBridgeTrader.ChatURL
        Get
            ' Read on each access like the other text settings, so it reflects the document loaded
            ' at that moment.
            Return GetNodeText(m_resourceXMLDoc, gstrCHAT_URL)
        End Get
    End Property


End Class
