Imports SQLVFP
Imports System.IO
Imports System.Collections
''' <summary>
''' Windows form that lists the documents archived for one tipo/codice pair. The list comes from the
''' arc_doc table through SQLVFP over ODBC, and the archived copies live under attach_dir. Exports
''' are staged in the shared exp_* variables. Another instance of the form, opened with a different
''' tipo/codice, consumes them during Load or when its import button is clicked.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Key used in every arc_doc query and as a path segment of attach_dir. It must be set through
    ''' the tipo property before Load, because Load builds attach_dir from it.
    ''' </summary>
    Dim m_tipo As String
    ''' <summary>
    ''' Second half of the record key, alongside m_tipo. Also compared with exp_codice to decide
    ''' whether a pending export belongs to another record.
    ''' </summary>
    Dim m_codice As String
    ''' <summary>
    ''' Bare file name shared by importa_file, importa, importa_all and exp_in_lista. importa reads
    ''' it, may rename it with an "(n)" suffix, and the rename is what later gets written to
    ''' arc_doc.
    ''' </summary>
    Dim nome_file As String
    Dim data_creazione As String
    ''' <summary>
    ''' Name of the selected grid document. It is taken from column 0, or from column 6 (full
    ''' original path) when the row's no_import flag in column 8 is set.
    ''' </summary>
    Dim nomefile_arc As String
    ''' <summary>
    ''' Folder holding the archived copies, computed in Load as percorso\attachments\Archiviazione
    ''' Documentale\tipo\codice. Every copy, open and delete of an archived file goes through it.
    ''' </summary>
    Dim attach_dir As String
    ''' <summary>
    ''' Set after the user stages an export. The MouseEnter handlers reload the grid once the shared
    ''' exp flags have been cleared, then reset it so the reload happens only once.
    ''' </summary>
    Dim da_aggiornare As Boolean = False
    ''' <summary>
    ''' True only after the user accepted Dialog_import with OK. importa uses it to update the
    ''' existing row instead of inserting one, and to delete the exported source without asking.
    ''' </summary>
    Dim import_scelta As Boolean = False
    ''' <summary>
    ''' Form-wide permission flags. CellEnter and normal_state_button combine them with the per-row
    ''' flags in grid columns 7, 8 and 9 to enable or disable buttons.
    ''' </summary>
    Dim m_no_delete_doc As Boolean
    Dim m_no_import_doc As Boolean = False
    Dim m_no_modify_doc As Boolean = False
    Dim m_no_add_doc As Boolean = False
    ''' <summary>
    ''' Template path. When it is non-empty, B_new_doc copies this template instead of offering a
    ''' choice of Office or OpenOffice applications.
    ''' </summary>
    Dim m_modello As String = ""
    ''' <summary>
    ''' Application name passed to scrivi_in_arc_doc for documents created from the template.
    ''' </summary>
    Dim m_nomeapp As String = ""
    ''' <summary>
    ''' Full destination path for a template-based document. Its last four characters are taken as
    ''' the extension.
    ''' </summary>
    Dim m_nomedest As String = ""
#Region "Proprietà di classe"

    ''' <summary>
    ''' Record type. Together with codice it selects the arc_doc rows and names the attachment
    ''' subfolder, so it must be assigned before the form loads.
    ''' </summary>
    Property tipo() As String
        Get
            Return m_tipo
        End Get
        Set(ByVal Value As String)
            m_tipo = Value
        End Set
    End Property

    Property codice() As String
        Get
            Return m_codice
        End Get
        Set(ByVal Value As String)
            m_codice = Value
        End Set
    End Property
    ''' <summary>
    ''' When true, normal_state_button and CellEnter never enable the delete button, whatever a
    ''' row's own flag says.
    ''' </summary>
    Property no_delete_doc() As Boolean
        Get
            Return m_no_delete_doc
        End Get
        Set(ByVal Value As Boolean)
            m_no_delete_doc = Value
        End Set
    End Property
    ''' <summary>
    ''' When true, the import and export buttons stay off and the Nome_file_orig column is hidden by
    ''' normal_state_button.
    ''' </summary>
    Property no_import_doc() As Boolean
        Get
            Return m_no_import_doc
        End Get
        Set(ByVal Value As Boolean)
            m_no_import_doc = Value
        End Set
    End Property
    Property no_modify_doc() As Boolean
        Get
            Return m_no_modify_doc
        End Get
        Set(ByVal Value As Boolean)
            m_no_modify_doc = Value
        End Set
    End Property
    Property no_add_doc() As Boolean
        Get
            Return m_no_add_doc
        End Get
        Set(ByVal Value As Boolean)
            m_no_add_doc = Value
        End Set
    End Property

    Property modello() As String
        Get
            Return m_modello
        End Get
        Set(ByVal Value As String)
            m_modello = Value
        End Set
    End Property
    Property nomeapp() As String
        Get
            Return m_nomeapp
        End Get
        Set(ByVal Value As String)
            m_nomeapp = Value
        End Set
    End Property
    Property nomedest() As String
        Get
            Return m_nomedest
        End Get
        Set(ByVal Value As String)
            m_nomedest = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Double click opens the row for editing, but rows flagged no_modify (column 9) are ignored.
    ''' Column indexes follow the order of Rows.Add in Carica_lista: 0 file name, 1 note, 2 and 3
    ''' dates, 4 user, 5 machine, 6 original path, 7 no_delete, 8 no_import, 9 no_modify, 10 app
    ''' name, 11 template.
    ''' </summary>
    Private Sub DG_Nomi_File_arc_CellContentDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DG_Nomi_File_arc.CellContentDoubleClick
        Dim row As Integer = DG_Nomi_File_arc.CurrentRow.Index
        Dim nomeapp = DG_Nomi_File_arc.Rows(row).Cells(10).Value
        Dim bnomod = DG_Nomi_File_arc.Rows(row).Cells(9).Value
        If bnomod Then Return
        ' metti_in_lista stores a single space as nome_app, so Trim turns that into "" and such
        ' rows open through the Windows file association.
        If Trim(nomeapp) = "" Then
            apri_doc_standard()
        Else
            apri_doc_nostandard(nomeapp)
        End If
    End Sub

    ''' <summary>
    ''' On load the form computes attach_dir, offers to pull in any export staged by another record,
    ''' reloads the grid and sets the buttons.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' attach_dir must be set before the import dialogs below, because importa and Carica_lista
        ' build every path from it.
        Me.attach_dir = percorso & "\attachments\Archiviazione Documentale\" & tipo & "\" & codice
        RemoveCloseButton(Me)
        DG_Nomi_File_arc.AllowDrop = False

        ' The tipo/codice comparison keeps a record from being offered its own export. The dialog
        ' appears only when the staged export came from a different record.
        If exp_all And (exp_tipo <> m_tipo Or exp_codice <> m_codice) Then
            Dim id_diag_import As New Dialog_import
            ' OK imports and clears the staged export. Ignore leaves it pending for a later form.
            ' Cancel discards it. Retry and Abort change nothing.
            Select Case id_diag_import.ShowDialog
                Case Windows.Forms.DialogResult.OK
                    import_scelta = True
                    ' importa_all moves every file from the exporting record and repoints its
                    ' arc_doc rows to this tipo/codice.
                    importa_all()
                    exp_all = False
                    Dim exp_path = percorso & "\attachments\Archiviazione Documentale\" & exp_tipo & "\" & exp_codice
                    ' Dir returns "" when no file matches, so the source folder is removed only
                    ' once it is empty. A non-recursive Directory.Delete would throw on a folder
                    ' that still has files.
                    If Dir(exp_path & "\*.*") = "" Then
                        Directory.Delete(exp_path)
                    End If
                    exp_codice = ""
                    exp_tipo = ""
                    exp_doc = ""
                Case Windows.Forms.DialogResult.Ignore
                    import_scelta = False
                Case Windows.Forms.DialogResult.Cancel
                    import_scelta = False
                    exp_all = False
                    exp_codice = ""
                    exp_tipo = ""
                    exp_doc = ""
                Case Windows.Forms.DialogResult.Retry

                Case Windows.Forms.DialogResult.Abort

            End Select
        Else
            ' Reset here so the single-document block below starts from a known value when no full
            ' export is pending.
            import_scelta = False
        End If
        If exp_one And (exp_tipo <> m_tipo Or exp_codice <> m_codice) Then
            Dim id_diag_import As New Dialog_import
            Select Case id_diag_import.ShowDialog
                Case Windows.Forms.DialogResult.OK
                    import_scelta = True
                    ' importa reads the file name from the nome_file field, so it is set to the
                    ' exported name before the call.
                    nome_file = exp_doc
                    Dim file_orig As String = percorso & "\attachments\Archiviazione Documentale\" & exp_tipo & "\" & exp_codice & "\" & exp_doc
                    importa(file_orig)
                    exp_one = False
                    exp_codice = ""
                    exp_tipo = ""
                    exp_doc = ""
                Case Windows.Forms.DialogResult.Ignore
                    import_scelta = False
                Case Windows.Forms.DialogResult.Cancel
                    import_scelta = False
                    exp_one = False
                    exp_codice = ""
                    exp_tipo = ""
                    exp_doc = ""
                Case Windows.Forms.DialogResult.Retry

                Case Windows.Forms.DialogResult.Abort

            End Select
        Else
            import_scelta = False
        End If
        ' Reload after any import so that moved or renamed documents appear.
        clear_grid(DG_Nomi_File_arc)
        Carica_lista(m_tipo, m_codice, DG_Nomi_File_arc)

        ' Both branches first call normal_state_button. With an empty grid, the buttons that act
        ' on a selected row are then switched off again.
        If DG_Nomi_File_arc.RowCount > 0 Then
            normal_state_button()
        Else
            normal_state_button()
            B_del_doc.Enabled = False
            B_apri_doc.Enabled = False
            B_vedi_doc.Enabled = False
            B_esporta_doc.Enabled = False
            B_esporta_all.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same staged-export check as Load. A successful import returns early so the file picker is
    ''' not shown. After Ignore, Cancel or with nothing staged, the handler falls through to a
    ''' normal import from disk.
    ''' </summary>
    Private Sub B_importa_doc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_importa_doc.Click
        If exp_all And (exp_tipo <> m_tipo Or exp_codice <> m_codice) Then
            Dim id_diag_import As New Dialog_import
            Select Case id_diag_import.ShowDialog
                Case Windows.Forms.DialogResult.OK
                    import_scelta = True
                    importa_all()
                    exp_all = False
                    Dim exp_path = percorso & "\attachments\Archiviazione Documentale\" & exp_tipo & "\" & exp_codice
                    If Dir(exp_path & "\*.*") = "" Then
                        Directory.Delete(exp_path)
                    End If
                    exp_codice = ""
                    exp_tipo = ""
                    exp_doc = ""
                    clear_grid(DG_Nomi_File_arc)
                    Carica_lista(m_tipo, m_codice, DG_Nomi_File_arc)
                    ' The grid is reloaded here because the early return skips any later refresh.
                    Return
                Case Windows.Forms.DialogResult.Ignore
                    import_scelta = False
                Case Windows.Forms.DialogResult.Cancel
                    import_scelta = False
                    exp_all = False
                    exp_codice = ""
                    exp_tipo = ""
                    exp_doc = ""
                Case Windows.Forms.DialogResult.Retry

                Case Windows.Forms.DialogResult.Abort

            End Select
        Else
            import_scelta = False
        End If
        If exp_one And (exp_tipo <> m_tipo Or exp_codice <> m_codice) Then
            Dim id_diag_import As New Dialog_import
            Select Case id_diag_import.ShowDialog
                Case Windows.Forms.DialogResult.OK
                    import_scelta = True
                    nome_file = exp_doc
                    Dim file_exp As String = percorso & "\attachments\Archiviazione Documentale\" & exp_tipo & "\" & exp_codice & "\" & exp_doc
                    importa(file_exp)
                    exp_one = False
                    exp_codice = ""
                    exp_tipo = ""
                    exp_doc = ""
                    ' importa already reloads the grid, so this branch only needs to clear the
                    ' staged export.
                    Return
                Case Windows.Forms.DialogResult.Ignore
                    import_scelta = False
                Case Windows.Forms.DialogResult.Cancel
                    import_scelta = False
                    exp_one = False
                    exp_codice = ""
                    exp_tipo = ""
                    exp_doc = ""
                Case Windows.Forms.DialogResult.Retry

                Case Windows.Forms.DialogResult.Abort

            End Select
        Else
            import_scelta = False
        End If
        ' importa_file fills file_orig by reference and returns the bare name. If the dialog is
        ' cancelled, nome_file becomes "" and importa exits at its first check.
        Dim file_orig As String = ""
        nome_file = importa_file(file_orig)
        importa(file_orig)
    End Sub

    Private Sub B_importa_con_nome_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_importa_con_nome.Click
        importa_con_nome()
    End Sub

    ''' <summary>
    ''' On Error Resume Next lets each cleanup step run even if an earlier one fails.
    ''' </summary>
    Private Sub B_esci_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_esci.Click
        On Error Resume Next
        ' Saves the notes typed in the grid before closing.
        Aggiorna_note(DG_Nomi_File_arc)
        ' Stores last_path into the preferences table found under Personal_Sfera.
        Aggiorna_prefs(Personal_Sfera & "\")
        Dim attach_dir As String = percorso & "\attachments\Archiviazione Documentale\" & tipo & "\" & codice
        ' Each non-recursive delete succeeds only on an empty folder. The error from a non-empty
        ' codice or tipo folder is skipped, so the folders are removed only when nothing remains
        ' archived in them.
        Directory.Delete(attach_dir)
        Directory.Delete(percorso & "\attachments\Archiviazione Documentale\" & tipo)
        Me.Close()
    End Sub

    ''' <summary>
    ''' With a template set, the user only supplies a description. An empty answer aborts, and
    ''' InputBox also returns "" on Cancel.
    ''' </summary>
    Private Sub B_new_doc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_new_doc.Click
        If modello = "" Then
            new_doc_no_model()
        Else
            Dim descrizione As String = InputBox("Inserisci la descrizione:")
            If descrizione <> "" Then
                new_doc_model(descrizione)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Creates a document from the template at nomedest. If that path is taken, it tries _2, _3 and
    ''' so on before the extension. Example: when rep.frx exists it tries rep_2.frx, then rep_3.frx,
    ''' until File.Exists is false.
    ''' </summary>
    Private Sub new_doc_model(ByVal descrizione)

        Dim arc_num As Integer = 2
        ' Local declaration that hides the nome_file field inside this method.
        Dim nome_file As String
        ' Assumes a three-letter extension with its dot, such as ".frx". A path shorter than four
        ' characters would make Substring throw.
        Dim estensione As String = nomedest.Substring(Len(nomedest) - 4)
        Dim new_nomedest As String = nomedest
        If File.Exists(nomedest) = True Then
            Do
                nome_file = "_" & arc_num & estensione
                ' Replace works on the whole path, so every occurrence of the extension text gets
                ' the suffix, not just the final one.
                new_nomedest = nomedest.Replace(estensione, nome_file)
                arc_num += 1
            Loop Until File.Exists(new_nomedest) = False
        End If
        Dim frl As String
        Dim new_frl As String
        ' Only .frx templates are copied, together with their .frt companion named the same way.
        ' For any other extension no file is copied here and only the arc_doc row is written.
        If estensione = ".frx" Then
            frl = modello.Replace(estensione, ".frt")
            new_frl = new_nomedest.Replace(estensione, ".frt")
            File.Copy(modello, new_nomedest)
            File.Copy(frl, new_frl)
        End If
        ' Registers the full destination path as the file name, with the template path, the form's
        ' permission flags and the current user.
        scrivi_in_arc_doc(tipo, codice, descrizione, new_nomedest, "", no_delete_doc, no_import_doc, Utente, no_modify_doc, "__", "__", "__", nomeapp, modello)
        clear_grid(DG_Nomi_File_arc)
        Carica_lista(tipo, codice, DG_Nomi_File_arc)

    End Sub

    ''' <summary>
    ''' Creates an empty document in the application chosen in Dialog_nuovo (DResult). Each branch
    ''' builds the name as the typed text plus a fixed extension, finds a free name in attach_dir,
    ''' creates and saves the file, registers it with "NUOVO" as the original name, and reloads the
    ''' grid.
    ''' </summary>
    Private Sub new_doc_no_model()
        Dim id_nuovo As New Dialog_nuovo
        Dim dlg_result As DialogResult
        dlg_result = id_nuovo.ShowDialog
        If dlg_result = Windows.Forms.DialogResult.Cancel Then Return

        Dim val_dialog_result As String = id_nuovo.DResult
        ' The DResult values are compared as exact uppercase strings. A value matching no branch
        ' does nothing.
        If val_dialog_result = "WORD" Then 'apri documento word
            Dim word_doc As Microsoft.Office.Interop.Word.Document
            Dim word_app As Microsoft.Office.Interop.Word.Application
            word_app = CreateObject("Word.Application")
            nome_file = id_nuovo.T_Nome_file.Text & ".doc"
            Dim attach_file As String
            ' arc_num starts at the Integer default of 0. So if lettera.doc exists, the first
            ' alternative tried is lettera(0).doc, then lettera(1).doc.
            Dim arc_num As Integer
            attach_file = attach_dir & "\" & nome_file
            If File.Exists(attach_file) = True Then

                Dim estensione As String = ".doc"
                Dim nomefilenuovo As String = ""
                Dim new_nomefile As String
                Do
                    new_nomefile = "(" & arc_num & ")" & estensione
                    ' Replace swaps every occurrence of ".doc" in the typed name, not only the
                    ' final one.
                    nomefilenuovo = nome_file.Replace(estensione, new_nomefile)
                    If Directory.Exists(attach_dir) = False Then Directory.CreateDirectory(attach_dir)
                    If File.Exists(attach_dir & "\" & nomefilenuovo) = False Then
                        nome_file = nomefilenuovo
                        Exit Do
                    End If
                    arc_num += 1
                Loop Until 1 = 2
            Else
                If Directory.Exists(attach_dir) = False Then Directory.CreateDirectory(attach_dir)
            End If
            attach_file = attach_dir & "\" & nome_file
            word_app.Visible = True
            word_doc = word_app.Documents.Add
            ' The file is saved before metti_in_lista runs, because metti_in_lista reads the
            ' creation and last-write times from the saved file on disk.
            word_doc.SaveAs(attach_file, 0)
            metti_in_lista(nome_file, "NUOVO")
            clear_grid(DG_Nomi_File_arc)
            Carica_lista(tipo, codice, DG_Nomi_File_arc)
            word_app.Activate()
            ' Only the references are released. Word stays open and visible so the user can edit
            ' the new document.
            word_doc = Nothing
            word_app = Nothing


        ElseIf val_dialog_result = "EXCELL" Then
            Dim xls_app As Microsoft.Office.Interop.Excel.Application
            Dim xls_sheet As Microsoft.Office.Interop.Excel.Worksheet
            xls_app = CreateObject("Excel.Application")
            nome_file = id_nuovo.T_Nome_file.Text & ".xls"
            Dim attach_file As String
            Dim arc_num As Integer
            attach_file = attach_dir & "\" & nome_file
            If File.Exists(attach_file) = True Then

                Dim estensione As String = ".xls"
                Dim nomefilenuovo As String = ""
                Dim new_nomefile As String
                Do
                    new_nomefile = "(" & arc_num & ")" & estensione
                    nomefilenuovo = nome_file.Replace(estensione, new_nomefile)
                    If Directory.Exists(attach_dir) = False Then Directory.CreateDirectory(attach_dir)
                    If File.Exists(attach_dir & "\" & nomefilenuovo) = False Then
                        nome_file = nomefilenuovo
                        Exit Do
                    End If
                    arc_num += 1
                Loop Until 1 = 2
            Else
                If Directory.Exists(attach_dir) = False Then Directory.CreateDirectory(attach_dir)
            End If
            attach_file = attach_dir & "\" & nome_file
            xls_app.Visible = True
            ' The workbook is created and saved in one chained call. Excel stays visible for
            ' editing.
            xls_app.Workbooks.Add.SaveAs(attach_file, 56)
            metti_in_lista(nome_file, "NUOVO")
            clear_grid(DG_Nomi_File_arc)
            Carica_lista(tipo, codice, DG_Nomi_File_arc)
            xls_sheet = Nothing
            xls_app = Nothing
        ElseIf val_dialog_result = "POWERPOINT" Then 'apri documento powerpoint

            Dim ppt_app As Microsoft.Office.Interop.PowerPoint.Application
            Dim ppt_presentation As Microsoft.Office.Interop.PowerPoint.Presentation
            ppt_app = CreateObject("Powerpoint.Application")
            nome_file = id_nuovo.T_Nome_file.Text & ".ppt"
            Dim attach_file As String
            Dim arc_num As Integer
            attach_file = attach_dir & "\" & nome_file
            If File.Exists(attach_file) = True Then

                Dim estensione As String = ".ppt"
                Dim nomefilenuovo As String = ""
                Dim new_nomefile As String
                Do
                    new_nomefile = "(" & arc_num & ")" & estensione
                    nomefilenuovo = nome_file.Replace(estensione, new_nomefile)
                    If Directory.Exists(attach_dir) = False Then Directory.CreateDirectory(attach_dir)
                    If File.Exists(attach_dir & "\" & nomefilenuovo) = False Then
                        nome_file = nomefilenuovo
                        Exit Do
                    End If
                    arc_num += 1
                Loop Until 1 = 2
            Else
                If Directory.Exists(attach_dir) = False Then Directory.CreateDirectory(attach_dir)
            End If

            attach_file = attach_dir & "\" & nome_file
            ppt_app.Visible = True
            ' Presentations.Add(True) opens the new presentation in a window before it is saved to
            ' attach_dir.
            ppt_presentation = ppt_app.Presentations.Add(True)
            ppt_presentation.SaveAs(attach_file, Microsoft.Office.Interop.PowerPoint.PpSaveAsFileType.ppSaveAsPresentation)
            metti_in_lista(nome_file, "NUOVO")
            clear_grid(DG_Nomi_File_arc)
            Carica_lista(tipo, codice, DG_Nomi_File_arc)
            ppt_presentation = Nothing
            ppt_app = Nothing
        ElseIf val_dialog_result = "PUBLISHER" Then 'apri documento publisher
            Dim pub_app As Microsoft.Office.Interop.Publisher.Application
            Dim pub_file As Microsoft.Office.Interop.Publisher.Document
            pub_app = CreateObject("Publisher.Application")
            nome_file = id_nuovo.T_Nome_file.Text & ".pub"
            Dim attach_file As String
            Dim arc_num As Integer
            attach_file = attach_dir & "\" & nome_file
            If File.Exists(attach_file) = True Then

                Dim estensione As String = ".pub"
                Dim nomefilenuovo As String = ""
                Dim new_nomefile As String
                Do
                    new_nomefile = "(" & arc_num & ")" & estensione
                    nomefilenuovo = nome_file.Replace(estensione, new_nomefile)
                    If Directory.Exists(attach_dir) = False Then Directory.CreateDirectory(attach_dir)
                    If File.Exists(attach_dir & "\" & nomefilenuovo) = False Then
                        nome_file = nomefilenuovo
                        Exit Do
                    End If
                    arc_num += 1
                Loop Until 1 = 2
            Else
                If Directory.Exists(attach_dir) = False Then Directory.CreateDirectory(attach_dir)
            End If
            attach_file = attach_dir & "\" & nome_file
            ' Publisher is not asked to add a document here; the branch saves whatever
            ' ActiveDocument the new instance exposes.
            pub_app.ActiveWindow.Visible = True
            pub_app.ActiveDocument.SaveAs(attach_file, Microsoft.Office.Interop.Publisher.PbFileFormat.pbFilePublication, True)
            metti_in_lista(nome_file, "NUOVO")
            clear_grid(DG_Nomi_File_arc)
            Carica_lista(tipo, codice, DG_Nomi_File_arc)
            pub_file = Nothing
            pub_app = Nothing
        ElseIf val_dialog_result = "WRITE" Then
            nome_file = id_nuovo.T_Nome_file.Text & ".odt"
            Dim attach_file As String
            Dim arc_num As Integer
            attach_file = attach_dir & "\" & nome_file
            If File.Exists(attach_file) = True Then

                Dim estensione As String = ".odt"
                Dim nomefilenuovo As String = ""
                Dim new_nomefile As String
                Do
                    new_nomefile = "(" & arc_num & ")" & estensione
                    nomefilenuovo = nome_file.Replace(estensione, new_nomefile)
                    If Directory.Exists(attach_dir) = False Then Directory.CreateDirectory(attach_dir)
                    If File.Exists(attach_dir & "\" & nomefilenuovo) = False Then
                        nome_file = nomefilenuovo
                        Exit Do
                    End If
                    arc_num += 1
                Loop Until 1 = 2
            Else
                If Directory.Exists(attach_dir) = False Then Directory.CreateDirectory(attach_dir)
            End If
            attach_file = attach_dir & "\" & nome_file
            Dim myFile As Object
            Dim myFileName As String
            OOoTools.ConnectOpenOffice()
            myFileName = "file:///" & attach_file.Replace("\", "/")
            myFile = OOoTools.StarDesktop.loadComponentFromURL("private:factory/swriter", "_blank", 0, _
                     OOoTools.dummyArray)
            myFile.storeToURL(myFileName, OOoTools.dummyArray)
            ' Waits 200 ms after storeToURL and before metti_in_lista reads the new file's dates.
            System.Threading.Thread.Sleep(200)
            metti_in_lista(nome_file, "NUOVO")
            clear_grid(DG_Nomi_File_arc)
            Carica_lista(tipo, codice, DG_Nomi_File_arc)
            ' The unsaved factory document is closed, and the stored file is reopened from its URL
            ' so the user works on the archived copy.
            myFile.Close(True)
            myFile = Nothing
            myFile = OOoTools.StarDesktop.loadComponentFromURL(myFileName, "_blank", 0, OOoTools.dummyArray)
            OOoTools.DisconnectOpenOffice(1)
        ElseIf val_dialog_result = "CALC" Then
            ' Same sequence as the Writer branch, using the scalc factory and an .ods name.
            nome_file = id_nuovo.T_Nome_file.Text & ".ods"
            Dim attach_file As String
            Dim arc_num As Integer
            attach_file = attach_dir & "\" & nome_file
            If File.Exists(attach_file) = True Then

                Dim estensione As String = ".ods"
                Dim nomefilenuovo As String = ""
                Dim new_nomefile As String
                Do
                    new_nomefile = "(" & arc_num & ")" & estensione
                    nomefilenuovo = nome_file.Replace(estensione, new_nomefile)
                    If Directory.Exists(attach_dir) = False Then Directory.CreateDirectory(attach_dir)
                    If File.Exists(attach_dir & "\" & nomefilenuovo) = False Then
                        nome_file = nomefilenuovo
                        Exit Do
                    End If
                    arc_num += 1
                Loop Until 1 = 2
            Else
                If Directory.Exists(attach_dir) = False Then Directory.CreateDirectory(attach_dir)
            End If
            attach_file = attach_dir & "\" & nome_file
            Dim myFile As Object
            Dim mySheet As Object
            Dim myFileName As String
            OOoTools.ConnectOpenOffice()
            myFileName = "file:///" & attach_file.Replace("\", "/")
            myFile = OOoTools.StarDesktop.loadComponentFromURL("private:factory/scalc", "_blank", 0, _
                     OOoTools.dummyArray)
            myFile.storeToURL(myFileName, OOoTools.dummyArray)
            System.Threading.Thread.Sleep(200)
            metti_in_lista(nome_file, "NUOVO")
            clear_grid(DG_Nomi_File_arc)
            Carica_lista(tipo, codice, DG_Nomi_File_arc)
            myFile.Close(True)
            myFile = Nothing
            myFile = OOoTools.StarDesktop.loadComponentFromURL(myFileName, "_blank", 0, OOoTools.dummyArray)
            mySheet = myFile.Sheets.getByIndex(0)
            OOoTools.DisconnectOpenOffice(1)
        End If

    End Sub


    ''' <summary>
    ''' Opens the selected row for editing. Column 10 chooses between the file association and a
    ''' named application. Unlike the double click, it does not recheck column 9, because CellEnter
    ''' disables the button for such rows.
    ''' </summary>
    Private Sub B_apri_doc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_apri_doc.Click
        Dim row As Integer = DG_Nomi_File_arc.CurrentRow.Index
        Dim nomeapp = DG_Nomi_File_arc.Rows(row).Cells(10).Value
        If Trim(nomeapp) = "" Then
            apri_doc_standard()
        Else
            apri_doc_nostandard(nomeapp)
        End If

    End Sub
    ''' <summary>
    ''' Rows flagged no_import (column 8) point to an external file whose full path is in column 6,
    ''' and it is opened in place. Other rows open the archived copy in attach_dir under the column
    ''' 0 name. Process.Start uses the shell association, and failures are only logged.
    ''' </summary>
    Sub apri_doc_standard()
        Dim row As Integer = DG_Nomi_File_arc.CurrentRow.Index
        nomefile_arc = DG_Nomi_File_arc.Item(0, row).Value.ToString
        Dim bnoimport = DG_Nomi_File_arc.Rows(row).Cells(8).Value
        If bnoimport Then nomefile_arc = DG_Nomi_File_arc.Item(6, row).Value.ToString
        Try
            If bnoimport Then
                Process.Start(nomefile_arc)
            Else
                Process.Start(attach_dir & "\" & nomefile_arc)
            End If
        Catch ex As Exception
            ' Line breaks in the exception text are collapsed to CR before logging.
            Dim my_msg = ex.ToString.Replace(vbCrLf, vbCr)
            Generale.WriteLog("Errore: " & my_msg & "-> " & nomefile_arc, "E", True, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' For external rows, the named application is launched through Shell with the quoted path, for
    ''' example nomeapp "C:\dir\x.frx", without waiting. Archived rows still open through the
    ''' association, so nomeapp is used only for external files.
    ''' </summary>
    Sub apri_doc_nostandard(ByVal nomeapp As String)
        Dim row As Integer = DG_Nomi_File_arc.CurrentRow.Index
        nomefile_arc = DG_Nomi_File_arc.Item(0, row).Value.ToString
        Dim bnoimport = DG_Nomi_File_arc.Rows(row).Cells(8).Value
        If bnoimport Then nomefile_arc = DG_Nomi_File_arc.Item(6, row).Value.ToString
        Try
            If bnoimport Then
                Shell(nomeapp & " " & Chr(34) & nomefile_arc & Chr(34), AppWinStyle.MinimizedFocus, False)
            Else
                Process.Start(attach_dir & "\" & nomefile_arc)
            End If
        Catch ex As Exception
            Dim my_msg = ex.ToString.Replace(vbCrLf, vbCr)
            Generale.WriteLog("Errore: " & my_msg & "-> " & nomefile_arc, "E", True, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Return
        End Try
    End Sub


    ''' <summary>
    ''' Asks for confirmation, then deletes the arc_doc row and its file through elimina_doc and
    ''' reloads. On Error Resume Next means a failing step does not stop the handler.
    ''' </summary>
    Private Sub B_del_doc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_del_doc.Click
        On Error Resume Next
        If Me.DG_Nomi_File_arc.CurrentCell.Value Is Nothing Then
            MsgBox("non c'è niente da cancellare")
            Exit Sub
        End If
        Dim row As Integer = DG_Nomi_File_arc.CurrentRow.Index
        ' The deletion key is nome_orig (full path, column 6) for external rows and nome_file
        ' otherwise. This matches the WHERE clause that elimina_doc picks from bnoimport.
        nomefile_arc = DG_Nomi_File_arc.Rows(row).Cells(0).Value
        Dim bnoimport As Boolean
        Dim noimport = DG_Nomi_File_arc.Rows(row).Cells(8).Value
        If noimport Then
            nomefile_arc = DG_Nomi_File_arc.Item(6, row).Value.ToString
            bnoimport = True
        Else
            bnoimport = False
        End If
        ' If this very document is staged for a single export, the extra warning explains that the
        ' export will be dropped. The shared exp_* state is cleared so no other form tries to
        ' import a deleted file.
        If nomefile_arc = exp_doc And exp_codice = m_codice And exp_tipo = m_tipo Then

            Dim elim As MsgBoxResult = MsgBox("Attenzione il documento è stato selezionato per l'esportazione" & Chr(13) & "Sei sicuro di voler eliminare il documento ?" & Chr(13) & "Confermando l'esportazione verrà annullata", MsgBoxStyle.YesNo, "Eliminazione Documento")
            If elim = MsgBoxResult.Yes Then
                elimina_doc(tipo, codice, nomefile_arc, bnoimport)
                clear_grid(DG_Nomi_File_arc)
                Carica_lista(tipo, codice, DG_Nomi_File_arc)
                import_scelta = False
                exp_one = False
                exp_codice = ""
                exp_tipo = ""
                exp_doc = ""
            Else
                Exit Sub
            End If
        Else
            Dim elim As MsgBoxResult = MsgBox("Sei sicuro di voler eliminare il documento ?", MsgBoxStyle.YesNo, "Eliminazione Documento")
            If elim = MsgBoxResult.Yes Then
                elimina_doc(tipo, codice, nomefile_arc, bnoimport)
                clear_grid(DG_Nomi_File_arc)
                Carica_lista(tipo, codice, DG_Nomi_File_arc)
            Else : Exit Sub
            End If
        End If

    End Sub

    ''' <summary>
    ''' Read-only view. Column 10 chooses the same standard or named-application path as the open
    ''' button.
    ''' </summary>
    Private Sub B_vedi_doc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_vedi_doc.Click
        Dim row As Integer = DG_Nomi_File_arc.CurrentRow.Index
        Dim nomeapp = DG_Nomi_File_arc.Rows(row).Cells(10).Value
        If Trim(nomeapp) = "" Then
            vedi_doc_standard()
        Else
            vedi_doc_nostandard(nomeapp)
        End If
    End Sub
    ''' <summary>
    ''' Copies the file into percorso\tmp and opens the copy, so changes never reach the archive.
    ''' For external rows the copy is named after the part after the last backslash, so
    ''' C:\dati\a.pdf is viewed as tmp\a.pdf.
    ''' </summary>
    Sub vedi_doc_standard()
        Dim row As Integer = DG_Nomi_File_arc.CurrentRow.Index
        nomefile_arc = DG_Nomi_File_arc.Rows(row).Cells(0).Value
        Dim bnoimport = DG_Nomi_File_arc.Rows(row).Cells(8).Value
        If bnoimport Then nomefile_arc = DG_Nomi_File_arc.Item(6, row).Value.ToString
        Dim nomefile As String = nomefile_arc.Substring(nomefile_arc.LastIndexOf("\") + 1)
        Try
            If bnoimport Then
                FileCopy(nomefile_arc, percorso & "\tmp\" & nomefile)
                Process.Start(percorso & "\tmp\" & nomefile)
            Else
                FileCopy(attach_dir & "\" & nomefile_arc, percorso & "\tmp\" & nomefile_arc)
                Process.Start(percorso & "\tmp\" & nomefile_arc)
            End If
        Catch ex As Exception
            Dim my_msg = ex.ToString.Replace(vbCrLf, vbCr)
            Generale.WriteLog("Errore: " & my_msg & "-> " & nomefile_arc, "E", True, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Return
        End Try
    End Sub
    ''' <summary>
    ''' For external rows it makes a tmp_ copy beside the original, plus a tmp_ .frt companion when
    ''' the file is .frx. It runs nomeapp on the copy, waits for it to exit, then deletes the
    ''' copies. Example: C:\r\rep.frx gives C:\r\tmp_rep.frx and C:\r\tmp_rep.frt.
    ''' </summary>
    Sub vedi_doc_nostandard(ByVal nomeapp As String)
        Dim row As Integer = DG_Nomi_File_arc.CurrentRow.Index
        nomefile_arc = DG_Nomi_File_arc.Item(0, row).Value.ToString
        Dim exten As String
        Dim bnoimport = DG_Nomi_File_arc.Rows(row).Cells(8).Value
        If bnoimport Then nomefile_arc = DG_Nomi_File_arc.Item(6, row).Value.ToString
        ' The extension is taken as the last four characters, the same assumption as in
        ' new_doc_model.
        exten = nomefile_arc.Substring(Len(nomefile_arc) - 4)
        Dim nomefilefrl As String = nomefile_arc.Replace(exten, ".frt")
        Dim nomefile_local As String
        Dim nomefilefrl_local As String
        Dim filename As String = nomefile_arc.Substring(nomefile_arc.LastIndexOf("\") + 1)
        Dim filename_local As String = "tmp_" & filename
        ' Replace acts on the whole path, so every occurrence of the file name text in the folder
        ' part is also prefixed.
        nomefile_local = nomefile_arc.Replace(filename, filename_local)
        nomefilefrl_local = nomefile_local.Replace(exten, ".frt")
        Try
            If bnoimport Then
                If exten = ".frx" Then FileCopy(nomefilefrl, nomefilefrl_local)
                FileCopy(nomefile_arc, nomefile_local)
                ' Wait=True blocks this form until the application exits. Only then are the
                ' temporary copies deleted.
                Shell(nomeapp & " " & Chr(34) & nomefile_local & Chr(34), AppWinStyle.MinimizedFocus, True)
                Kill(nomefile_local)
                If File.Exists(nomefilefrl_local) Then Kill(nomefilefrl_local)
            Else
                Process.Start(attach_dir & "\" & nomefile_arc)
            End If
        Catch ex As Exception
            Dim my_msg = ex.ToString.Replace(vbCrLf, vbCr)
            Generale.WriteLog("Errore: " & my_msg & "-> " & nomefile_arc, "E", True, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Return
        End Try

    End Sub
    ''' <summary>
    ''' Only records the choice in the shared exp_* variables. No file is moved until a form for
    ''' another tipo/codice accepts Dialog_import, and the column 0 name becomes exp_doc.
    ''' </summary>
    Private Sub B_esporta_doc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_esporta_doc.Click
        If Me.DG_Nomi_File_arc.CurrentCell.Value Is Nothing Then
            MsgBox("non c'è niente da esportare")
            Exit Sub
        End If
        Dim row As Integer = DG_Nomi_File_arc.CurrentRow.Index
        nomefile_arc = DG_Nomi_File_arc.Rows(row).Cells(0).Value
        Dim esp As MsgBoxResult = MsgBox("Sei sicuro di voler esportare il documento ?", MsgBoxStyle.YesNo, "Esportazione Documento")
        If esp = MsgBoxResult.Yes Then
            exp_one = True
            exp_all = False
            exp_codice = codice
            exp_tipo = tipo
            exp_doc = nomefile_arc
            ' Makes this form reload its grid on a later mouse enter, once the other form has
            ' cleared exp_one.
            da_aggiornare = True
        End If

    End Sub

    ''' <summary>
    ''' Stages every document of this record. exp_doc is left empty because importa_all reads the
    ''' file list from arc_doc itself.
    ''' </summary>
    Private Sub B_esporta_all_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_esporta_all.Click
        If DG_Nomi_File_arc.RowCount < 1 Then
            MsgBox("non c'è niente da esportare")
            Exit Sub
        End If
        Dim esp As MsgBoxResult = MsgBox("Sei sicuro di voler esportare i documenti ?", MsgBoxStyle.YesNo, "Esportazione Documento")
        If esp = MsgBoxResult.Yes Then
            exp_all = True
            exp_one = False
            exp_codice = codice
            exp_tipo = tipo
            exp_doc = ""
            da_aggiornare = True
        End If

    End Sub

    ''' <summary>
    ''' Saves the notes of every grid row after any cell edit, not just the edited one.
    ''' </summary>
    Private Sub DG_Nomi_File_arc_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DG_Nomi_File_arc.CellEndEdit
        Aggiorna_note(DG_Nomi_File_arc)
    End Sub

    ''' <summary>
    ''' Per-row flags override the buttons. Flag 7 disables delete, flag 8 disables both exports,
    ''' and flag 9 disables open. When a flag is clear, the button is re-enabled only if the
    ''' matching form-level flag allows it. When no row flag is set, normal_state_button reapplies
    ''' the UserMode checks.
    ''' </summary>
    Private Sub DG_Nomi_File_arc_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DG_Nomi_File_arc.CellEnter
        Dim row As Integer = DG_Nomi_File_arc.CurrentRow.Index
        Dim bnodel = DG_Nomi_File_arc.Rows(row).Cells(7).Value
        Dim bnoimport = DG_Nomi_File_arc.Rows(row).Cells(8).Value
        Dim bnomod = DG_Nomi_File_arc.Rows(row).Cells(9).Value
        If bnodel Then
            B_del_doc.Enabled = False
        ElseIf Not no_delete_doc Then
            B_del_doc.Enabled = True
        End If
        If bnoimport Then
            B_esporta_doc.Enabled = False
            B_esporta_all.Enabled = False
        Else
            If Not no_import_doc Then B_esporta_doc.Enabled = True
            If Not no_import_doc Then B_esporta_all.Enabled = True
        End If
        If bnomod Then
            B_apri_doc.Enabled = False
        ElseIf Not no_modify_doc Then
            B_apri_doc.Enabled = True
        End If

        If Not bnodel And Not bnoimport And Not bnomod Then
            normal_state_button()
        End If
    End Sub

    ''' <summary>
    ''' The drag handlers act only while AllowDrop is true, which Button1 toggles and Load turns
    ''' off.
    ''' </summary>
    Private Sub DG_Nomi_File_arc_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DG_Nomi_File_arc.DragDrop
        If DG_Nomi_File_arc.AllowDrop = True Then
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                ' Assign the files to an array.
                Dim files() As String = _
                    CType(e.Data.GetData(DataFormats.FileDrop),  _
                          String())
                ' Loop through the array.
                Dim i As Integer
                For i = 0 To files.Length - 1
                    Dim fQuery As System.IO.FileInfo
                    fQuery = My.Computer.FileSystem.GetFileInfo _
                        (files(i).ToString)
                    MsgBox("INSERT INTO tblSheepGroupPhotos" _
                        & "(Filename) " & "VALUES('" _
                        & fQuery.Name & "';")
                Next i
            End If
        End If
    End Sub

    ''' <summary>
    ''' Accepts a drag only when it carries file names.
    ''' </summary>
    Private Sub DG_Nomi_File_arc_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DG_Nomi_File_arc.DragEnter
        If DG_Nomi_File_arc.AllowDrop = True Then
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                e.Effect = DragDropEffects.All

            End If

        End If

    End Sub

    ''' <summary>
    ''' Starts a Move drag of the selected cells when dropping is enabled.
    ''' </summary>
    Private Sub DG_Nomi_File_arc_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DG_Nomi_File_arc.MouseDown
        If DG_Nomi_File_arc.AllowDrop = True Then
            If DG_Nomi_File_arc.SelectedCells Is Nothing Then
                Exit Sub
            Else
                DG_Nomi_File_arc.DoDragDrop(DG_Nomi_File_arc.SelectedCells,  _
                    DragDropEffects.Move)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Deferred reload after an export. It runs only while da_aggiornare is set and both shared
    ''' export flags have been cleared, which happens when another form consumes the export.
    ''' </summary>
    Private Sub DG_Nomi_File_arc_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG_Nomi_File_arc.MouseEnter
        If da_aggiornare And Not exp_one And Not exp_all Then
            clear_grid(DG_Nomi_File_arc)
            Carica_lista(m_tipo, m_codice, DG_Nomi_File_arc)
            da_aggiornare = False
        End If
    End Sub

    ''' <summary>
    ''' Rows.Add in Carica_lista and Rows.Clear both raise row events, so the buttons are
    ''' re-evaluated after every change in row count.
    ''' </summary>
    Private Sub DG_Nomi_File_arc_RowsAdded(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles DG_Nomi_File_arc.RowsAdded
        rows_changed()
    End Sub

    Private Sub DG_Nomi_File_arc_RowsRemoved(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles DG_Nomi_File_arc.RowsRemoved
        rows_changed()
    End Sub
    ''' <summary>
    ''' Same rule as at the end of Load: with zero rows, the buttons that need a selected row are
    ''' turned off after normal_state_button.
    ''' </summary>
    Sub rows_changed()
        If DG_Nomi_File_arc.RowCount > 0 Then
            normal_state_button()
        Else
            normal_state_button()
            B_del_doc.Enabled = False
            B_apri_doc.Enabled = False
            B_vedi_doc.Enabled = False
            B_esporta_doc.Enabled = False
            B_esporta_all.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Same deferred reload as the grid's MouseEnter, triggered when the pointer enters the form
    ''' itself.
    ''' </summary>
    Private Sub Form1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        If da_aggiornare And Not exp_one And Not exp_all Then
            clear_grid(DG_Nomi_File_arc)
            Carica_lista(m_tipo, m_codice, DG_Nomi_File_arc)
            da_aggiornare = False
            Console.WriteLine("da aggiornare: " & da_aggiornare)
            Console.WriteLine(Me.Text)
        End If
    End Sub

    Private Sub B_apri_doc_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles B_apri_doc.MouseEnter
        ToolTip1.SetToolTip(B_apri_doc, "Apri il documento selezionato con possibilità di salvare le modifiche")

    End Sub
    Private Sub B_del_doc_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles B_del_doc.MouseEnter
        ToolTip1.SetToolTip(B_del_doc, "Cancella il documento selezionato")

    End Sub
    Private Sub B_importa_doc_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles B_importa_doc.MouseEnter
        ToolTip1.SetToolTip(B_importa_doc, "Importa un documento dal disco")
    End Sub

    Private Sub B_importa_con_nome_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles B_importa_con_nome.MouseEnter
        ToolTip1.SetToolTip(B_importa_con_nome, "Importa documento con nome a vostra scelta")
    End Sub
    Private Sub B_esci_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles B_esci.MouseEnter
        ToolTip1.SetToolTip(B_esci, "Esci da archiviazione documentale")
    End Sub

    Private Sub B_vedi_doc_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles B_vedi_doc.MouseEnter
        ToolTip1.SetToolTip(B_vedi_doc, "Apri il documento, le modifiche non verranno salvate")
    End Sub
    Private Sub B_new_doc_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles B_new_doc.MouseEnter
        ToolTip1.SetToolTip(B_new_doc, "Crea un nuovo documento archiviato a questa scheda")
    End Sub
    Private Sub B_esporta_doc_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles B_esporta_doc.MouseEnter
        ToolTip1.SetToolTip(B_esporta_doc, "Esporta un documento in un'altra scheda togliendola dall'attuale")
    End Sub
    Private Sub B_esporta_all_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles B_esporta_all.MouseEnter
        ToolTip1.SetToolTip(B_esporta_all, "Esporta tutti i documenti in un'altra scheda togliendoli dall'attuale")
    End Sub

    ''' <summary>
    ''' For each arc_doc row of the given tipo/codice, it reads the file's dates from disk: the
    ''' archived copy, or the original path when no_import is nonzero. It writes the last-write time
    ''' back to data_last and adds a grid row in the column order the other handlers index. The
    ''' exception path logs the SQL and returns False.
    ''' </summary>
    Function Carica_lista(ByVal tipo As String, ByRef codice As String, ByRef _grid As DataGridView)
        Dim sql, sql1, errore As String
        Dim i As Integer
        Dim record As Collection
        Dim array1 As ArrayList
        Dim s_app As SQLVFP.SQLVFP
        Dim nomefile As String = ""
        Dim datamodif As String = ""
        Dim dataorig As String = ""
        Dim nomefileorig As String = ""
        Dim noteout As String = ""
        Dim utente As String = ""
        Dim macchina As String = ""
        ' The flags are read as integers, so a nonzero value counts as true when the grid cells
        ' are later tested.
        Dim no_import, no_delete, no_modify As Integer
        Dim nome_app As String = ""
        Dim modello As String = ""
        Try
            s_app = New SQLVFP.SQLVFP
            s_app.InstanziaOdbc(tablePath)
            s_app.ApriConnessioneOdbc()
            sql = "select nome_file, data_creaz, data_last, nome_orig, note_doc, utente, macchina, no_delete, no_import, no_modify, nome_app, modello from arc_doc where tipo=? and codice=?"
            array1 = s_app.executeSQLQueryOdbc(sql, False, tipo, codice)
            nomefile = ""
            datamodif = ""
            dataorig = ""
            nomefileorig = ""
            noteout = ""
            utente = ""
            macchina = ""
            no_delete = 0
            no_import = 0
            no_modify = 0
            nome_app = ""
            modello = ""
            If array1 Is Nothing = False Then
                If array1.Count > 0 Then
                    i = 0
                    For i = 0 To array1.Count - 1
                        record = array1.Item(i)
                        nomefile = record.Item("nome_file")
                        nomefileorig = record.Item("nome_orig")
                        datamodif = record.Item("data_creaz")
                        noteout = record.Item("note_doc")
                        utente = record.Item("utente")
                        macchina = record.Item("macchina")
                        no_delete = record.Item("no_delete")
                        no_import = record.Item("no_import")
                        no_modify = record.Item("no_modify")
                        nome_app = record.Item("nome_app")
                        modello = record.Item("modello")
                        If no_import = 0 Then
                            ' leggi_date_file puts the creation time into datamodif and the
                            ' last-write time into dataorig. Grid column 2 therefore shows the
                            ' creation time and column 3 the last write.
                            leggi_date_file(attach_dir & "\" & nomefile, datamodif, dataorig)
                        Else
                            leggi_date_file(nomefileorig, datamodif, dataorig)
                        End If
                        ' The time part is taken from character 10 onward of the date string and
                        ' appended to the date text from ToUtils.getDataForTO, with dots turned
                        ' into colons. For example, a tail of " 14.22.07" becomes " 14:22:07".
                        Dim data_file As Date = dataorig
                        Dim s_dataorig As String = ToUtils.getDataForTO(data_file)
                        s_dataorig = s_dataorig & dataorig.Substring(10)
                        s_dataorig = s_dataorig.Replace(".", ":")
                        ' The timestamp is inlined between braces as a date literal, while the key
                        ' values stay as ? parameters.
                        sql1 = "update arc_doc SET data_last={" & s_dataorig & "} where nome_file=? and tipo=? and codice=?"
                        s_app.executeSQLQueryOdbc(sql1, False, nomefile, tipo, codice)
                        _grid.Rows.Add(nomefile, noteout, datamodif, dataorig, utente, macchina, nomefileorig, no_delete, no_import, no_modify, nome_app, modello)
                    Next

                End If
            Else
                errore = "ERRORE non ci sono strutture"
            End If
            If s_app.getLastError Is Nothing = False Then
                Generale.WriteLog("Errore: " & s_app.getLastError, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
                Carica_lista = False
                Generale.WriteLog("sottoprocesso Carica_lista terminato" & vbCr, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            End If
            s_app.ChiudiConnessioneOdbc()
            s_app = Nothing
        Catch ex As Exception
            s_app.disposeAll()
            Generale.WriteLog("Errore: " & ex.ToString & "-> " & sql, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Carica_lista = False
            Generale.WriteLog("sottoprocesso Carica_lista terminato" & vbCr, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Exit Function
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Inserts a new arc_doc row for a file already placed in attach_dir. The dates are read from
    ''' the file itself, the note is empty, all three flags are 0, and nome_app and modello are a
    ''' single space. The current user and PC_Name are stored as well.
    ''' </summary>
    Function metti_in_lista(ByRef nomefile As String, ByRef nomefileorig As String)
        Dim sql, s_datacreaz, s_datamodif, errore As String
        Dim data_creaz, data_modif As Date
        Dim s_app As SQLVFP.SQLVFP
        Dim datamodif As String = ""
        Dim datacreaz As String = ""
        ' The file must already exist under attach_dir, because its dates are read before the
        ' insert.
        leggi_date_file(attach_dir & "\" & nomefile, datacreaz, datamodif)
        data_creaz = datacreaz
        s_datacreaz = ToUtils.getDataForTO(data_creaz)
        s_datacreaz = s_datacreaz & datacreaz.Substring(10)
        s_datacreaz = s_datacreaz.Replace(".", ":")
        data_modif = datamodif
        s_datamodif = ToUtils.getDataForTO(data_modif)
        s_datamodif = s_datamodif & datamodif.Substring(10)
        s_datamodif = s_datamodif.Replace(".", ":")
        Try
            s_app = New SQLVFP.SQLVFP
            s_app.InstanziaOdbc(tablePath)
            s_app.ApriConnessioneOdbc()
            ' Chr(34) pairs produce "" for the empty note and " " for nome_app and modello.
            sql = "insert into arc_doc (tipo, codice, nome_file, data_creaz, data_last, nome_orig, note_doc, utente, macchina, no_delete, no_import,no_modify,nome_app,modello) values (?, ?, ?, {" & s_datacreaz & "}, {" & s_datamodif & "}, ?, " & Chr(34) & Chr(34) & ",?, ?,0,0,0," & Chr(34) & " " & Chr(34) & "," & Chr(34) & " " & Chr(34) & ")"
            s_app.executeSQLnoQueryOdbc(sql, tipo, codice, nomefile, nomefileorig, Utente, PC_Name)
            If s_app.getLastError Is Nothing = False Then
                Generale.WriteLog("Errore: " & s_app.getLastError, "E", True, Prefisso_log, S_log, T_log, percorso, Mia_App)
                metti_in_lista = False
                Generale.WriteLog("sottoprocesso metti_in_lista terminato" & vbCr, "E", True, Prefisso_log, S_log, T_log, percorso, Mia_App)
            End If
            s_app.ChiudiConnessioneOdbc()
            s_app = Nothing
        Catch ex As Exception
            s_app.disposeAll()
            Generale.WriteLog("Errore: " & ex.ToString & "-> " & sql, "E", True, Prefisso_log, S_log, T_log, percorso, Mia_App)
            metti_in_lista = False
            Generale.WriteLog("sottoprocesso metti_in_lista terminato" & vbCr, "E", True, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Exit Function
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Moves an existing arc_doc row from the exporting record to this one. It matches on exp_doc,
    ''' exp_tipo and exp_codice and sets the current tipo, codice and the nome_file field, which
    ''' importa may already have renamed.
    ''' </summary>
    Function exp_in_lista(ByRef nomefile As String, ByRef nomefileorig As String)
        Dim sql, s_datacreaz, s_datamodif, errore As String
        Dim s_app As SQLVFP.SQLVFP

        Try
            s_app = New SQLVFP.SQLVFP
            s_app.InstanziaOdbc(tablePath)
            s_app.ApriConnessioneOdbc()
            sql = "update arc_doc SET tipo = ?,codice= ?,nome_file=? where nome_file= ? and tipo=? and codice=?"
            s_app.executeSQLnoQueryOdbc(sql, tipo, codice, nome_file, exp_doc, exp_tipo, exp_codice)
            If s_app.getLastError Is Nothing = False Then
                Generale.WriteLog("Errore: " & s_app.getLastError, "E", True, Prefisso_log, S_log, T_log, percorso, Mia_App)
                exp_in_lista = False
                Generale.WriteLog("sottoprocesso exp_in_lista terminato" & vbCr, "E", True, Prefisso_log, S_log, T_log, percorso, Mia_App)
            End If
            s_app.ChiudiConnessioneOdbc()
            s_app = Nothing
        Catch ex As Exception
            s_app.disposeAll()
            Generale.WriteLog("Errore: " & ex.ToString & "-> " & sql, "E", True, Prefisso_log, S_log, T_log, percorso, Mia_App)
            exp_in_lista = False
            Generale.WriteLog("sottoprocesso exp_in_lista terminato" & vbCr, "E", True, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Exit Function
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Writes each row's column 1 note to arc_doc under the column 0 file name, one UPDATE per row.
    ''' Empty cells store "" and CRLF is stored as CR.
    ''' </summary>
    Function Aggiorna_note(ByRef _grid As DataGridView)
        Dim sql As String
        Dim array1 As ArrayList
        Dim s_app As SQLVFP.SQLVFP
        Dim nomefile As String
        Dim note_out As String
        Dim lastrow As Integer
        Dim y As Integer
        Try
            s_app = New SQLVFP.SQLVFP
            s_app.InstanziaOdbc(tablePath)
            s_app.ApriConnessioneOdbc()
            note_out = ""
            nomefile = ""
            lastrow = _grid.RowCount - 1
            For y = 0 To lastrow
                nomefile = _grid.Item(0, y).Value.ToString
                If _grid.Item(1, y).Value Is Nothing Then
                    note_out = ""
                Else
                    note_out = _grid.Item(1, y).Value.ToString
                    note_out = note_out.Replace(vbCrLf, vbCr)
                End If
                sql = "update arc_doc SET note_doc=? where nome_file= ? and tipo=? and codice=?"
                array1 = s_app.executeSQLQueryOdbc(sql, False, note_out, nomefile, tipo, codice)
            Next
            If s_app.getLastError Is Nothing = False Then
                Generale.WriteLog("Errore: " & s_app.getLastError, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
                Aggiorna_note = False
                Generale.WriteLog("sottoprocesso aggiorna_note terminato" & vbCr, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            End If
            s_app.ChiudiConnessioneOdbc()
            s_app = Nothing
        Catch ex As Exception
            s_app.disposeAll()
            Generale.WriteLog("Errore: " & ex.ToString & "-> " & sql, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Aggiorna_note = False
            Generale.WriteLog("sottoprocesso aggiorna_note terminato" & vbCr, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Exit Function
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Updates arcdocpath in usr_prefs with last_path. There is no WHERE clause, so every row of
    ''' that table is changed, and the table is opened at table_path instead of tablePath.
    ''' </summary>
    Function Aggiorna_prefs(ByVal table_path As String)
        Dim sql As String
        Dim array1 As ArrayList
        Dim s_app As SQLVFP.SQLVFP
        Try
            s_app = New SQLVFP.SQLVFP
            s_app.InstanziaOdbc(table_path)
            s_app.ApriConnessioneOdbc()
            sql = "update usr_prefs SET arcdocpath=?"
            array1 = s_app.executeSQLQueryOdbc(sql, False, last_path)
            If s_app.getLastError Is Nothing = False Then
                Generale.WriteLog("Errore: " & s_app.getLastError, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
                Aggiorna_prefs = False
                Generale.WriteLog("sottoprocesso aggiorna_prefs terminato" & vbCr, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            End If
            s_app.ChiudiConnessioneOdbc()
            s_app = Nothing
        Catch ex As Exception
            s_app.disposeAll()
            Generale.WriteLog("Errore: " & ex.ToString & "-> " & sql, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Aggiorna_prefs = False
            Generale.WriteLog("sottoprocesso aggiorna_prefs terminato" & vbCr, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Exit Function
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Rows.Clear empties the grid on the first pass, so later passes find nothing to remove. With
    ''' zero rows the loop body does not run.
    ''' </summary>
    Sub clear_grid(ByRef _grid As DataGridView)
        Dim nr As Integer
        Dim num_note As Integer
        num_note = _grid.RowCount - 1
        For nr = 0 To num_note
            _grid.Rows.Clear()
        Next

    End Sub
    ''' <summary>
    ''' Deletes the arc_doc row and then the file. For external rows it deletes the original path,
    ''' plus its .frt companion for .frx files. Otherwise it deletes the copy in attach_dir.
    ''' Generale.mykill receives the path and a display name.
    ''' </summary>
    Function elimina_doc(ByRef tipo, ByRef codice, ByRef nome, ByVal noimport)
        Dim sql As String
        Dim array1 As ArrayList
        Dim s_app As SQLVFP.SQLVFP
        Dim exten As String
        Dim filename, frl, namefilefrl
        Try
            s_app = New SQLVFP.SQLVFP
            s_app.InstanziaOdbc(tablePath)
            s_app.ApriConnessioneOdbc()
            ' External rows are matched on nome_orig because their key is the full original path.
            ' Archived rows are matched on nome_file.
            If noimport Then
                sql = "delete from arc_doc where tipo=? and codice=? and nome_orig= ?"
            Else
                sql = "delete from arc_doc where tipo=? and codice=? and nome_file= ?"
            End If
            array1 = s_app.executeSQLQueryOdbc(sql, False, tipo, codice, nome)
            If noimport Then
                filename = nome.Substring(nome.LastIndexOf("\") + 1)
                exten = nome.Substring(Len(nome) - 4)
                If exten = ".frx" Then
                    frl = nome.Replace(exten, ".frt")
                    namefilefrl = frl.Substring(nome.LastIndexOf("\") + 1)
                    Generale.mykill(frl, filename, 0)
                End If
                Generale.mykill(nome, filename, 0)
            Else
                Generale.mykill(attach_dir & "\" & nome, nome, 0)
            End If

            If s_app.getLastError Is Nothing = False Then
                Generale.WriteLog("Errore: " & s_app.getLastError, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
                Generale.WriteLog("sottoprocesso Carica_lista terminato" & vbCr, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            End If
            s_app.ChiudiConnessioneOdbc()
            s_app = Nothing
        Catch ex As Exception
            s_app.disposeAll()
            Generale.WriteLog("Errore: " & ex.ToString & "-> " & sql, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Generale.WriteLog("sottoprocesso Carica_lista terminato" & vbCr, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Imports every document of the exporting record. For each arc_doc name it calls importa on
    ''' the file in the exporter's folder, then repoints the row to this tipo/codice.
    ''' </summary>
    Sub importa_all()
        Dim sql, sql1, errore As String
        Dim i As Integer
        Dim record As Collection
        Dim array1 As ArrayList
        Dim s_app As SQLVFP.SQLVFP
        Try
            s_app = New SQLVFP.SQLVFP
            s_app.InstanziaOdbc(tablePath)
            s_app.ApriConnessioneOdbc()
            sql = "select nome_file from arc_doc where tipo=? and codice=?"
            array1 = s_app.executeSQLQueryOdbc(sql, False, exp_tipo, exp_codice)
            If array1 Is Nothing = False Then
                If array1.Count > 0 Then
                    For i = 0 To array1.Count - 1
                        record = array1.Item(i)
                        ' Both fields are set before importa. nome_file may be renamed inside it,
                        ' while exp_doc keeps the old name used to find the row.
                        nome_file = record.Item("nome_file")
                        exp_doc = nome_file
                        Dim file_orig As String = percorso & "\attachments\Archiviazione Documentale\" & exp_tipo & "\" & exp_codice & "\" & nome_file
                        ' exp_all is still true during this loop, since the caller clears it
                        ' afterwards. importa therefore renames collisions automatically, deletes
                        ' each source without asking, and skips exp_in_lista, leaving the update
                        ' below to move the row.
                        importa(file_orig)
                        sql1 = "update arc_doc SET tipo = ?,codice= ?,nome_file=? where nome_file= ? and tipo=? and codice=?"
                        s_app.executeSQLnoQueryOdbc(sql1, tipo, codice, nome_file, exp_doc, exp_tipo, exp_codice)
                    Next
                End If
            Else
                errore = "ERRORE non ci sono strutture"
            End If
            If s_app.getLastError Is Nothing = False Then
                Generale.WriteLog("Errore: " & s_app.getLastError, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
                Generale.WriteLog("sottoprocesso importa_all terminato" & vbCr, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            End If
            s_app.ChiudiConnessioneOdbc()
            s_app = Nothing
        Catch ex As Exception
            s_app.disposeAll()
            Generale.WriteLog("Errore: " & ex.ToString & "-> " & sql, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Generale.WriteLog("sottoprocesso importa_all terminato" & vbCr, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Return
        End Try
    End Sub
    ''' <summary>
    ''' Copies file_orig into attach_dir under nome_file, which must already hold the bare name. It
    ''' exits at once when that name is empty. After copying it registers the file, reloads the grid
    ''' and deletes or offers to delete the source.
    ''' </summary>
    Sub importa(ByVal file_orig)
        Dim n As Integer = 2
        Dim estensione As String = ""
        Dim nome_file_new As String = ""
        Dim new_nome_file As String = ""
        If nome_file = "" Then Exit Sub
        estensione = Path.GetExtension(nome_file)
        ' On a name collision the copy gets "(n)" before the extension, with n starting at 2.
        ' During an accepted export this happens automatically; otherwise the user must confirm,
        ' and No aborts with nothing copied. Example: nota.txt taken gives nota(2).txt, then
        ' nota(3).txt.
        If File.Exists(attach_dir & "\" & nome_file) = True Then
            If exp_all Or exp_one Then
                Do
                    new_nome_file = "(" & n & ")" & estensione
                    ' Without an extension the suffix is appended, so nota becomes nota(2).
                    nome_file_new = If(estensione = "", nome_file & new_nome_file, nome_file.Replace(estensione, new_nome_file))

                    If Directory.Exists(attach_dir) = False Then Directory.CreateDirectory(attach_dir)
                    If File.Exists(attach_dir & "\" & nome_file_new) = False Then
                        FileCopy(file_orig, attach_dir & "\" & nome_file_new)
                        ' The chosen name is stored back in the field so the database update and
                        ' the later steps use it.
                        nome_file = nome_file_new
                        Exit Do
                    End If
                    n += 1
                Loop Until 1 = 2
            Else
                If MsgBox("Documento presente proseguo ?", MsgBoxStyle.YesNo, "Esistenza Documento") = MsgBoxResult.Yes Then
                    Do
                        new_nome_file = "(" & n & ")" & estensione
                        nome_file_new = If(estensione = "", nome_file & new_nome_file, nome_file.Replace(estensione, new_nome_file))

                        If Directory.Exists(attach_dir) = False Then Directory.CreateDirectory(attach_dir)
                        If File.Exists(attach_dir & "\" & nome_file_new) = False Then
                            FileCopy(file_orig, attach_dir & "\" & nome_file_new)
                            nome_file = nome_file_new
                            Exit Do
                        End If
                        n += 1
                    Loop Until 1 = 2
                Else
                    Exit Sub
                End If
            End If

        Else
            If Directory.Exists(attach_dir) = False Then Directory.CreateDirectory(attach_dir)
            FileCopy(file_orig, attach_dir & "\" & nome_file)
        End If
        ' Accepted single export: the existing row is moved through exp_in_lista. Accepted full
        ' export: importa_all moves the rows itself. Every other import inserts a new row.
        If (exp_one Or exp_all) And import_scelta Then
            If exp_one Then
                exp_in_lista(nome_file, file_orig)
            End If
        Else
            metti_in_lista(nome_file, file_orig)
        End If
        clear_grid(DG_Nomi_File_arc)
        Carica_lista(tipo, codice, DG_Nomi_File_arc)
        ' During an accepted export the exported source is always removed. A normal import asks
        ' first.
        If (exp_all Or exp_one) And import_scelta Then
            Generale.mykill(file_orig, nome_file, 0)
        Else
            If MsgBox("Cancello il file d'origine?", MsgBoxStyle.YesNo, "Eliminazione Origine") = MsgBoxResult.Yes Then Generale.mykill(file_orig, nome_file, 0)
        End If
    End Sub
    ''' <summary>
    ''' Imports a file under a new name chosen in a Save dialog opened in attach_dir. The chosen
    ''' name always takes the source's extension: a source report.doc saved as nuovo.txt becomes
    ''' nuovo.doc, and a name without a dot gets the extension appended. The source file is kept.
    ''' </summary>
    Sub importa_con_nome()
        Dim estensione As String = ""
        Dim new_estensione As String = ""
        Dim estensione_vecchia As String = ""
        Dim file_orig As String = ""
        nome_file = importa_file(file_orig)
        If nome_file = "" Then Exit Sub
        estensione = Path.GetExtension(nome_file)
        Dim nome_n As String
        Do

            nome_n = salva_file(estensione)
            ' An empty name means the dialog was cancelled, so nothing is copied or registered.
            If nome_n = "" Then Exit Sub
            ' The check is > 0, so a name whose only dot is its first character gets the extension
            ' appended rather than replaced.
            If nome_n.LastIndexOf(".") > 0 Then
                estensione_vecchia = nome_n.Substring(nome_n.LastIndexOf("."))
                ' Replace swaps every occurrence of the old extension text, not only the trailing
                ' one.
                nome_n = nome_n.Replace(estensione_vecchia, estensione)
            Else
                nome_n = nome_n & estensione
            End If
            ' A taken name shows a message and reopens the dialog. The loop ends only after a
            ' successful copy or a cancel.
            If File.Exists(attach_dir & "\" & nome_n) = True Then
                MsgBox("Documento presente", MsgBoxStyle.Information, "Esistenza Documento")
            Else
                If Directory.Exists(attach_dir) = False Then Directory.CreateDirectory(attach_dir)
                FileCopy(file_orig, attach_dir & "\" & nome_n)
                metti_in_lista(nome_n, file_orig)
                Exit Do
            End If
        Loop Until 1 = 2
        clear_grid(DG_Nomi_File_arc)
        Carica_lista(tipo, codice, DG_Nomi_File_arc)
    End Sub
    ''' <summary>
    ''' Shows an open dialog starting at last_path and returns the bare file name. It sets file_orig
    ''' by reference and updates last_path to the folder with its trailing backslash. Example:
    ''' C:\in\a.pdf gives last_path C:\in\ and returns a.pdf. On Cancel it returns "" and leaves
    ''' file_orig unchanged.
    ''' </summary>
    Public Function importa_file(ByRef file_orig As String)
        Dim strFileName As String
        Dim p As Integer = 0
        ' The working directory is saved and restored around the dialog.
        Dim savedir As String = Directory.GetCurrentDirectory()
        Dim dialog As New OpenFileDialog
        strFileName = ""
        With dialog
            .Filter = "Tutti (*.*)|*.*"
            .FilterIndex = 1
            .InitialDirectory = last_path
            .Title = "Scegli File"
            .CheckFileExists = True
            .Multiselect = False

        End With
        If dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            file_orig = dialog.FileName
            p = file_orig.LastIndexOf("\") + 1
            last_path = file_orig.Substring(0, p)
            strFileName = file_orig.Substring(p)
            dialog = Nothing
        End If
        Directory.SetCurrentDirectory(savedir)
        Return strFileName
    End Function
    ''' <summary>
    ''' Save dialog limited to the given extension, starting in attach_dir. It returns only the bare
    ''' name, or "" on Cancel.
    ''' </summary>
    Public Function salva_file(ByVal estensione As String)
        Dim strFileName As String
        Dim p As Integer = 0
        Dim savedir As String = Directory.GetCurrentDirectory()
        Dim dialog As New SaveFileDialog
        strFileName = ""
        With dialog
            .Filter = "(*" & estensione & ")|*" & estensione
            .FilterIndex = 1
            .InitialDirectory = attach_dir & "\"
            .Title = "Salva con nome"
            .CheckFileExists = False
            ' Overwrite prompting is off because importa_con_nome checks for an existing file
            ' itself and asks again.
            .OverwritePrompt = False
            ' Mid drops the leading dot, so ".doc" becomes "doc" as DefaultExt expects.
            .DefaultExt = Mid(estensione, 2)
        End With
        If dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            strFileName = dialog.FileName
            p = strFileName.LastIndexOf("\") + 1
            strFileName = strFileName.Substring(p)
            dialog = Nothing
        End If
        Directory.SetCurrentDirectory(savedir)
        Return strFileName
    End Function
    ''' <summary>
    ''' Returns through the untyped ByRef parameters the file's CreationTime and LastWriteTime.
    ''' Callers pass String variables, so Visual Basic converts these Date values to text on the way
    ''' back.
    ''' </summary>
    Function leggi_date_file(ByVal nome, ByRef mdata_creaz, ByRef mdata_last)
        Dim omyfile As FileInfo = New FileInfo(nome)
        mdata_creaz = omyfile.CreationTime
        mdata_last = omyfile.LastWriteTime
    End Function
    ''' <summary>
    ''' Only turns buttons on, never off, so callers disable afterwards whatever must stay off.
    ''' Delete, open and both exports also need UserMode &gt; 0, view is always enabled, and the
    ''' import buttons ignore UserMode. New-document creation needs at least one of the
    ''' application-present flags and no no_add_doc.
    ''' </summary>
    Private Sub normal_state_button()
        If UserMode > 0 And Not no_delete_doc Then B_del_doc.Enabled = True
        If UserMode > 0 And Not no_modify_doc Then B_apri_doc.Enabled = True
        B_vedi_doc.Enabled = True
        If UserMode > 0 And Not no_import_doc Then B_esporta_doc.Enabled = True
        If UserMode > 0 And Not no_import_doc Then B_esporta_all.Enabled = True

        If Not no_import_doc Then B_importa_doc.Enabled = True
        If Not no_import_doc Then B_importa_con_nome.Enabled = True
        If (word_present Or excell_present Or power_present Or publisher_present Or openxls_present Or opendoc_present) And Not no_add_doc Then B_new_doc.Enabled = True
        ' Hides the original-path column when imports are not allowed for this form.
        If no_import_doc Then Nome_file_orig.Visible = False

    End Sub

    ''' <summary>
    ''' Toggles AllowDrop, which switches the drag handlers on or off.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If DG_Nomi_File_arc.AllowDrop = False Then
            DG_Nomi_File_arc.AllowDrop = True
        Else
            DG_Nomi_File_arc.AllowDrop = False
        End If
    End Sub

    ''' <summary>
    ''' Shows the current working directory in a message box.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        MsgBox(Directory.GetCurrentDirectory())
    End Sub


End Class
