Imports System.Threading
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Cartelle di prova e l'operatore che usa le finestre dell'archivio.
''' </summary>
Module Aiuto
    Public ReadOnly Radice As String = Path.Combine(Path.GetTempPath(), "arc_test_" & Process.GetCurrentProcess().Id)

    ''' Una cartella TO nuova (dbfs con le tabelle, tmp) e le preferenze dell'operatore.
    Function NuovoTo() As String
        Dim cartella As String = Path.Combine(Radice, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(cartella & "/tmp")
        Tabelle(cartella & "/dbfs", "schema_archivio.sql", "schema_sqlvfp.sql")
        Tabelle(SQLVFP.ToUtils.getTmpDirForTO(), "schema_archivio.sql")
        Return cartella
    End Function

    Sub Tabelle(ByVal cartella As String, ByVal ParamArray schemi() As String)
        Directory.CreateDirectory(cartella)
        For Each schema As String In schemi
            For Each istruzione As String In File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, schema)).Split(";"c)
                If istruzione.Trim() <> "" Then Esegui(cartella, istruzione)
            Next
        Next
    End Sub

    Sub Esegui(ByVal cartella As String, ByVal sql As String)
        Dim o As New SQLVFP.SQLVFP
        Assert.True(o.preparaPreQuery(cartella, False), o.getLastError())
        Assert.True(o.executeSQLnoQueryOdbc(sql), o.getLastError())
        o.disposeAll()
    End Sub

    Function Righe(ByVal cartella As String, ByVal sql As String) As ArrayList
        Dim o As New SQLVFP.SQLVFP
        o.preparaPreQuery(cartella, False)
        Righe = o.executeSQLQueryOdbc(sql)
        Assert.True(Righe IsNot Nothing, o.getLastError())
        o.disposeAll()
    End Function

    Function Allegati(ByVal cartellaTo As String, ByVal tipo As String, ByVal codice As String) As String
        Return cartellaTo & "/attachments/Archiviazione Documentale/" & tipo & "/" & codice
    End Function

    ''' Un documento archiviato: il file negli allegati e la sua riga in arc_doc.
    Sub Archivia(ByVal cartellaTo As String, ByVal tipo As String, ByVal codice As String, ByVal nome As String)
        Directory.CreateDirectory(Allegati(cartellaTo, tipo, codice))
        File.WriteAllText(Allegati(cartellaTo, tipo, codice) & "/" & nome, "testo")
        Esegui(cartellaTo & "/dbfs", "insert into arc_doc (tipo, codice, nome_file, utente, macchina, data_creaz, data_last, nome_orig, note_doc, no_delete, no_import, no_modify, nome_app, modello) values " &
               "('" & tipo & "', '" & codice & "', '" & nome & "', 'mario', 'pc', {01/02/2020 10:00:00}, {01/02/2020 10:00:00}, 'orig', '', 0, 0, 0, ' ', ' ')")
    End Sub

    ''' <summary>
    ''' Esegue azione (che apre le finestre) su un thread dell'interfaccia, mentre l'operatore, ogni
    ''' 100 ms, prova il primo dei passi sulla finestra in primo piano: un passo che dà False è
    ''' ritentato. Alla fine tutti i passi devono essere stati fatti.
    ''' </summary>
    Sub ConOperatore(ByVal azione As Action, ByVal ParamArray passi() As Func(Of Form, Boolean))
        Dim errore As Exception = Nothing
        Dim coda As New Queue(Of Func(Of Form, Boolean))(passi)
        Dim t As New Thread(
            Sub()
                Dim timer As New Windows.Forms.Timer With {.Interval = 100}
                AddHandler timer.Tick,
                    Sub()
                        If Application.OpenForms.Count = 0 Then Return
                        Dim f As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                        If errore IsNot Nothing Then
                            f.DialogResult = DialogResult.Cancel
                            f.Close()
                        ElseIf coda.Count > 0 Then
                            Try
                                If coda.Peek()(f) Then coda.Dequeue()
                            Catch ex As Exception
                                errore = ex
                            End Try
                        End If
                    End Sub
                timer.Start()
                Try
                    azione()
                Catch ex As Exception
                    errore = ex
                End Try
                timer.Dispose()
            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Assert.True(t.Join(40000), "le finestre non si sono chiuse")
        If errore IsNot Nothing Then Throw New Exception("passo non riuscito", errore)
        Assert.Equal(0, coda.Count)
    End Sub

    Function Discendenti(ByVal padre As Control) As IEnumerable(Of Control)
        Return padre.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(Discendenti(c)))
    End Function

    Function Trova(ByVal f As Form, ByVal nome As String) As Control
        Dim trovati As Control() = f.Controls.Find(nome, True)
        If trovati.Length = 0 Then Return Nothing
        Return trovati(0)
    End Function

    ''' Clicca il pulsante, quando la finestra in primo piano lo ha.
    Function Clicca(ByVal nome As String) As Func(Of Form, Boolean)
        Return Function(f)
                   Dim b As Button = Trova(f, nome)
                   If b Is Nothing Then Return False
                   f.BeginInvoke(New Action(AddressOf b.PerformClick))
                   Return True
               End Function
    End Function

    Function Scrivi(ByVal nome As String, ByVal testo As String) As Func(Of Form, Boolean)
        Return Function(f)
                   Dim c As Control = Trova(f, nome)
                   If c Is Nothing Then Return False
                   c.Text = testo
                   Return True
               End Function
    End Function

    ''' Controlla la finestra in primo piano (l'archivio).
    Function Verifica(ByVal controllo As Action(Of Form)) As Func(Of Form, Boolean)
        Return Function(f)
                   If f.Name <> "Form1" Then Return False
                   controllo(f)
                   Return True
               End Function
    End Function

    Function Griglia(ByVal f As Form) As DataGridView
        Return Trova(f, "DG_Nomi_File_arc")
    End Function

    ''' Seleziona una riga della griglia dell'archivio.
    Function Seleziona(ByVal riga As Integer) As Func(Of Form, Boolean)
        Return Verifica(Sub(f) Griglia(f).CurrentCell = Griglia(f).Rows(riga).Cells(0))
    End Function

    ''' Risponde a una MsgBox (o InputBox, scrivendo prima testo).
    Function Rispondi(ByVal risposta As DialogResult, Optional ByVal testo As String = Nothing) As Func(Of Form, Boolean)
        Return Function(f)
                   If f.Name = "Form1" OrElse f.Name.StartsWith("Dialog_") Then Return False
                   If testo IsNot Nothing Then Discendenti(f).OfType(Of TextBox).First().Text = testo
                   f.DialogResult = risposta
                   Return True
               End Function
    End Function

    ''' Nella finestra di scelta o salvataggio dei file scrive il percorso e conferma. Le finestre di
    ''' Mono danno il percorso con "/": il nome del file segue "\", come su Windows.
    Function ScegliFile(ByVal percorso As String) As Func(Of Form, Boolean)
        Return Function(f)
                   Dim nome As ComboBox = Discendenti(f).OfType(Of ComboBox).FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                   Dim conferma As Button = Discendenti(f).OfType(Of Button).FirstOrDefault(Function(c) c.Text.Replace("&", "") = "Open" OrElse c.Text.Replace("&", "") = "Save")
                   If nome Is Nothing OrElse conferma Is Nothing Then Return False
                   nome.Text = percorso
                   f.BeginInvoke(New Action(AddressOf conferma.PerformClick))
                   Return True
               End Function
    End Function
End Module
