Imports Archiviazione_Documentale

''' <summary>
''' La finestra dell'archivio, aperta come la apre il sistema, e usata dall'operatore.
''' </summary>
Public Class ArchivioTest
    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so each test gets its own TO folder and archive
    ''' tables. The preferences under getTmpDirForTO are shared, and NuovoTo recreates their schema
    ''' each time.
    ''' </summary>
    Private ReadOnly cartellaTo As String = NuovoTo()
    Private ReadOnly archivio As New Archivio

    ''' <summary>
    ''' Returns the opening as a deferred action so that ConOperatore can run it on its own STA
    ''' thread; the operator is always mario.
    ''' </summary>
    Private Function Apri(ByVal tipo As String, ByVal codice As String, Optional ByVal modoUtente As Integer = 1) As Action
        Return Sub() archivio.apri(cartellaTo, tipo, codice, modoUtente, "mario")
    End Function

    Private Function Documenti(ByVal tipo As String, ByVal codice As String) As ArrayList
        Return Righe(cartellaTo & "/dbfs", "select * from arc_doc where tipo = '" & tipo & "' and codice = '" & codice & "' order by nome_file")
    End Function

    ''' <summary>
    ''' The content "origine" tells a copied source apart from archived files, which contain
    ''' "testo". The returned path puts "\" before the name, as ScegliFile expects and as nome_orig
    ''' later stores it.
    ''' </summary>
    Private Function Origine(ByVal nome As String) As String
        Dim cartella As String = cartellaTo & "/origine"
        Directory.CreateDirectory(cartella)
        File.WriteAllText(cartella & "/" & nome, "origine")
        Return cartella & "\" & nome
    End Function

    <Fact>
    Sub ApreLArchivioDellaScheda()
        Archivia(cartellaTo, "A", "1", "a.txt")
        ' Sets a preferred import folder in the operator preferences before opening; the window
        ' must still open normally on the one archived document.
        Esegui(SQLVFP.ToUtils.getTmpDirForTO(), "update usr_prefs set arcdocpath = '/preferita\'")
        ConOperatore(Apri("A", "1"),
                     Verifica(Sub(f)
                                  Assert.Equal(1, Griglia(f).RowCount)
                                  Assert.Equal("a.txt", Griglia(f).Rows(0).Cells(0).Value)
                                  ' Archivia stored 2020 in data_creaz and data_last, so this
                                  ' asserts that the fourth column does not show those stored
                                  ' dates for an imported document.
                                  Assert.Equal(Year(Now), Year(Griglia(f).Rows(0).Cells(3).Value))
                                  Assert.True(Trova(f, "B_del_doc").Enabled)
                                  Assert.True(Trova(f, "B_new_doc").Enabled)
                              End Sub),
                     Clicca("B_esci"))
        ' senza importazione né nuovi documenti
        ConOperatore(Sub() archivio.apri(cartellaTo, "A", "1", 1, "mario", no_import_doc:=True, no_add_doc:=True),
                     Verifica(Sub(f)
                                  ' Turning off import also turns off export, and a no_add_doc
                                  ' opening turns off the new-document button.
                                  Assert.False(Trova(f, "B_importa_doc").Enabled)
                                  Assert.False(Trova(f, "B_esporta_doc").Enabled)
                                  Assert.False(Trova(f, "B_new_doc").Enabled)
                              End Sub),
                     Clicca("B_esci"))
    End Sub

    <Fact>
    Sub ImportaDalDisco()
        Dim file As String = Origine("doc.txt")
        ' Each import is followed by the form's message boxes. The first is answered No, and the
        ' source must still exist so it can be picked again. The second import finds doc.txt taken
        ' and stores doc(2).txt; after its two Yes answers the source file is gone.
        ConOperatore(Apri("B", "1"),
                     Clicca("B_importa_doc"), ScegliFile(file), Rispondi(DialogResult.No),
                     Clicca("B_importa_doc"), ScegliFile(file), Rispondi(DialogResult.Yes), Rispondi(DialogResult.Yes),
                     Verifica(Sub(f) Assert.Equal(2, Griglia(f).RowCount)),
                     Clicca("B_esci"))
        Assert.True(IO.File.Exists(Allegati(cartellaTo, "B", "1") & "/doc.txt"))
        Assert.True(IO.File.Exists(Allegati(cartellaTo, "B", "1") & "/doc(2).txt"))
        Assert.False(IO.File.Exists(file))
        Dim importati As ArrayList = Documenti("B", "1")
        ' Ordering by nome_file puts doc(2).txt first, since "(" sorts before ".".
        Assert.Equal("doc(2).txt", importati(0)("nome_file"))
        Assert.Equal(file, importati(1)("nome_orig"))
        Assert.Equal("mario", importati(1)("utente"))
        ' Esci salva la cartella dell'ultima importazione
        Assert.Equal(cartellaTo & "/origine\", Righe(SQLVFP.ToUtils.getTmpDirForTO(), "select arcdocpath from usr_prefs")(0)("arcdocpath"))
    End Sub

    <Fact>
    Sub ImportaConNome()
        Dim file As String = Origine("doc.txt")
        ' Two file dialogs follow: the first picks the source, the second gives the archived name
        ' without an extension. The form keeps the source's .txt, so the archived name becomes
        ' nuovo.txt.
        ConOperatore(Apri("B", "2"),
                     Clicca("B_importa_con_nome"), ScegliFile(file), ScegliFile(cartellaTo & "\nuovo"),
                     Verifica(Sub(f) Assert.Equal("nuovo.txt", Griglia(f).Rows(0).Cells(0).Value)),
                     Clicca("B_esci"))
        ' The archived file holds "origine", so it is a copy of the chosen source, not a new empty
        ' file.
        Assert.Equal("origine", IO.File.ReadAllText(Allegati(cartellaTo, "B", "2") & "/nuovo.txt"))
        Assert.Equal(file, Documenti("B", "2")(0)("nome_orig"))
    End Sub

    <Fact>
    Sub NuovoDocumentoSenzaModello()
        Dim passi As New List(Of Func(Of Form, Boolean))
        ' Word appears twice: the second lettera.doc collides with the first and is stored as
        ' lettera(0).doc. Write and Calc go through the OpenOffice stub and give .odt and .ods.
        For Each programma As String In {"Word", "Excel", "PowerPoint", "Publisher", "Write", "Calc", "Word"}
            passi.AddRange({Clicca("B_new_doc"), Scrivi("T_Nome_file", "lettera"), Clicca(programma & "_newButton")})
        Next
        passi.Add(Verifica(Sub(f) Assert.Equal(7, Griglia(f).RowCount)))
        passi.Add(Clicca("B_esci"))
        ConOperatore(Apri("N", "1"), passi.ToArray())
        For Each nome As String In {"lettera.doc", "lettera.xls", "lettera.ppt", "lettera.pub", "lettera.odt", "lettera.ods", "lettera(0).doc"}
            Assert.True(IO.File.Exists(Allegati(cartellaTo, "N", "1") & "/" & nome), nome)
        Next
        Assert.Equal(7, Documenti("N", "1").Count)
    End Sub

    <Fact>
    Sub NuovoDocumentoDaModello()
        Directory.CreateDirectory(cartellaTo & "/modelli")
        IO.File.WriteAllText(cartellaTo & "/modelli/stampa.frx", "frx")
        IO.File.WriteAllText(cartellaTo & "/modelli/stampa.frt", "frt")
        Dim destinazione As String = cartellaTo & "/modelli/scheda.frx"
        ' The template has a companion .frt file. The first new document, named Contratto in the
        ' InputBox, copies both files to scheda.frx and scheda.frt. The second finds scheda.frx
        ' taken and writes scheda_2.frx, which Verifica checks before row 1, that copy, is
        ' deleted.
        ConOperatore(Sub() archivio.apri(cartellaTo, "M", "1", 1, "mario", no_import_doc:=True, modello:=cartellaTo & "/modelli/stampa.frx", nomedest:=destinazione),
                     Clicca("B_new_doc"), Rispondi(DialogResult.OK, "Contratto"),
                     Verifica(Sub(f)
                                  Assert.Equal("Contratto", Griglia(f).Rows(0).Cells(0).Value)
                                  ' no_import = 1: le date sono del file originale
                                  Assert.Equal(Year(Now), Year(Griglia(f).Rows(0).Cells(3).Value))
                              End Sub),
                     Clicca("B_new_doc"), Rispondi(DialogResult.OK, "Copia"),
                     Verifica(Sub(f) Assert.Equal("frx", IO.File.ReadAllText(cartellaTo & "/modelli/scheda_2.frx"))),
                     Seleziona(1), Clicca("B_del_doc"), Rispondi(DialogResult.Yes),
                     Clicca("B_esci"))
        ' The .frt companion of the first copy is made alongside scheda.frx and survives, because
        ' only the second document was deleted.
        Assert.Equal("frt", IO.File.ReadAllText(cartellaTo & "/modelli/scheda.frt"))
        ' Elimina di un documento non importato cancella il file d'origine e il suo .frt
        Assert.False(IO.File.Exists(cartellaTo & "/modelli/scheda_2.frx"))
        Assert.False(IO.File.Exists(cartellaTo & "/modelli/scheda_2.frt"))
        Assert.Equal(1, Documenti("M", "1").Count)
        Dim riga As Collection = Documenti("M", "1")(0)
        ' With no_import = 1 the row points at the file outside the archive, and modello keeps the
        ' template's path.
        Assert.Equal(destinazione, riga("nome_orig"))
        Assert.Equal(1, CInt(riga("no_import")))
        Assert.Equal(cartellaTo & "/modelli/stampa.frx", riga("modello"))
    End Sub

    Private Function Aperti() As String
        ' The xdg-open stub appends the paths it receives to the file named by XDG_OPEN_LOG; the
        ' variable must be set in the test environment.
        Return IO.File.ReadAllText(Environment.GetEnvironmentVariable("XDG_OPEN_LOG"))
    End Function

    Private Sub DocumentoConProgramma(ByVal nome As String)
        Dim file As String = Origine(nome)
        ' Marks the document as not imported, with its origin in the origine folder and the
        ' xdg-open stub as its program, so that opening it leaves a trace in Aperti.
        Esegui(cartellaTo & "/dbfs", "update arc_doc set nome_orig = '" & file & "', no_import = 1, nome_app = '" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/xdg/xdg-open") & "' where nome_file = '" & nome & "'")
    End Sub

    <Fact>
    Sub ModificaApreIlDocumento()
        Archivia(cartellaTo, "O", "1", "a.txt")
        Archivia(cartellaTo, "O", "1", "b.rep")
        DocumentoConProgramma("b.rep")
        ConOperatore(Apri("O", "1"),
                     Seleziona(1), Clicca("B_apri_doc"), Clicca("B_esci"))
        ' The program is launched without waiting, so its log line can arrive after the window has
        ' closed; the pause gives it time.
        Threading.Thread.Sleep(1000)
        ' Modify opens the original in the origine folder, not the copy among the attachments.
        Assert.Contains("origine\b.rep", Aperti())
    End Sub

    <Fact>
    Sub VediApreUnaCopia()
        Archivia(cartellaTo, "V", "1", "a.txt")
        Archivia(cartellaTo, "V", "1", "b.rep")
        DocumentoConProgramma("b.rep")
        ' archiviato, con un programma: Vedi lo apre dagli allegati (qui è un eseguibile)
        Archivia(cartellaTo, "V", "1", "vedi.sh")
        ' The script appends its own path to the log, so running it from the attachments folder
        ' can be detected.
        IO.File.WriteAllText(Allegati(cartellaTo, "V", "1") & "/vedi.sh", "#!/bin/sh" & vbLf & "echo ""$0"" >> ""$XDG_OPEN_LOG""" & vbLf)
        Process.Start("chmod", "+x """ & Allegati(cartellaTo, "V", "1") & "/vedi.sh""").WaitForExit()
        ' Any non-empty nome_app other than a program path makes View run the archived file
        ' itself.
        Esegui(cartellaTo & "/dbfs", "update arc_doc set nome_app = 'programma' where nome_file = 'vedi.sh'")
        ' View of a.txt, a plain archived file, copies it to the TO tmp folder and shows a message
        ' box answered OK. View of b.rep opens a tmp_ copy beside its origin. View of vedi.sh runs
        ' the script from the attachments folder.
        ConOperatore(Apri("V", "1"),
                     Seleziona(0), Clicca("B_vedi_doc"), Rispondi(DialogResult.OK), Seleziona(1), Clicca("B_vedi_doc"),
                     Seleziona(2), Clicca("B_vedi_doc"), Clicca("B_esci"))
        Threading.Thread.Sleep(1000)
        Assert.True(IO.File.Exists(cartellaTo & "/tmp/a.txt"))
        Assert.Contains("origine\tmp_b.rep", Aperti())
        Assert.Contains("vedi.sh", Aperti())
        ' The tmp_ copy beside the origin is removed once the program has been started.
        Assert.False(IO.File.Exists(cartellaTo & "/origine/tmp_b.rep"))
    End Sub

    <Fact>
    Sub EliminaIlDocumento()
        Archivia(cartellaTo, "E", "1", "a.txt")
        Archivia(cartellaTo, "E", "1", "b.txt")
        ' After a.txt is deleted, b.txt becomes row 0 and stays selected. It is exported, then
        ' deleted without reselecting, which leaves the grid empty.
        ConOperatore(Apri("E", "1"),
                     Seleziona(0), Clicca("B_del_doc"), Rispondi(DialogResult.Yes),
                     Seleziona(0), Clicca("B_esporta_doc"), Rispondi(DialogResult.Yes),
                     Clicca("B_del_doc"), Rispondi(DialogResult.Yes),
                     Verifica(Sub(f) Assert.Equal(0, Griglia(f).RowCount)),
                     Clicca("B_esci"))
        Assert.Empty(Documenti("E", "1"))
        ' Deleting the last document also removes the scheda's attachments folder. Deleting an
        ' exported document drops its pending export: if Dialog_import came up for E 2, Verifica
        ' would keep returning False and the run would time out.
        Assert.False(Directory.Exists(Allegati(cartellaTo, "E", "1")))
        ' l'esportazione è annullata: un'altra scheda non propone l'importazione
        ConOperatore(Apri("E", "2"), Verifica(Sub(f) Assert.Equal(0, Griglia(f).RowCount)), Clicca("B_esci"))
    End Sub

    <Fact>
    Sub EsportaUnDocumentoInUnAltraScheda()
        Archivia(cartellaTo, "X", "1", "a.txt")
        Archivia(cartellaTo, "X", "1", "b.txt")
        ConOperatore(Apri("X", "1"), Seleziona(1), Clicca("B_esporta_doc"), Rispondi(DialogResult.Yes), Clicca("B_esci"))
        ' Opening another scheda while an export is pending brings up Dialog_import in front of
        ' the archive; OK moves the file and its row there.
        ConOperatore(Apri("X", "2"), Clicca("OK_Button"),
                     Verifica(Sub(f) Assert.Equal("b.txt", Griglia(f).Rows(0).Cells(0).Value)),
                     Clicca("B_esci"))
        Assert.True(IO.File.Exists(Allegati(cartellaTo, "X", "2") & "/b.txt"))
        ' The export is a move: X 1 keeps only a.txt in both its folder and arc_doc.
        Assert.False(IO.File.Exists(Allegati(cartellaTo, "X", "1") & "/b.txt"))
        Assert.Equal(1, Documenti("X", "1").Count)
        Assert.Equal(1, Documenti("X", "2").Count)
    End Sub

    <Fact>
    Sub EsportaTuttoInUnAltraScheda()
        Archivia(cartellaTo, "T", "1", "a.txt")
        Archivia(cartellaTo, "T", "1", "b.txt")
        Archivia(cartellaTo, "T", "2", "a.txt")
        ConOperatore(Apri("T", "1"), Clicca("B_esporta_all"), Rispondi(DialogResult.Yes), Clicca("B_esci"))
        ConOperatore(Apri("T", "2"), Clicca("OK_Button"),
                     Verifica(Sub(f) Assert.Equal(3, Griglia(f).RowCount)),
                     Clicca("B_esci"))
        ' T 2 already had a.txt, so the imported copy becomes a(2).txt. Export-all then removes T
        ' 1's folder together with its rows.
        Assert.True(IO.File.Exists(Allegati(cartellaTo, "T", "2") & "/a(2).txt"))
        Assert.True(IO.File.Exists(Allegati(cartellaTo, "T", "2") & "/b.txt"))
        Assert.False(Directory.Exists(Allegati(cartellaTo, "T", "1")))
        Assert.Empty(Documenti("T", "1"))
        Assert.Equal(3, Documenti("T", "2").Count)
    End Sub

    <Fact>
    Sub ImportazioneRimandataOAnnullata()
        Archivia(cartellaTo, "R", "1", "a.txt")
        ConOperatore(Apri("R", "1"), Clicca("B_esporta_all"), Rispondi(DialogResult.Yes), Clicca("B_esci"))
        ' Ignore keeps the export pending, so R 3 is offered it again. Cancel there drops it, so R
        ' 4 opens straight onto its empty grid.
        ConOperatore(Apri("R", "2"), Clicca("Ignore_Button"), Clicca("B_esci"))
        ConOperatore(Apri("R", "3"), Clicca("Cancel_Button"), Clicca("B_esci"))
        ConOperatore(Apri("R", "4"), Verifica(Sub(f) Assert.Equal(0, Griglia(f).RowCount)), Clicca("B_esci"))
        Assert.Equal(1, Documenti("R", "1").Count)
        ' The cancelled export leaves the document where it was, in both the table and the folder.
        Assert.True(IO.File.Exists(Allegati(cartellaTo, "R", "1") & "/a.txt"))
    End Sub

    <Fact>
    Sub NoteModificateNellaGriglia()
        Archivia(cartellaTo, "G", "1", "a.txt")
        ConOperatore(Apri("G", "1"),
                     Verifica(Sub(f)
                                  Dim g As DataGridView = Griglia(f)
                                  g.CurrentCell = g.Rows(0).Cells(1)
                                  g.BeginEdit(True)
                                  g.EditingControl.Text = "prima ""nota"""
                                  g.EndEdit()
                                  ' The note is checked while the window is still open, so editing
                                  ' a cell writes arc_doc as soon as EndEdit runs, with its quotes
                                  ' kept.
                                  Assert.Equal("prima ""nota""", Documenti("G", "1")(0)("note_doc"))
                              End Sub),
                     Clicca("B_esci"))
    End Sub

    <Fact>
    Sub EsciSalvaEChiude()
        Archivia(cartellaTo, "U", "1", "a.txt")
        Directory.CreateDirectory(Allegati(cartellaTo, "U", "2"))
        ConOperatore(Apri("U", "1"), Verifica(Sub(f) Griglia(f).Rows(0).Cells(1).Value = "nota" & vbCrLf & "a capo"), Clicca("B_esci"))
        ' A CrLf typed in a note is stored as vbCr alone, and Exit writes notes that were changed
        ' without EndEdit.
        Assert.Equal("nota" & vbCr & "a capo", Documenti("U", "1")(0)("note_doc"))
        ConOperatore(Apri("U", "2"), Clicca("B_esci"))
        ' Exit removes an attachments folder with no documents, such as the empty one made for U
        ' 2, and keeps U 1's.
        Assert.False(Directory.Exists(Allegati(cartellaTo, "U", "2")))
        Assert.True(Directory.Exists(Allegati(cartellaTo, "U", "1")))
    End Sub

    <Fact>
    Sub FunzioniChiamateDalSistema()
        ' Without the window, imposta_variabili must run first so that the functions below know
        ' the TO folder and operator.
        archivio.imposta_variabili(cartellaTo, "S", "1", 1, "mario")
        Dim file As String = Origine("L'atto.TXT")
        Assert.True(archivio.scrivi_in_arc_doc("S", "1", "L'atto.TXT", file, "nota ""breve""", False, True, "mario", False))
        Assert.Equal("nota ""breve""", Documenti("S", "1")(0)("note_doc"))
        ' cerca_doc ignores case in both the name and the origin path: it returns 1 for a match
        ' and 0 otherwise.
        Assert.Equal(1, archivio.cerca_doc("S", "1", "l'atto.txt", file.ToUpper()))
        Assert.Equal(0, archivio.cerca_doc("S", "1", "altro.txt", file))
        Archivia(cartellaTo, "S", "2", "a.txt")
        Archivia(cartellaTo, "S", "2", "b.txt")
        Archivia(cartellaTo, "S", "3", "a.txt")
        Dim lista As String = Nothing
        Assert.Equal(2, archivio.many_doc("S", "2", lista))
        ' many_doc fills lista with each name followed by vbCr, in nome_file order.
        Assert.Equal("a.txt" & vbCr & "b.txt" & vbCr, lista)
        Assert.True(archivio.move_all_doc("S", "2", "S", "3", "spostati ""qui"""))
        Assert.False(Directory.Exists(Allegati(cartellaTo, "S", "2")))
        ' S 3 already had a.txt, so the moved copy becomes a(0).txt; this naming uses (0), unlike
        ' import's (2).
        Assert.True(IO.File.Exists(Allegati(cartellaTo, "S", "3") & "/a(0).txt"))
        Assert.Equal(3, archivio.many_doc("S", "3"))
        ' Sorted, S 3 holds a(0).txt, a.txt, b.txt, so index 2 is b.txt, one of the moved rows,
        ' and it carries the note passed to move_all_doc.
        Assert.Equal("spostati ""qui""", Documenti("S", "3")(2)("note_doc"))
        Assert.True(archivio.bomba_doc("S", "3"))
        ' bomba_doc removes every row and the folder of the scheda, so the count drops to 0.
        Assert.Equal(0, archivio.many_doc("S", "3"))
        Assert.False(Directory.Exists(Allegati(cartellaTo, "S", "3")))
        ' un codice con le virgolette cancella solo i suoi documenti
        Archivia(cartellaTo, "S", "4""", "a.txt")
        Archivia(cartellaTo, "S", "4", "a.txt")
        Assert.True(archivio.bomba_doc("S", "4"""))
        Assert.Equal(0, archivio.many_doc("S", "4"""))
        Assert.Equal(1, archivio.many_doc("S", "4"))
    End Sub

    <Fact>
    Sub ErroreNonGestitoNellaFinestra()
        Dim log As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Arc_DocTread.log")
        ' The log is deleted first, so the assertion below only sees what this run wrote.
        IO.File.Delete(log)
        ' The exception goes through Application.OnThreadException, which raises the
        ' ThreadException handler installed by the archive. Its message box is answered OK. The
        ' next step keeps answering any further box: the non-short-circuit And runs Rispondi and
        ' discards its result, and the step is done only once Form1 is in front again.
        ConOperatore(Apri("Z", "1"),
                     Verifica(Sub(f) f.BeginInvoke(New Action(
                         Sub()
                             Try
                                 Throw New InvalidOperationException("guasto")
                             Catch ex As Exception
                                 Application.OnThreadException(ex)
                             End Try
                         End Sub))),
                     Rispondi(DialogResult.OK),
                     Function(f) f.Name = "Form1" OrElse Rispondi(DialogResult.OK)(f) And False,
                     Clicca("B_esci"))
        Assert.Contains("Linea dell'errore", IO.File.ReadAllText(log))
        Dim errori As ArrayList = Righe(cartellaTo & "/dbfs", "select errore from error")
        ' The handler also tries to mail the error. In the tests the send fails, so InviaEmail's
        ' failure message reaches the error table next to the error itself.
        Assert.Contains(errori.Cast(Of Collection), Function(r) r("errore").Contains("Errore inviando la mail a support@company.example"))
        Assert.Contains(errori.Cast(Of Collection), Function(r) r("errore").Contains("Errore: Linea dell'errore"))
    End Sub
End Class
