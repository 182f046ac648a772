Namespace Forms

    ''' <summary>The start's prompt for the user and password of the trading server.</summary>
    Public Class PTFormLogin
        Inherits Form

        Private ReadOnly mUser As New TextBox With {.Location = New Point(100, 12), .Width = 180}
        Private ReadOnly mPassword As New TextBox With {.Location = New Point(100, 40), .Width = 180, .UseSystemPasswordChar = True}

        Public Sub New()
            Text = Main.Main.Strings.GetValue("title.login")
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterScreen
            MaximizeBox = False
            MinimizeBox = False
            ClientSize = New Size(296, 104)
            Dim ok As New Button With {.Text = Main.Main.Strings.GetValue("button.ok"), .Location = New Point(124, 70), .DialogResult = DialogResult.OK}
            Dim cancel As New Button With {.Text = Main.Main.Strings.GetValue("button.cancel"), .Location = New Point(205, 70), .DialogResult = DialogResult.Cancel}
            Controls.AddRange(New Control() {
                New Label With {.Text = Main.Main.Strings.GetValue("label.user"), .Location = New Point(12, 15), .AutoSize = True}, mUser,
                New Label With {.Text = Main.Main.Strings.GetValue("label.password"), .Location = New Point(12, 43), .AutoSize = True}, mPassword,
                ok, cancel})
            AcceptButton = ok
            CancelButton = cancel
        End Sub

        ''' <summary>Asks for both, the user filled in as given; False when cancelled.</summary>
        Public Shared Function Ask(ByRef user As String, ByRef password As String) As Boolean
            Using prompt As New PTFormLogin
                prompt.mUser.Text = user
                If Not String.IsNullOrEmpty(user) Then prompt.ActiveControl = prompt.mPassword
                If prompt.ShowDialog() <> DialogResult.OK Then Return False
                user = prompt.mUser.Text
                password = prompt.mPassword.Text
                Return True
            End Using
        End Function

    End Class

End Namespace
