Imports System.Reflection

''' <summary>
''' Shows the add-in's title, its version and copyright, both read from the add-in's assembly.
''' </summary>
Friend Class about

    ''' <summary>
    ''' Clears the flag that about_Load sets, so bAbout is True only while this form is open.
    ''' </summary>
    Private Sub about_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        bAbout = False
    End Sub

    Private Sub about_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim addin As [Assembly] = GetType(about).Assembly
        Dim copyright() As Object = addin.GetCustomAttributes(GetType(AssemblyCopyrightAttribute), False)

        bAbout = True
        Me.Text = lang.getText("about_caption")
        Me.lblTitel.Text = msgboxHeadline & " " & lang.getText("about_product")
        ' Version.ToString gives all four parts of the assembly version, for example 1.2.0.0.
        Me.lblVersion.Text = lang.getText("about_version") & " " & addin.GetName().Version.ToString()
        If copyright.Length > 0 Then Me.lblCopyright.Text = CType(copyright(0), AssemblyCopyrightAttribute).Copyright
        Me.OKButton.Text = lang.getText("txt_OK")
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

End Class
