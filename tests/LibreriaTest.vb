Imports SQLVFP

Public Class LibreriaTest

    Private Function Dbfs() As String
        ' Builds the dbfs folder inside a fresh tree from NuovoTo, ending with a backslash as
        ' library callers pass it.
        Return NuovoTo() & "/dbfs\"
    End Function

    <Fact>
    Sub OdbcSuTabelleLibere()
        Dim cartella As String = Dbfs()
        Dim o As New SQLVFP.SQLVFP
        ' The second argument False selects the ODBC path; the OLE DB test below passes True. On
        ' failure getLastError becomes the assertion message.
        Assert.True(o.preparaPreQuery(cartella, False), o.getLastError())
        ' String literals may use double or single quotes, and logical columns take .t. and .f.;
        ' the padded ' x ' is read back trimmed below.
        Assert.True(o.executeSQLnoQueryOdbc("insert into watchdog (titolo, stato, parametri, updated) values (""B"", 'R', ' x ', .f.)"))
        o.executeSQLnoQueryOdbc("insert into watchdog (titolo, stato, parametri, updated) values ('A', 'R', 'p', .t.)")
        o.executeSQLnoQueryOdbc("insert into watchdog (titolo, stato, parametri, updated) values ('A', 'C', 'q', .t.)")
        ' With True, row 0 holds the column names as values, so 3 records give 4 rows. Ordered A,
        ' A, B, index 3 is the B row, whose ' x ' comes back as "x".
        Dim conIntestazione As ArrayList = o.executeSQLQueryOdbc("select titolo, parametri from watchdog order by titolo", True)
        Assert.Equal(4, conIntestazione.Count)
        Assert.Equal("parametri", conIntestazione(0)("parametri"))
        Assert.Equal("x", conIntestazione(3)("parametri"))
        Assert.Equal(3, o.executeSQLQueryOdbc("select titolo from watchdog").Count)
        ' Sorted rows are (A,C), (A,R), (B,R). The expected 2 rows with "C" first match keeping
        ' the first row for each value of column 0.
        Dim primi As ArrayList = o.executeSQLQueryOdbcFirstRecCol("select titolo, stato from watchdog order by titolo, stato", 0, "Z")
        Assert.Equal(2, primi.Count)
        Assert.Equal("C", primi(0)("stato"))
        ' The Collection is keyed by the first column: the rows (C,A) and (R,A) are stored under
        ' "C" and "R".
        Dim perStato As Collection = o.executeSQLQueryOdbcCollection("select stato, titolo from watchdog where titolo = 'A'")
        Assert.Equal("A", perStato("C")("titolo"))
        ' Only B was inserted with .f., so "not updated" matches it.
        Assert.True(o.isRecordPresentOdbc("select * from watchdog where titolo = 'B' and not updated"))
        Assert.False(o.isRecordPresentOdbc("select * from watchdog where titolo = 'X'"))
        o.disposeAll()
        ' disposeAll closes the ODBC connection that the earlier calls used.
        Assert.False(o.ConnessioneApertaOdbc())
    End Sub

    <Fact>
    Sub OdbcRiportaGliErrori()
        Dim o As New SQLVFP.SQLVFP
        Assert.False(o.preparaPreQuery(Radice & "/manca", False))
        Assert.Contains("non disponibile", o.getLastError())
        Assert.True(o.preparaPreQuery(Dbfs(), False))
        ' A failing query returns Nothing rather than throwing; the error text names the missing
        ' table.
        Assert.Null(o.executeSQLQueryOdbc("select * from nessuna"))
        Assert.Contains("nessuna", o.getLastError())
        Assert.False(o.executeSQLnoQueryOdbc("delete from nessuna"))
        Assert.False(o.isRecordPresentOdbc("select * from nessuna"))
        ' isRecordPresentOdbc gives False on error, just as for no rows, so only getLastError
        ' tells the two apart.
        Assert.Contains("verifica presenza", o.getLastError())
        ' chiavi doppie nella Collection
        o.executeSQLnoQueryOdbc("insert into watchdog (titolo) values ('A')")
        o.executeSQLnoQueryOdbc("insert into watchdog (titolo) values ('a')")
        ' VB Collection keys ignore case, so 'A' and 'a' collide and the whole result is Nothing.
        Assert.Null(o.executeSQLQueryOdbcCollection("select titolo from watchdog"))
        o.disposeAll()
    End Sub

    ''' Mono non ha OLE DB e il finalizzatore delle sue classi chiude il processo: la prova gira a parte.
    <Fact>
    Sub OleDbRiportaCheNonCeIlProvider()
        ' The child script concatenates five results into one printed line: the open result, the
        ' last error, whether the query returned null, then the no-query and presence results. The
        ' true argument selects OLE DB.
        Dim prova As New ProcessStartInfo("csharp", "-r:SQLVFP.dll -e ""var o = new SQLVFP.SQLVFP(); print(o.preparaPreQuery(\""" & NuovoTo() & "/dbfs\"", true) + o.getLastError() + (o.executeSQLQuery(\""select 1\"") == null) + o.executeSQLnoQuery(\""x\"") + o.isRecordPresent(\""x\""));""") With {.UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
        ' ReadToEnd returns only after the child closes its output, so this waits for it to
        ' finish.
        Dim uscita As String = Process.Start(prova).StandardOutput.ReadToEnd()
        Assert.StartsWith("FalseErrore instanziando la classe System.Data.OleDb.OleDbConnection", uscita)
        ' print adds a line feed after the last three results.
        Assert.EndsWith("TrueFalseFalse" & vbLf, uscita)
    End Sub

    <Fact>
    Sub WatchDogChiusuraEBattito()
        Dim cartella As String = Dbfs()
        ' The doubled apostrophe escapes the quote in SQL, so the stored title is Arc's. Stato 'C'
        ' is the closure request and the 'R' rows take the heartbeat.
        Esegui(cartella, "insert into watchdog (titolo, stato, parametri, updated) values ('Arc''s', 'C', 'p1', 0)")
        Esegui(cartella, "insert into watchdog (titolo, stato, parametri, updated) values ('Arc''s', 'R', 'p1', 0)")
        Esegui(cartella, "insert into watchdog (titolo, stato, parametri, updated) values ('Arc''s', 'R', 'p2', 0)")
        Dim w As New WatchDog
        Assert.True(w.richiestaChiusuraPresente(cartella, "Arc's"))
        Assert.False(w.richiestaChiusuraPresente(cartella, "Altro"))
        ' Given "p1", only the R row with that parametri is marked updated. Without it, both R
        ' rows are marked, so the count goes from 1 to 2.
        w.doHeartBit(False, cartella, "Arc's", "p1")
        Assert.Equal(1, Righe(cartella, "select * from watchdog where stato = 'R' and updated").Count)
        w.doHeartBit(False, cartella, "Arc's")
        Assert.Equal(2, Righe(cartella, "select * from watchdog where stato = 'R' and updated").Count)
        ' Passing True is expected to remove or close the C request, so it is no longer found.
        w.doHeartBit(True, cartella, "Arc's")
        Assert.False(w.richiestaChiusuraPresente(cartella, "Arc's"))
    End Sub

    <Fact>
    Sub LogLocaleETabellaError()
        Dim cartella As String = Dbfs()
        ' A unique name keeps reruns from appending to an earlier file.
        Dim nomeLog As String = "prova" & Guid.NewGuid().ToString("N")
        Assert.True(ToUtils.TOWriteLog("riga uno", nomeLog))
        Assert.Equal("riga uno" & vbCrLf, File.ReadAllText(My.Application.Info.DirectoryPath & "/" & nomeLog & ".log"))
        Assert.True(ToUtils.TOWriteErr("l'errore", "E", cartella))
        Dim messaggio As String = "con info"
        Assert.True(ToUtils.TOWriteErrWithInfo(messaggio, "W", cartella))
        Assert.Equal(getSQLVFPCallerName() & " versione " & getSQLVFPCallerVersion() & " - SQLVFP dll " & getSQLVFPDllVersion() & vbCr & "con info", messaggio)
        Dim o As New SQLVFP.SQLVFP
        ' Passing an SQLVFP instance makes the write go through its ODBC connection, which stays
        ' open afterwards, so the caller must dispose it.
        Assert.True(ToUtils.TOWriteErr("passato", "I", cartella, o, "Programma"))
        Assert.True(o.ConnessioneApertaOdbc())
        o.disposeAll()
        Dim scritte As ArrayList = Righe(cartella, "select errore, tipolog, programma, data from error")
        ' One row for each of the three TOWriteErr calls.
        Assert.Equal(3, scritte.Count)
        Assert.Contains(scritte.Cast(Of Collection), Function(r) r("errore") = "l'errore" And r("tipolog") = "E")
        Assert.Contains(scritte.Cast(Of Collection), Function(r) r("errore") = messaggio)
        Assert.Contains(scritte.Cast(Of Collection), Function(r) r("programma") = "Programma" And r("data") = Today)
        ' senza tabella la riga va nel log locale
        Assert.False(ToUtils.TOWriteErr("perso", "E", Radice & "/manca"))
        ' The failure reason goes to SQLVFP.log, separate from the named logs.
        Assert.Contains("manca non disponibile", File.ReadAllText(My.Application.Info.DirectoryPath & "/SQLVFP.log"))
    End Sub

    <Fact>
    Sub TOWriteErrSpezzaIMessaggiLunghi()
        Dim cartella As String = Dbfs()
        ' 600 caratteri in tre pezzi; l'ultimo, vicino a 240, finisce con apici
        Dim lungo As String = New String("a"c, 240) & New String("b"c, 240) & New String("c"c, 110) & "'fine''x'"
        ' The text is expected back whole, so splitting and quote escaping must neither lose nor
        ' duplicate apostrophes at piece boundaries.
        Assert.True(ToUtils.TOWriteErr(lungo, "E", cartella))
        ' 230 letters plus 9 apostrophes make 239 characters. Doubling each quote gives 248, so
        ' the escaped form crosses 240.
        Dim quasi240 As String = New String("d"c, 230) & "'''''''''"
        Assert.True(ToUtils.TOWriteErr(quasi240, "E", cartella))
        ' Sorting by length puts the 599-character message before the 239-character one.
        Dim scritti As ArrayList = Righe(cartella, "select errore from error order by length(errore) desc")
        Assert.Equal(lungo, scritti(0)("errore"))
        Assert.Equal(quasi240, scritti(1)("errore"))
    End Sub

    <Fact>
    Sub NumeriDiPiazzola()
        ' Type "A" adds 30000 (5 → 30005), while an unknown type "?" leaves the number unchanged.
        Assert.Equal(30005L, ToUtils.getAllRifFromTipoNumero("A", 5))
        Assert.Equal(12L, ToUtils.getAllRifFromTipoNumero("?", 12))
        Assert.Equal(5L, ToUtils.getNumPiazzFromGlb(30005))
        ' 30000 decodes as type "B" with number 10000, not as "A" with 0. Negatives pass through
        ' unchanged.
        Assert.Equal(10000L, ToUtils.getNumPiazzFromGlb(30000))
        Assert.Equal(-3L, ToUtils.getNumPiazzFromGlb(-3))
        Assert.Equal("A", ToUtils.getRifFromGlb(30005))
        Assert.Equal("B", ToUtils.getRifFromGlb(30000))
        Assert.Equal("T", ToUtils.getRifFromGlb(70001))
        Assert.Equal("P", ToUtils.getRifFromGlb(7))
        Assert.Equal("", ToUtils.getRifFromGlb(0))
        ' The number is right-aligned in four characters after the letter. 12345 keeps only its
        ' last four digits.
        Assert.Equal("A   7", ToUtils.getCcodiceFromTipoNumero("A", 7))
        Assert.Equal("O2345", ToUtils.getCcodiceFromTipoNumero("O", 12345))
    End Sub

    <Fact>
    Sub DateECartelle()
        ' Both ends are counted, so 1 to 3 January gives 3 and the same day gives 1. A reversed
        ' range gives 0, not a negative.
        Assert.Equal(3, ToUtils.getDateDiffinDays(#1/1/2026#, #1/3/2026#))
        Assert.Equal(1, ToUtils.getDateDiffinDays(#1/1/2026#, #1/1/2026#))
        Assert.Equal(0, ToUtils.getDateDiffinDays(#1/3/2026#, #1/1/2026#))
        ' VB date literals put the month first, so this is 5 December at 19:08:09.
        Dim d As Date = #12/5/2026 7:08:09 PM#
        ' getDataForTO keeps the month first, while the Ita variant puts the day first with a
        ' two-digit year; both use 24-hour time.
        Assert.Equal("12/05/2026", ToUtils.getDataForTO(d))
        Assert.Equal("19:08:09", ToUtils.getOraForTO(d))
        Assert.Equal("05/12/26 19:08:09", ToUtils.getDataOraItaForTO(d))
        Dim utente As String = Environment.UserName.ToLower()
        ' The user name is lower-cased and the path is joined with backslashes.
        Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\" & utente & "\sfera", ToUtils.getTmpDirForTO())
        Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\sfera", ToUtils.getCommonDirForTO())
    End Sub
End Class
