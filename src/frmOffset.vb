''' <summary>
''' Asks for the cutter run-out at the start and at the end of the teeth. Radius and lengths are
''' entered in mm and stored in metres in SW.fraeserRadius, auslauf1, auslauf2, auslaufAnfang and
''' auslaufEnde. OK sets abbruch = False; Cancel or closing leaves abbruch as it is (swgear presets
''' True). bfrmOffset is True while the form is open.
''' </summary>
Friend Class frmOffset

    Private Sub frmOffset_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        bfrmOffset = False
    End Sub

    Private Sub frmOffset_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        bfrmOffset = True
        initForm()
    End Sub

    Private Sub initForm()
        Me.Text = lang.getText("offset_title")
        Me.lblFraeserRadius.Text = lang.getText("offset_fraeserRadius")
        Me.chkAuslaufAnfang.Text = lang.getText("offset_auslaufAnfang")
        Me.chkAuslaufEnde.Text = lang.getText("offset_auslaufEnde")
        Me.lblLaengeAnfang.Text = lang.getText("offset_laenge")
        Me.lblLaengeEnde.Text = lang.getText("offset_laenge")
        Me.OKButton.Text = lang.getText("txt_OK")
        Me.Cancel_Button.Text = lang.getText("txt_Cancel")
        Me.txtAuslaufAnfang.Enabled = Me.chkAuslaufAnfang.Checked
        Me.txtAuslaufEnde.Enabled = Me.chkAuslaufEnde.Checked
    End Sub

    Private Sub chkAuslauf_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAuslaufAnfang.CheckedChanged, chkAuslaufEnde.CheckedChanged
        Me.txtAuslaufAnfang.Enabled = Me.chkAuslaufAnfang.Checked
        Me.txtAuslaufEnde.Enabled = Me.chkAuslaufEnde.Checked
    End Sub

    ''' <summary>
    ''' A length in mm as typed, with a decimal point or comma; -1 when it is no number.
    ''' </summary>
    Private Function getMM(ByVal text As String) As Double
        Dim value As Double
        If Double.TryParse(text.Trim().Replace(",", "."), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, value) Then
            Return value
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Stores the run-out in metres. Without a run-out chosen the radius is stored as 0 (no
    ''' run-out). A run-out needs a radius above 0 and lengths of 0 or more, else a message and the
    ''' form stays open.
    ''' </summary>
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Dim radius As Double = getMM(Me.txtFraeserRadius.Text)
        Dim laengeAnfang As Double = 0
        Dim laengeEnde As Double = 0

        If Me.chkAuslaufAnfang.Checked Then laengeAnfang = getMM(Me.txtAuslaufAnfang.Text)
        If Me.chkAuslaufEnde.Checked Then laengeEnde = getMM(Me.txtAuslaufEnde.Text)
        If (Me.chkAuslaufAnfang.Checked Or Me.chkAuslaufEnde.Checked) And (radius <= 0 Or laengeAnfang < 0 Or laengeEnde < 0) Then
            MsgBox(lang.getText("offset_ungueltig"), MsgBoxStyle.OkOnly, msgboxHeadline)
            Return
        End If

        auslaufAnfang = Me.chkAuslaufAnfang.Checked
        auslaufEnde = Me.chkAuslaufEnde.Checked
        If auslaufAnfang Or auslaufEnde Then
            fraeserRadius = radius / 1000
        Else
            fraeserRadius = 0
        End If
        auslauf1 = laengeAnfang / 1000
        auslauf2 = laengeEnde / 1000
        abbruch = False
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.Close()
    End Sub

End Class
