''' <summary>
''' Shows a message dialog whose caption comes from the shared msgboxHeadline and whose two labels
''' are filled through setText. The shared flag bMessageGE is set true when the form loads and
''' cleared when it closes, so it marks whether the dialog is open.
''' </summary>
Friend Class frmMessageGE

    Dim ret As Boolean

    Private Sub frmMessageGE_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        bMessageGE = False
    End Sub

    Private Sub frmMessageGE_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        bMessageGE = True
        initForm()

    End Sub

    Private Sub initForm()
        Me.Text = msgboxHeadline
        Me.OKButton.Text = lang.getText("txt_OK")
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
        ' Close already raises FormClosed, which clears the flag; this line repeats that.
        bMessageGE = False
        Return
    End Sub

    Private Sub LinkLabelGearEngineer_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelGearEngineer.LinkClicked
        Me.LinkLabelGearEngineer.LinkVisited = True
        System.Diagnostics.Process.Start("http://www.productsite.example")
    End Sub

    Public Sub setText(ByVal text1 As String, ByVal text2 As String)
        Me.lblFertigung.Text = text1
        Me.lblGE.Text = text2
    End Sub

End Class
