<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog_import
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.L_messaggio = New System.Windows.Forms.Label()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Ignore_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'L_messaggio
        '
        Me.L_messaggio.Location = New System.Drawing.Point(12, 20)
        Me.L_messaggio.Name = "L_messaggio"
        Me.L_messaggio.Size = New System.Drawing.Size(411, 40)
        Me.L_messaggio.TabIndex = 0
        Me.L_messaggio.Text = "Ci sono documenti esportati da un'altra scheda." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Importarli in questa scheda?"
        '
        'OK_Button
        '
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Location = New System.Drawing.Point(12, 76)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(130, 27)
        Me.OK_Button.TabIndex = 1
        Me.OK_Button.Text = "Importa"
        '
        'Ignore_Button
        '
        Me.Ignore_Button.DialogResult = System.Windows.Forms.DialogResult.Ignore
        Me.Ignore_Button.Location = New System.Drawing.Point(153, 76)
        Me.Ignore_Button.Name = "Ignore_Button"
        Me.Ignore_Button.Size = New System.Drawing.Size(130, 27)
        Me.Ignore_Button.TabIndex = 2
        Me.Ignore_Button.Text = "Più tardi"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(294, 76)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(130, 27)
        Me.Cancel_Button.TabIndex = 3
        Me.Cancel_Button.Text = "Annulla esportazione"
        '
        'Dialog_import
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(435, 115)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.Ignore_Button)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.L_messaggio)
        Me.Font = New System.Drawing.Font("Segoe UI Light", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog_import"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Importa documenti"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents L_messaggio As System.Windows.Forms.Label
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Ignore_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
End Class
