' Uses the option quotes window state unchanged and adds nothing to it.
Option Explicit On
Option Strict On

Namespace workspace
Public Class PTWorkspaceWinHistoricalOptionQuotes
    Inherits PTWorkspaceWinOptionQuotes

End Class
End Namespace
