<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog_nuovo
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Dialog_nuovo))
        Me.Excel_newButton = New System.Windows.Forms.Button()
        Me.Word_newButton = New System.Windows.Forms.Button()
        Me.Write_newButton = New System.Windows.Forms.Button()
        Me.Calc_newButton = New System.Windows.Forms.Button()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.T_Nome_file = New System.Windows.Forms.TextBox()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.PowerPoint_newButton = New System.Windows.Forms.Button()
        Me.Publisher_newButton = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'Excel_newButton
        '
        Me.Excel_newButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Excel_newButton.Enabled = False
        Me.Excel_newButton.Image = CType(resources.GetObject("Excel_newButton.Image"), System.Drawing.Image)
        Me.Excel_newButton.Location = New System.Drawing.Point(12, 100)
        Me.Excel_newButton.Name = "Excel_newButton"
        Me.Excel_newButton.Size = New System.Drawing.Size(81, 81)
        Me.Excel_newButton.TabIndex = 1
        Me.Excel_newButton.UseVisualStyleBackColor = True
        '
        'Word_newButton
        '
        Me.Word_newButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Word_newButton.Enabled = False
        Me.Word_newButton.Image = CType(resources.GetObject("Word_newButton.Image"), System.Drawing.Image)
        Me.Word_newButton.Location = New System.Drawing.Point(116, 100)
        Me.Word_newButton.Name = "Word_newButton"
        Me.Word_newButton.Size = New System.Drawing.Size(81, 81)
        Me.Word_newButton.TabIndex = 2
        Me.Word_newButton.UseVisualStyleBackColor = True
        '
        'Write_newButton
        '
        Me.Write_newButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Write_newButton.Enabled = False
        Me.Write_newButton.Image = CType(resources.GetObject("Write_newButton.Image"), System.Drawing.Image)
        Me.Write_newButton.Location = New System.Drawing.Point(116, 187)
        Me.Write_newButton.Name = "Write_newButton"
        Me.Write_newButton.Size = New System.Drawing.Size(81, 81)
        Me.Write_newButton.TabIndex = 3
        Me.Write_newButton.UseVisualStyleBackColor = True
        '
        'Calc_newButton
        '
        Me.Calc_newButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Calc_newButton.Enabled = False
        Me.Calc_newButton.Image = CType(resources.GetObject("Calc_newButton.Image"), System.Drawing.Image)
        Me.Calc_newButton.Location = New System.Drawing.Point(12, 187)
        Me.Calc_newButton.Name = "Calc_newButton"
        Me.Calc_newButton.Size = New System.Drawing.Size(81, 81)
        Me.Calc_newButton.TabIndex = 4
        Me.Calc_newButton.UseVisualStyleBackColor = True
        '
        'RichTextBox1
        '
        Me.RichTextBox1.BackColor = System.Drawing.SystemColors.Control
        Me.RichTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox1.Font = New System.Drawing.Font("Segoe UI Light", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RichTextBox1.Location = New System.Drawing.Point(12, 28)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ReadOnly = True
        Me.RichTextBox1.Size = New System.Drawing.Size(393, 22)
        Me.RichTextBox1.TabIndex = 5
        Me.RichTextBox1.Text = "Inserire nel campo sottostante il nome del documento da creare senza estensione"
        '
        'T_Nome_file
        '
        Me.T_Nome_file.Location = New System.Drawing.Point(12, 74)
        Me.T_Nome_file.Name = "T_Nome_file"
        Me.T_Nome_file.Size = New System.Drawing.Size(393, 22)
        Me.T_Nome_file.TabIndex = 6
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Image = CType(resources.GetObject("Cancel_Button.Image"), System.Drawing.Image)
        Me.Cancel_Button.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Cancel_Button.Location = New System.Drawing.Point(138, 276)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(130, 27)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Annulla"
        '
        'PowerPoint_newButton
        '
        Me.PowerPoint_newButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.PowerPoint_newButton.Enabled = False
        Me.PowerPoint_newButton.Image = CType(resources.GetObject("PowerPoint_newButton.Image"), System.Drawing.Image)
        Me.PowerPoint_newButton.Location = New System.Drawing.Point(220, 100)
        Me.PowerPoint_newButton.Name = "PowerPoint_newButton"
        Me.PowerPoint_newButton.Size = New System.Drawing.Size(81, 81)
        Me.PowerPoint_newButton.TabIndex = 7
        Me.PowerPoint_newButton.UseVisualStyleBackColor = True
        '
        'Publisher_newButton
        '
        Me.Publisher_newButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Publisher_newButton.Enabled = False
        Me.Publisher_newButton.Image = CType(resources.GetObject("Publisher_newButton.Image"), System.Drawing.Image)
        Me.Publisher_newButton.Location = New System.Drawing.Point(324, 100)
        Me.Publisher_newButton.Name = "Publisher_newButton"
        Me.Publisher_newButton.Size = New System.Drawing.Size(81, 81)
        Me.Publisher_newButton.TabIndex = 8
        Me.Publisher_newButton.UseVisualStyleBackColor = True
        '
        'Dialog_nuovo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(435, 315)
        Me.Controls.Add(Me.Publisher_newButton)
        Me.Controls.Add(Me.PowerPoint_newButton)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.T_Nome_file)
        Me.Controls.Add(Me.RichTextBox1)
        Me.Controls.Add(Me.Calc_newButton)
        Me.Controls.Add(Me.Write_newButton)
        Me.Controls.Add(Me.Word_newButton)
        Me.Controls.Add(Me.Excel_newButton)
        Me.Font = New System.Drawing.Font("Segoe UI Light", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog_nuovo"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Nuovo documento"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Excel_newButton As System.Windows.Forms.Button
    Friend WithEvents Word_newButton As System.Windows.Forms.Button
    Friend WithEvents Write_newButton As System.Windows.Forms.Button
    Friend WithEvents Calc_newButton As System.Windows.Forms.Button
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents T_Nome_file As System.Windows.Forms.TextBox
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents PowerPoint_newButton As System.Windows.Forms.Button
    Friend WithEvents Publisher_newButton As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
