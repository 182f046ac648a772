Namespace workspace

    ''' <summary>An Accounts, Account summary or Closed and cancelled positions window: the form and its place.</summary>
    Public Class PTWorkspaceWinAccountsGrid
        Inherits PTWorkspaceWindow
    End Class

End Namespace
