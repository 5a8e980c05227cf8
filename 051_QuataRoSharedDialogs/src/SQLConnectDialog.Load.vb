Partial Class SQLConnectDialog

    ''' <summary>
    ''' Shows ConnectionInfo in the fields: server, authentication (item 0 is integrated security),
    ''' login, password and database, then enables the UI as the options ask.
    ''' </summary>
    Private Sub SQLConnectDialog_Load(ByVal sender As Object, ByVal e As EventArgs)
        cmbSQLServer.Text = ConnectionInfo.DataSource
        cmbAuthentication.SelectedIndex = If(ConnectionInfo.IntegratedSecurity, 0, 1)
        txtLogin.Text = ConnectionInfo.UserID
        txtPassword.Text = ConnectionInfo.Password
        cmbDatabaseName.Text = ConnectionInfo.InitialCatalog
        chkSavePassword.Checked = RememberPassword
        chkSavePassword.Visible = Not NoRememberPassword
        EnableUI(True, String.Empty)
    End Sub

End Class
