''' <summary>
''' Options of the add-in: decimal places of the production-data tables (nodecimalplaces), the
''' limit of the teeth a gear is built with (useToothCount, toothCount: toothCount + 1 teeth) and
''' the connection type (connectionType). OK applies them for this session.
''' </summary>
Friend Class frmOptions

    Private Sub frmOptions_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        bOptions = False
    End Sub

    Private Sub frmOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        bOptions = True
        Me.Text = lang.getText("opt_caption")
        Me.lblNachkommastellen.Text = lang.getText("opt_decimalplaces")
        Me.chkZaehnezahl.Text = lang.getText("opt_usetoothcount")
        Me.lblZaehnezahl.Text = lang.getText("opt_toothcount")
        Me.lblVerbindungsart.Text = lang.getText("opt_connectiontype")
        Me.cmbVerbindungsart.Items.Clear()
        Me.cmbVerbindungsart.Items.Add(lang.getText("opt_connectiontype_0"))
        Me.cmbVerbindungsart.Items.Add(lang.getText("opt_connectiontype_1"))
        Me.OKButton.Text = lang.getText("txt_OK")
        Me.CancelButton_.Text = lang.getText("txt_Cancel")

        ' Values outside the controls' ranges are shown at the nearest limit.
        Me.nudNachkommastellen.Value = Math.Min(Math.Max(nodecimalplaces, Me.nudNachkommastellen.Minimum), Me.nudNachkommastellen.Maximum)
        Me.chkZaehnezahl.Checked = useToothCount
        Me.nudZaehnezahl.Value = Math.Min(Math.Max(toothCount, Me.nudZaehnezahl.Minimum), Me.nudZaehnezahl.Maximum)
        Me.nudZaehnezahl.Enabled = useToothCount
        Me.cmbVerbindungsart.SelectedIndex = Math.Min(Math.Max(connectionType, 0), Me.cmbVerbindungsart.Items.Count - 1)
    End Sub

    Private Sub chkZaehnezahl_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkZaehnezahl.CheckedChanged
        Me.nudZaehnezahl.Enabled = Me.chkZaehnezahl.Checked
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        nodecimalplaces = CInt(Me.nudNachkommastellen.Value)
        useToothCount = Me.chkZaehnezahl.Checked
        toothCount = CInt(Me.nudZaehnezahl.Value)
        connectionType = Me.cmbVerbindungsart.SelectedIndex
        Me.Close()
    End Sub

    Private Sub CancelButton__Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton_.Click
        Me.Close()
    End Sub

End Class
