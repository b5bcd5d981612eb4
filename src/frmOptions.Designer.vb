<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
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
        Me.lblNachkommastellen = New System.Windows.Forms.Label
        Me.nudNachkommastellen = New System.Windows.Forms.NumericUpDown
        Me.chkZaehnezahl = New System.Windows.Forms.CheckBox
        Me.lblZaehnezahl = New System.Windows.Forms.Label
        Me.nudZaehnezahl = New System.Windows.Forms.NumericUpDown
        Me.lblVerbindungsart = New System.Windows.Forms.Label
        Me.cmbVerbindungsart = New System.Windows.Forms.ComboBox
        Me.OKButton = New System.Windows.Forms.Button
        Me.CancelButton_ = New System.Windows.Forms.Button
        CType(Me.nudNachkommastellen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudZaehnezahl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblNachkommastellen
        '
        Me.lblNachkommastellen.Location = New System.Drawing.Point(12, 14)
        Me.lblNachkommastellen.Name = "lblNachkommastellen"
        Me.lblNachkommastellen.Size = New System.Drawing.Size(260, 20)
        Me.lblNachkommastellen.TabIndex = 0
        Me.lblNachkommastellen.Text = "Nachkommastellen"
        '
        'nudNachkommastellen
        '
        Me.nudNachkommastellen.Location = New System.Drawing.Point(278, 12)
        Me.nudNachkommastellen.Maximum = New Decimal(New Integer() {15, 0, 0, 0})
        Me.nudNachkommastellen.Name = "nudNachkommastellen"
        Me.nudNachkommastellen.Size = New System.Drawing.Size(70, 20)
        Me.nudNachkommastellen.TabIndex = 1
        '
        'chkZaehnezahl
        '
        Me.chkZaehnezahl.Location = New System.Drawing.Point(12, 44)
        Me.chkZaehnezahl.Name = "chkZaehnezahl"
        Me.chkZaehnezahl.Size = New System.Drawing.Size(336, 20)
        Me.chkZaehnezahl.TabIndex = 2
        Me.chkZaehnezahl.Text = "Zähnezahl begrenzen"
        Me.chkZaehnezahl.UseVisualStyleBackColor = True
        '
        'lblZaehnezahl
        '
        Me.lblZaehnezahl.Location = New System.Drawing.Point(30, 72)
        Me.lblZaehnezahl.Name = "lblZaehnezahl"
        Me.lblZaehnezahl.Size = New System.Drawing.Size(242, 20)
        Me.lblZaehnezahl.TabIndex = 3
        Me.lblZaehnezahl.Text = "Zähne"
        '
        'nudZaehnezahl
        '
        Me.nudZaehnezahl.Location = New System.Drawing.Point(278, 70)
        Me.nudZaehnezahl.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudZaehnezahl.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudZaehnezahl.Name = "nudZaehnezahl"
        Me.nudZaehnezahl.Size = New System.Drawing.Size(70, 20)
        Me.nudZaehnezahl.TabIndex = 4
        Me.nudZaehnezahl.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblVerbindungsart
        '
        Me.lblVerbindungsart.Location = New System.Drawing.Point(12, 104)
        Me.lblVerbindungsart.Name = "lblVerbindungsart"
        Me.lblVerbindungsart.Size = New System.Drawing.Size(130, 20)
        Me.lblVerbindungsart.TabIndex = 5
        Me.lblVerbindungsart.Text = "Verbindungsart"
        '
        'cmbVerbindungsart
        '
        Me.cmbVerbindungsart.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVerbindungsart.FormattingEnabled = True
        Me.cmbVerbindungsart.Location = New System.Drawing.Point(148, 101)
        Me.cmbVerbindungsart.Name = "cmbVerbindungsart"
        Me.cmbVerbindungsart.Size = New System.Drawing.Size(200, 21)
        Me.cmbVerbindungsart.TabIndex = 6
        '
        'OKButton
        '
        Me.OKButton.Location = New System.Drawing.Point(192, 138)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(75, 23)
        Me.OKButton.TabIndex = 7
        Me.OKButton.Text = "OK"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'CancelButton_
        '
        Me.CancelButton_.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton_.Location = New System.Drawing.Point(273, 138)
        Me.CancelButton_.Name = "CancelButton_"
        Me.CancelButton_.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton_.TabIndex = 8
        Me.CancelButton_.Text = "Abbrechen"
        Me.CancelButton_.UseVisualStyleBackColor = True
        '
        'frmOptions
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelButton_
        Me.ClientSize = New System.Drawing.Size(360, 173)
        Me.Controls.Add(Me.CancelButton_)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.cmbVerbindungsart)
        Me.Controls.Add(Me.lblVerbindungsart)
        Me.Controls.Add(Me.nudZaehnezahl)
        Me.Controls.Add(Me.lblZaehnezahl)
        Me.Controls.Add(Me.chkZaehnezahl)
        Me.Controls.Add(Me.nudNachkommastellen)
        Me.Controls.Add(Me.lblNachkommastellen)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptions"
        Me.ShowInTaskbar = False
        Me.Text = "Optionen"
        CType(Me.nudNachkommastellen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudZaehnezahl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblNachkommastellen As System.Windows.Forms.Label
    Friend WithEvents nudNachkommastellen As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkZaehnezahl As System.Windows.Forms.CheckBox
    Friend WithEvents lblZaehnezahl As System.Windows.Forms.Label
    Friend WithEvents nudZaehnezahl As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblVerbindungsart As System.Windows.Forms.Label
    Friend WithEvents cmbVerbindungsart As System.Windows.Forms.ComboBox
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton_ As System.Windows.Forms.Button
End Class
