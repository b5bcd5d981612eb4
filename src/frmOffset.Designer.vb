<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOffset
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblFraeserRadius = New System.Windows.Forms.Label
        Me.txtFraeserRadius = New System.Windows.Forms.TextBox
        Me.chkAuslaufAnfang = New System.Windows.Forms.CheckBox
        Me.lblLaengeAnfang = New System.Windows.Forms.Label
        Me.txtAuslaufAnfang = New System.Windows.Forms.TextBox
        Me.chkAuslaufEnde = New System.Windows.Forms.CheckBox
        Me.lblLaengeEnde = New System.Windows.Forms.Label
        Me.txtAuslaufEnde = New System.Windows.Forms.TextBox
        Me.OKButton = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblFraeserRadius
        '
        Me.lblFraeserRadius.Location = New System.Drawing.Point(13, 16)
        Me.lblFraeserRadius.Name = "lblFraeserRadius"
        Me.lblFraeserRadius.Size = New System.Drawing.Size(200, 20)
        Me.lblFraeserRadius.TabIndex = 0
        Me.lblFraeserRadius.Text = "Fräserradius [mm]"
        '
        'txtFraeserRadius
        '
        Me.txtFraeserRadius.Location = New System.Drawing.Point(220, 13)
        Me.txtFraeserRadius.Name = "txtFraeserRadius"
        Me.txtFraeserRadius.Size = New System.Drawing.Size(80, 20)
        Me.txtFraeserRadius.TabIndex = 1
        Me.txtFraeserRadius.Text = "0"
        '
        'chkAuslaufAnfang
        '
        Me.chkAuslaufAnfang.Location = New System.Drawing.Point(13, 48)
        Me.chkAuslaufAnfang.Name = "chkAuslaufAnfang"
        Me.chkAuslaufAnfang.Size = New System.Drawing.Size(287, 20)
        Me.chkAuslaufAnfang.TabIndex = 2
        Me.chkAuslaufAnfang.Text = "Auslauf am Anfang"
        Me.chkAuslaufAnfang.UseVisualStyleBackColor = True
        '
        'lblLaengeAnfang
        '
        Me.lblLaengeAnfang.Location = New System.Drawing.Point(30, 75)
        Me.lblLaengeAnfang.Name = "lblLaengeAnfang"
        Me.lblLaengeAnfang.Size = New System.Drawing.Size(183, 20)
        Me.lblLaengeAnfang.TabIndex = 3
        Me.lblLaengeAnfang.Text = "Länge [mm]"
        '
        'txtAuslaufAnfang
        '
        Me.txtAuslaufAnfang.Location = New System.Drawing.Point(220, 72)
        Me.txtAuslaufAnfang.Name = "txtAuslaufAnfang"
        Me.txtAuslaufAnfang.Size = New System.Drawing.Size(80, 20)
        Me.txtAuslaufAnfang.TabIndex = 4
        Me.txtAuslaufAnfang.Text = "0"
        '
        'chkAuslaufEnde
        '
        Me.chkAuslaufEnde.Location = New System.Drawing.Point(13, 107)
        Me.chkAuslaufEnde.Name = "chkAuslaufEnde"
        Me.chkAuslaufEnde.Size = New System.Drawing.Size(287, 20)
        Me.chkAuslaufEnde.TabIndex = 5
        Me.chkAuslaufEnde.Text = "Auslauf am Ende"
        Me.chkAuslaufEnde.UseVisualStyleBackColor = True
        '
        'lblLaengeEnde
        '
        Me.lblLaengeEnde.Location = New System.Drawing.Point(30, 134)
        Me.lblLaengeEnde.Name = "lblLaengeEnde"
        Me.lblLaengeEnde.Size = New System.Drawing.Size(183, 20)
        Me.lblLaengeEnde.TabIndex = 6
        Me.lblLaengeEnde.Text = "Länge [mm]"
        '
        'txtAuslaufEnde
        '
        Me.txtAuslaufEnde.Location = New System.Drawing.Point(220, 131)
        Me.txtAuslaufEnde.Name = "txtAuslaufEnde"
        Me.txtAuslaufEnde.Size = New System.Drawing.Size(80, 20)
        Me.txtAuslaufEnde.TabIndex = 7
        Me.txtAuslaufEnde.Text = "0"
        '
        'OKButton
        '
        Me.OKButton.Location = New System.Drawing.Point(144, 170)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(75, 23)
        Me.OKButton.TabIndex = 8
        Me.OKButton.Text = "OK"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(225, 170)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.TabIndex = 9
        Me.Cancel_Button.Text = "Abbrechen"
        Me.Cancel_Button.UseVisualStyleBackColor = True
        '
        'frmOffset
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(314, 206)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.txtAuslaufEnde)
        Me.Controls.Add(Me.lblLaengeEnde)
        Me.Controls.Add(Me.chkAuslaufEnde)
        Me.Controls.Add(Me.txtAuslaufAnfang)
        Me.Controls.Add(Me.lblLaengeAnfang)
        Me.Controls.Add(Me.chkAuslaufAnfang)
        Me.Controls.Add(Me.txtFraeserRadius)
        Me.Controls.Add(Me.lblFraeserRadius)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOffset"
        Me.ShowInTaskbar = False
        Me.Text = "frmOffset"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblFraeserRadius As System.Windows.Forms.Label
    Friend WithEvents txtFraeserRadius As System.Windows.Forms.TextBox
    Friend WithEvents chkAuslaufAnfang As System.Windows.Forms.CheckBox
    Friend WithEvents lblLaengeAnfang As System.Windows.Forms.Label
    Friend WithEvents txtAuslaufAnfang As System.Windows.Forms.TextBox
    Friend WithEvents chkAuslaufEnde As System.Windows.Forms.CheckBox
    Friend WithEvents lblLaengeEnde As System.Windows.Forms.Label
    Friend WithEvents txtAuslaufEnde As System.Windows.Forms.TextBox
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
End Class
