''' <summary>
''' The account (user name and password) for the calculation service. OK keeps it in the shared
''' fields for this session; OpenModul hands it to the modules that need a login. Nothing is
''' written to disk.
''' </summary>
Friend Class Userdata

    Friend Shared userName As String = ""
    Friend Shared password As String = ""

    Private Sub Userdata_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        bUserdata = False
    End Sub

    Private Sub Userdata_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        bUserdata = True
        Me.Text = lang.getText("user_caption")
        Me.lblHinweis.Text = lang.getText("user_hint")
        Me.lblUser.Text = lang.getText("user_name")
        Me.lblPassword.Text = lang.getText("user_password")
        Me.OKButton.Text = lang.getText("txt_OK")
        Me.CancelButton_.Text = lang.getText("txt_Cancel")
        Me.txtUser.Text = userName
        Me.txtPassword.Text = password
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        userName = Me.txtUser.Text.Trim()
        password = Me.txtPassword.Text
        Me.Close()
    End Sub

    Private Sub CancelButton__Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton_.Click
        Me.Close()
    End Sub

End Class
