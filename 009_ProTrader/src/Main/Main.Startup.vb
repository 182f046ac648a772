Imports System.IO

Namespace Main

    Partial Public Module Main

        Public mainForm As Forms.PTFormMain
        ''' <summary>The trading server and the prices; logged in before the main window opens.</summary>
        Public ptApplication As Base.PTApplication

        ''' <summary>
        ''' The program's start: the configuration, the texts in its language and the user's
        ''' workspace (else the shipped one), the log-in (user and password from the command line,
        ''' else asked for), then the main window. Closing the main window saves the configuration
        ''' and the workspace, and logs off.
        ''' </summary>
        <STAThread>
        Public Sub Main(ByVal args As String())
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)
            config = ProTrader.config.PTConfiguration.Load()
            Strings = New ProTrader.Strings.PTStrings(ProTrader.config.PTConfiguration.SettingsFolder, config.parameters.language)
            workspace = ProTrader.workspace.PTWorkspace.Load(config.userWorkspaceFile, config.defaultStylesFile)
            ptApplication = New Base.PTApplication
            If Not LogIn(If(args.Length > 0, args(0), Nothing), If(args.Length > 1, args(1), Nothing)) Then Return
            ptApplication.priceAlertMger.Update(workspace.priceAlerts.items)
            AddHandler ptApplication.priceAlertMger.OnPriceAlert, AddressOf PriceAlertReached
            Try
                mainForm = New Forms.PTFormMain
                Application.Run(mainForm)
            Finally
                ptApplication.Logoff()
            End Try
        End Sub

        ''' <summary>
        ''' Logs in with the user and password given, asking for what is missing, while the
        ''' please-wait window shows the connection and the symbols' prices loading; a refusal is
        ''' shown with the server's message and the prompt comes again. False when the user gives up.
        ''' </summary>
        Private Function LogIn(ByVal user As String, ByVal password As String) As Boolean
            Do
                If String.IsNullOrEmpty(user) OrElse password Is Nothing Then
                    If Not Forms.PTFormLogin.Ask(user, password) Then Return False
                End If
                Dim refusal As String = Nothing
                Using wait As New Forms.PTFormPleaseWait
                    Dim progress As Base.PTApplication.OnPriceInitializationProgressEventHandler =
                        Sub(caption, increment)
                            wait.SetStatus(Forms.PTFormPleaseWait.PTFormPleaseWaitStatus.eStatusLoading)
                            wait.percentageOfCompletion = Math.Min(100, wait.percentageOfCompletion + increment)
                            Application.DoEvents()
                        End Sub
                    wait.Show()
                    wait.SetStatus(Forms.PTFormPleaseWait.PTFormPleaseWaitStatus.eStatusConnecting)
                    ' The log-in keeps this thread until it ends: the window is drawn first.
                    Application.DoEvents()
                    AddHandler ptApplication.OnPriceInitializationProgress, progress
                    Try
                        ptApplication.Login(user, password)
                    Catch ex As Exception
                        refusal = ex.Message
                    Finally
                        RemoveHandler ptApplication.OnPriceInitializationProgress, progress
                    End Try
                End Using
                If refusal Is Nothing Then Return True
                MessageBox.Show(refusal, Strings.GetValue("title.login"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                password = Nothing
            Loop
        End Function

        ''' <summary>An alert's price was reached (on the price's thread): its notification is shown on the main window's.</summary>
        Private Sub PriceAlertReached(ByVal alert As Base.PTPriceAlert)
            If mainForm IsNot Nothing AndAlso mainForm.IsHandleCreated Then mainForm.BeginInvoke(New Action(Of Base.PTPriceAlert)(AddressOf ShowAlertNotification), alert)
        End Sub

        ''' <summary>
        ''' The notification of the alert, over the main window. Once it closes, the alert manager
        ''' watches the workspace's alerts again: reset, the alert may be announced again; dismissed,
        ''' it is gone.
        ''' </summary>
        Friend Sub ShowAlertNotification(ByVal alert As Base.PTPriceAlert)
            Dim popup As New Forms.PTFormAlertNotification(False, False) With {.alert = alert}
            AddHandler popup.FormClosed, Sub()
                                             If popup.result = Forms.PTFormAlertNotification.PTAlertNotificationResult.reset Then alert.popupShown = False
                                             ptApplication.priceAlertMger.Update(workspace.priceAlerts.items)
                                         End Sub
            popup.ShowNonModalOnTop()
        End Sub

        ''' <summary>What the user's tickets from the option map open for: an option buy (both sides where the user's defaults enable them).</summary>
        Public Function GetUserOperationType() As Models.PTOrderOperationType
            Return Models.PTOrderOperationType.buyCall
        End Function

        ''' <summary>The window style's button colour, font and text colour on a button.</summary>
        Public Sub ApplySimpleButtonStyle(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal style As workspace.PTWindowStyle)
            button.Appearance.BackColor = style.buttonBackColor.ToColor
            button.Appearance.Font = style.font.ToFont
            button.Appearance.ForeColor = style.font.foreColor.ToColor
        End Sub

        Private ReadOnly mLanguageService As New Strings.PTLanguageService

        ''' <summary>The program's texts and language, for the FX tools.</summary>
        Public Function GetLanguageService() As EvtaTro.Tools.Common.Services.Language.ILanguageService
            Return mLanguageService
        End Function

        ''' <summary>Whether the file lies in the folder itself, not in one below it.</summary>
        Public Function FileContainedInFolder(ByVal file As String, ByVal folder As String) As Boolean
            If String.IsNullOrEmpty(file) OrElse String.IsNullOrEmpty(folder) Then Return False
            Dim fileFolder As String = Path.GetDirectoryName(Path.GetFullPath(file))
            Dim fullFolder As String = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
            Return String.Equals(fileFolder.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar), fullFolder, StringComparison.OrdinalIgnoreCase)
        End Function

    End Module

End Namespace
