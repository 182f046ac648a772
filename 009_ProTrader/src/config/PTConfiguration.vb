Imports System.ComponentModel
Imports System.IO
Imports System.Xml.Serialization

Namespace config

    ''' <summary>
    ''' The user's configuration: language, workspace templates and icons, and the trading
    ''' settings of each account. The program ships a default copy in its Settings folder; the
    ''' user's copy is kept in the data folder.
    ''' </summary>
    <XmlRoot("PTConfiguration")>
    Public Class PTConfiguration

        Public Const FileName As String = "PTConfiguration.xml"
        Public Const WorkspaceFileName As String = "PTWorkspace.xml"
        ''' <summary>The namespace of the Accounts element, where 003's PositionService also writes.</summary>
        Public Const SettingsNamespace As String = "http://www.settings-ns.example"

        Public Shared ReadOnly Property ProgramFolder As String = AppDomain.CurrentDomain.BaseDirectory
        Public Shared ReadOnly Property SettingsFolder As String = Path.Combine(ProgramFolder, "Settings")
        ''' <summary>Where the user's copies of the configuration and workspace are kept.</summary>
        Public Shared Property DataFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ProTrader")

        Public parameters As New PTParameters
        Public workspaceTemplates As New PTWorkspaceTemplates
        Public blankWorkspaceIcon As String = "workspace_blank.png"
        Public generalWorkspaceIcon As String = "workspace_general.png"
        Public dealerWorkspaceIcon As String = "workspace_dealer.png"
        Public optionQuoteRepeatButtonIcon As String = "option_quote_repeat.png"
        Public accountWorkspaces As New PTAccountWorkspacesList

        ''' <summary>The shipped workspace with the default styles; 003's StyleService reads it too.</summary>
        <XmlIgnore>
        Public ReadOnly Property defaultStylesFile As String
            Get
                Return Path.Combine(SettingsFolder, WorkspaceFileName)
            End Get
        End Property

        <XmlIgnore>
        Public ReadOnly Property userWorkspaceFile As String
            Get
                Return Path.Combine(DataFolder, WorkspaceFileName)
            End Get
        End Property

        <XmlIgnore>
        Public ReadOnly Property soundsFolder As String
            Get
                Return Path.Combine(ProgramFolder, "Sounds")
            End Get
        End Property

        ''' <summary>The full name of an image of the Images folder; with onlyIfExists, "" when there is no such file.</summary>
        Public Function imageFileName(ByVal name As String, ByVal onlyIfExists As Boolean) As String
            Dim file As String = Path.Combine(ProgramFolder, "Images", name)
            If onlyIfExists AndAlso Not IO.File.Exists(file) Then Return String.Empty
            Return file
        End Function

        ''' <summary>The settings of the user's account, made with the defaults on first use.</summary>
        Public Function GetAccountInfo(ByVal user As Base.PTUser) As PTAccountWorkspaces
            Dim accountNumber As String = If(user Is Nothing, String.Empty, user.ID)
            Dim account As PTAccountWorkspaces = accountWorkspaces.accounts.Find(Function(a) a.accountNumber = accountNumber)
            If account Is Nothing Then
                account = New PTAccountWorkspaces With {.accountNumber = accountNumber}
                accountWorkspaces.accounts.Add(account)
            End If
            Return account
        End Function

        ''' <summary>
        ''' The user's copy from the data folder; when it is missing or unreadable, the copy shipped
        ''' with the program; when that fails too, the built-in defaults.
        ''' </summary>
        Public Shared Function Load() As PTConfiguration
            For Each file As String In {Path.Combine(DataFolder, FileName), Path.Combine(SettingsFolder, FileName)}
                Try
                    If IO.File.Exists(file) Then
                        Using reader As New StreamReader(file)
                            Return CType(New XmlSerializer(GetType(PTConfiguration), workspace.PTWorkspaceWindow.WindowTypes()).Deserialize(reader), PTConfiguration)
                        End Using
                    End If
                Catch ex As InvalidOperationException
                    ' An unreadable file is passed over for the next one.
                End Try
            Next
            Return New PTConfiguration
        End Function

        ''' <summary>Writes the user's copy into the data folder.</summary>
        Public Sub Save()
            Directory.CreateDirectory(DataFolder)
            Dim serializer As New XmlSerializer(GetType(PTConfiguration), workspace.PTWorkspaceWindow.WindowTypes())
            Using writer As New StreamWriter(Path.Combine(DataFolder, FileName))
                serializer.Serialize(writer, Me)
            End Using
        End Sub

        Public Class PTParameters
            Public language As String = Strings.PTStrings.DefaultLanguage
        End Class

        Public Class PTWorkspaceTemplates
            Public general As New List(Of workspace.PTWorkspaceTemplate)
            Public dealer As New List(Of workspace.PTWorkspaceTemplate)
        End Class

        Public Class PTAccountWorkspacesList
            <XmlArray("Accounts", [Namespace]:=SettingsNamespace), XmlArrayItem("account")>
            Public accounts As New List(Of PTAccountWorkspaces)
        End Class

        ''' <summary>The settings kept for one account.</summary>
        Public Class PTAccountWorkspaces
            Public accountNumber As String
            Public tradingDefaults As New PTTradingDefaults

            Private mTradingProperties As PTTradingProperties

            ''' <summary>The order size and mode of tradingDefaults, announcing each change.</summary>
            <XmlIgnore>
            Public ReadOnly Property TradingProperties As PTTradingProperties
                Get
                    If mTradingProperties Is Nothing OrElse mTradingProperties.defaults IsNot tradingDefaults Then
                        mTradingProperties = New PTTradingProperties(tradingDefaults)
                    End If
                    Return mTradingProperties
                End Get
            End Property
        End Class

        Public Class PTTradingDefaults
            ''' <summary>Ten presets of the lot size controls; Nothing keeps the factory presets.</summary>
            Public lotsSizePresets As List(Of UInteger)
            Public lotSizeIncrement As UInteger = 1
            Public orderSize As Integer = 1
            Public orderMode As Models.OrderMode = Models.OrderMode.Interactive
            Public buyAndSellEnabled As Boolean
            ''' <summary>Pips between a stop or limit and the market.</summary>
            Public stopLimitGap As Integer = 10
        End Class

        Public Class PTTradingProperties
            Implements INotifyPropertyChanged

            Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

            Friend ReadOnly defaults As PTTradingDefaults

            Public Sub New(ByVal tradingDefaults As PTTradingDefaults)
                defaults = tradingDefaults
            End Sub

            Public Property orderMode As Models.OrderMode
                Get
                    Return defaults.orderMode
                End Get
                Set(value As Models.OrderMode)
                    If defaults.orderMode = value Then Return
                    defaults.orderMode = value
                    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("orderMode"))
                End Set
            End Property

            Public Property orderSize As Integer
                Get
                    Return defaults.orderSize
                End Get
                Set(value As Integer)
                    If defaults.orderSize = value Then Return
                    defaults.orderSize = value
                    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("orderSize"))
                End Set
            End Property
        End Class

    End Class

End Namespace
