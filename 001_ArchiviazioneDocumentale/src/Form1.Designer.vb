<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.DG_Nomi_File_arc = New System.Windows.Forms.DataGridView
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.B_importa_doc = New System.Windows.Forms.Button
        Me.B_esci = New System.Windows.Forms.Button
        Me.B_apri_doc = New System.Windows.Forms.Button
        Me.B_del_doc = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.B_importa_con_nome = New System.Windows.Forms.Button
        Me.B_vedi_doc = New System.Windows.Forms.Button
        Me.B_new_doc = New System.Windows.Forms.Button
        Me.B_esporta_doc = New System.Windows.Forms.Button
        Me.B_esporta_all = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Nome_file_arc = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.note_doc = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dg_data_creaz = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dg_data_last = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.operatore = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.macchina = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Nome_file_orig = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.no_delete = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.no_import = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.no_mod = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.nom_app = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.model = New System.Windows.Forms.DataGridViewTextBoxColumn
        CType(Me.DG_Nomi_File_arc, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DG_Nomi_File_arc
        '
        Me.DG_Nomi_File_arc.AllowDrop = True
        Me.DG_Nomi_File_arc.AllowUserToAddRows = False
        Me.DG_Nomi_File_arc.AllowUserToDeleteRows = False
        Me.DG_Nomi_File_arc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DG_Nomi_File_arc.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DG_Nomi_File_arc.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Nome_file_arc, Me.note_doc, Me.dg_data_creaz, Me.dg_data_last, Me.operatore, Me.macchina, Me.Nome_file_orig, Me.no_delete, Me.no_import, Me.no_mod, Me.nom_app, Me.model})
        Me.DG_Nomi_File_arc.Location = New System.Drawing.Point(12, 12)
        Me.DG_Nomi_File_arc.MultiSelect = False
        Me.DG_Nomi_File_arc.Name = "DG_Nomi_File_arc"
        Me.DG_Nomi_File_arc.Size = New System.Drawing.Size(984, 329)
        Me.DG_Nomi_File_arc.TabIndex = 2
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "folder.bmp")
        '
        'B_importa_doc
        '
        Me.B_importa_doc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.B_importa_doc.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.B_importa_doc.Enabled = False
        Me.B_importa_doc.FlatAppearance.BorderSize = 0
        Me.B_importa_doc.Font = New System.Drawing.Font("Segoe UI Light", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.B_importa_doc.Image = CType(resources.GetObject("B_importa_doc.Image"), System.Drawing.Image)
        Me.B_importa_doc.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.B_importa_doc.Location = New System.Drawing.Point(12, 355)
        Me.B_importa_doc.Name = "B_importa_doc"
        Me.B_importa_doc.Size = New System.Drawing.Size(130, 27)
        Me.B_importa_doc.TabIndex = 3
        Me.B_importa_doc.Text = "Importa"
        Me.B_importa_doc.UseVisualStyleBackColor = True
        '
        'B_esci
        '
        Me.B_esci.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.B_esci.FlatAppearance.BorderSize = 0
        Me.B_esci.Font = New System.Drawing.Font("Segoe UI Light", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.B_esci.Image = CType(resources.GetObject("B_esci.Image"), System.Drawing.Image)
        Me.B_esci.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.B_esci.Location = New System.Drawing.Point(866, 370)
        Me.B_esci.Name = "B_esci"
        Me.B_esci.Size = New System.Drawing.Size(130, 27)
        Me.B_esci.TabIndex = 4
        Me.B_esci.Text = "Esci"
        Me.B_esci.UseVisualStyleBackColor = True
        '
        'B_apri_doc
        '
        Me.B_apri_doc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.B_apri_doc.Enabled = False
        Me.B_apri_doc.FlatAppearance.BorderSize = 0
        Me.B_apri_doc.Font = New System.Drawing.Font("Segoe UI Light", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.B_apri_doc.Image = CType(resources.GetObject("B_apri_doc.Image"), System.Drawing.Image)
        Me.B_apri_doc.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.B_apri_doc.Location = New System.Drawing.Point(420, 370)
        Me.B_apri_doc.Name = "B_apri_doc"
        Me.B_apri_doc.Size = New System.Drawing.Size(130, 27)
        Me.B_apri_doc.TabIndex = 5
        Me.B_apri_doc.Text = "Modifica"
        Me.B_apri_doc.UseVisualStyleBackColor = True
        '
        'B_del_doc
        '
        Me.B_del_doc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.B_del_doc.Enabled = False
        Me.B_del_doc.FlatAppearance.BorderSize = 0
        Me.B_del_doc.Font = New System.Drawing.Font("Segoe UI Light", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.B_del_doc.Image = CType(resources.GetObject("B_del_doc.Image"), System.Drawing.Image)
        Me.B_del_doc.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.B_del_doc.Location = New System.Drawing.Point(692, 370)
        Me.B_del_doc.Name = "B_del_doc"
        Me.B_del_doc.Size = New System.Drawing.Size(130, 27)
        Me.B_del_doc.TabIndex = 6
        Me.B_del_doc.Text = "Elimina"
        Me.B_del_doc.UseVisualStyleBackColor = True
        '
        'B_importa_con_nome
        '
        Me.B_importa_con_nome.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.B_importa_con_nome.Enabled = False
        Me.B_importa_con_nome.FlatAppearance.BorderSize = 0
        Me.B_importa_con_nome.Font = New System.Drawing.Font("Segoe UI Light", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.B_importa_con_nome.Image = CType(resources.GetObject("B_importa_con_nome.Image"), System.Drawing.Image)
        Me.B_importa_con_nome.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.B_importa_con_nome.Location = New System.Drawing.Point(12, 389)
        Me.B_importa_con_nome.Name = "B_importa_con_nome"
        Me.B_importa_con_nome.Size = New System.Drawing.Size(130, 27)
        Me.B_importa_con_nome.TabIndex = 7
        Me.B_importa_con_nome.Text = "       Importa con nome"
        Me.B_importa_con_nome.UseVisualStyleBackColor = True
        '
        'B_vedi_doc
        '
        Me.B_vedi_doc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.B_vedi_doc.Enabled = False
        Me.B_vedi_doc.FlatAppearance.BorderSize = 0
        Me.B_vedi_doc.Font = New System.Drawing.Font("Segoe UI Light", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.B_vedi_doc.Image = CType(resources.GetObject("B_vedi_doc.Image"), System.Drawing.Image)
        Me.B_vedi_doc.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.B_vedi_doc.Location = New System.Drawing.Point(556, 370)
        Me.B_vedi_doc.Name = "B_vedi_doc"
        Me.B_vedi_doc.Size = New System.Drawing.Size(130, 27)
        Me.B_vedi_doc.TabIndex = 8
        Me.B_vedi_doc.Text = "Vedi"
        Me.B_vedi_doc.UseVisualStyleBackColor = True
        '
        'B_new_doc
        '
        Me.B_new_doc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.B_new_doc.Enabled = False
        Me.B_new_doc.FlatAppearance.BorderSize = 0
        Me.B_new_doc.Font = New System.Drawing.Font("Segoe UI Light", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.B_new_doc.Image = CType(resources.GetObject("B_new_doc.Image"), System.Drawing.Image)
        Me.B_new_doc.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.B_new_doc.Location = New System.Drawing.Point(284, 370)
        Me.B_new_doc.Name = "B_new_doc"
        Me.B_new_doc.Size = New System.Drawing.Size(130, 27)
        Me.B_new_doc.TabIndex = 9
        Me.B_new_doc.Text = "Nuovo"
        Me.B_new_doc.UseVisualStyleBackColor = True
        '
        'B_esporta_doc
        '
        Me.B_esporta_doc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.B_esporta_doc.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.B_esporta_doc.Enabled = False
        Me.B_esporta_doc.FlatAppearance.BorderSize = 0
        Me.B_esporta_doc.Font = New System.Drawing.Font("Segoe UI Light", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.B_esporta_doc.Image = CType(resources.GetObject("B_esporta_doc.Image"), System.Drawing.Image)
        Me.B_esporta_doc.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.B_esporta_doc.Location = New System.Drawing.Point(148, 356)
        Me.B_esporta_doc.Name = "B_esporta_doc"
        Me.B_esporta_doc.Size = New System.Drawing.Size(130, 27)
        Me.B_esporta_doc.TabIndex = 10
        Me.B_esporta_doc.Text = "Esporta"
        Me.B_esporta_doc.UseVisualStyleBackColor = True
        '
        'B_esporta_all
        '
        Me.B_esporta_all.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.B_esporta_all.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.B_esporta_all.Enabled = False
        Me.B_esporta_all.FlatAppearance.BorderSize = 0
        Me.B_esporta_all.Font = New System.Drawing.Font("Segoe UI Light", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.B_esporta_all.Image = CType(resources.GetObject("B_esporta_all.Image"), System.Drawing.Image)
        Me.B_esporta_all.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.B_esporta_all.Location = New System.Drawing.Point(148, 389)
        Me.B_esporta_all.Name = "B_esporta_all"
        Me.B_esporta_all.Size = New System.Drawing.Size(130, 27)
        Me.B_esporta_all.TabIndex = 11
        Me.B_esporta_all.Text = "Esporta tutto"
        Me.B_esporta_all.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(284, 403)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 12
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(429, 404)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 13
        Me.Button2.Text = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Visible = False
        '
        'Nome_file_arc
        '
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Nome_file_arc.DefaultCellStyle = DataGridViewCellStyle3
        Me.Nome_file_arc.HeaderText = "Nome"
        Me.Nome_file_arc.Name = "Nome_file_arc"
        Me.Nome_file_arc.ReadOnly = True
        Me.Nome_file_arc.Width = 150
        '
        'note_doc
        '
        Me.note_doc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.note_doc.DefaultCellStyle = DataGridViewCellStyle4
        Me.note_doc.FillWeight = 50.0!
        Me.note_doc.HeaderText = "Note"
        Me.note_doc.MinimumWidth = 100
        Me.note_doc.Name = "note_doc"
        '
        'dg_data_creaz
        '
        Me.dg_data_creaz.HeaderText = "Data creazione"
        Me.dg_data_creaz.Name = "dg_data_creaz"
        Me.dg_data_creaz.ReadOnly = True
        '
        'dg_data_last
        '
        Me.dg_data_last.HeaderText = "Data modifica"
        Me.dg_data_last.Name = "dg_data_last"
        Me.dg_data_last.ReadOnly = True
        '
        'operatore
        '
        Me.operatore.HeaderText = "Operatore"
        Me.operatore.Name = "operatore"
        Me.operatore.ReadOnly = True
        Me.operatore.Width = 60
        '
        'macchina
        '
        Me.macchina.HeaderText = "Macchina"
        Me.macchina.Name = "macchina"
        Me.macchina.ReadOnly = True
        '
        'Nome_file_orig
        '
        Me.Nome_file_orig.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Nome_file_orig.FillWeight = 50.0!
        Me.Nome_file_orig.HeaderText = "Nome originale"
        Me.Nome_file_orig.MinimumWidth = 100
        Me.Nome_file_orig.Name = "Nome_file_orig"
        Me.Nome_file_orig.ReadOnly = True
        '
        'no_delete
        '
        Me.no_delete.HeaderText = "No Del"
        Me.no_delete.Name = "no_delete"
        Me.no_delete.ReadOnly = True
        Me.no_delete.Visible = False
        '
        'no_import
        '
        Me.no_import.HeaderText = "No Imp"
        Me.no_import.Name = "no_import"
        Me.no_import.ReadOnly = True
        Me.no_import.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.no_import.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.no_import.Visible = False
        '
        'no_mod
        '
        Me.no_mod.HeaderText = "no_mod"
        Me.no_mod.Name = "no_mod"
        Me.no_mod.ReadOnly = True
        Me.no_mod.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.no_mod.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.no_mod.Visible = False
        '
        'nom_app
        '
        Me.nom_app.HeaderText = "nom_app"
        Me.nom_app.Name = "nom_app"
        Me.nom_app.ReadOnly = True
        Me.nom_app.Visible = False
        '
        'model
        '
        Me.model.HeaderText = "model"
        Me.model.Name = "model"
        Me.model.ReadOnly = True
        Me.model.Visible = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ClientSize = New System.Drawing.Size(1008, 427)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.B_esporta_all)
        Me.Controls.Add(Me.B_esporta_doc)
        Me.Controls.Add(Me.B_new_doc)
        Me.Controls.Add(Me.B_vedi_doc)
        Me.Controls.Add(Me.B_importa_con_nome)
        Me.Controls.Add(Me.B_del_doc)
        Me.Controls.Add(Me.B_apri_doc)
        Me.Controls.Add(Me.B_esci)
        Me.Controls.Add(Me.B_importa_doc)
        Me.Controls.Add(Me.DG_Nomi_File_arc)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Segoe UI Light", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Archiviazione documentale"
        CType(Me.DG_Nomi_File_arc, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DG_Nomi_File_arc As System.Windows.Forms.DataGridView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents B_importa_doc As System.Windows.Forms.Button
    Friend WithEvents B_esci As System.Windows.Forms.Button
    Friend WithEvents B_apri_doc As System.Windows.Forms.Button
    Friend WithEvents B_del_doc As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents B_importa_con_nome As System.Windows.Forms.Button
    Friend WithEvents B_vedi_doc As System.Windows.Forms.Button
    Friend WithEvents B_new_doc As System.Windows.Forms.Button
    Friend WithEvents B_esporta_doc As System.Windows.Forms.Button
    Friend WithEvents B_esporta_all As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Nome_file_arc As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents note_doc As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dg_data_creaz As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dg_data_last As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents operatore As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents macchina As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Nome_file_orig As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents no_delete As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents no_import As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents no_mod As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents nom_app As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents model As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
