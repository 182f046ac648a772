Imports System.IO

Namespace Main

    Partial Public Module Main

        Public mainForm As Forms.PTFormMain

        ''' <summary>
        ''' The program's start: the configuration, the texts in its language and the user's
        ''' workspace (else the shipped one), then the main window. Closing the main window saves
        ''' the configuration and the workspace.
        ''' </summary>
        <STAThread>
        Public Sub Main()
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)
            config = ProTrader.config.PTConfiguration.Load()
            Strings = New ProTrader.Strings.PTStrings(ProTrader.config.PTConfiguration.SettingsFolder, config.parameters.language)
            workspace = ProTrader.workspace.PTWorkspace.Load(config.userWorkspaceFile, config.defaultStylesFile)
            mainForm = New Forms.PTFormMain
            Application.Run(mainForm)
        End Sub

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
