Imports System.Net
Imports System.Net.Sockets
Imports SQLVFP

''' <summary>
''' SQLServer sul sostituto TDS e Generale (log, posta, cancellazioni).
''' </summary>
Public Class ServizioTest

    Private Function PortaLibera() As Integer
        ' Port 0 makes the system pick a free port. The listener stops at once so the child
        ' process can bind it.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        PortaLibera = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    Private Function Avvia(ByVal programma As String, ByVal argomenti As String, ByVal porta As Integer) As Process
        Avvia = Process.Start(New ProcessStartInfo(programma, argomenti) With {.UseShellExecute = False})
        ' Polls up to 100 times, 100 ms apart (about 10 s), until a TCP connect succeeds. After
        ' that it returns the process anyway.
        For i As Integer = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", porta)
                End Using
                Exit Function
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Function

    <Fact>
    Sub SQLServerSulSostituto()
        Dim porta As Integer = PortaLibera()
        ' The server gets the port and a database file named after the port, so parallel runs do
        ' not share data.
        Dim server As Process = Avvia("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TdsServer.exe") & """ " & porta & " """ & Radice & "/" & porta & ".db""", porta)
        Try
            Dim s As New SQLServer
            Assert.True(s.preparaPreQuery("Data Source=127.0.0.1," & porta & ";User ID=sa;Password=x"), s.getLastError())
            Assert.True(s.executeSQLnoQuery("create table clienti (nome varchar(30), eta integer, saldo float, nato datetime)"))
            ' A multi-row insert whose second row is all nulls.
            Assert.True(s.executeSQLnoQuery("insert into clienti values (' Anna ', 40, 1.5, '1986-03-04 05:06:07'), (null, null, null, null)"))
            Dim clienti As ArrayList = s.executeSQLQuery("select * from clienti order by eta desc")
            Assert.Equal(2, clienti.Count)
            ' varchar values come back trimmed, integer as Long, float as Double and datetime as
            ' Date.
            Assert.Equal("Anna", clienti(0)("nome"))
            Assert.Equal(40L, clienti(0)("eta"))
            Assert.Equal(1.5, clienti(0)("saldo"))
            Assert.Equal(#3/4/1986 5:06:07 AM#, clienti(0)("nato"))
            ' A null varchar reads as "", while a null integer stays DBNull.
            Assert.Equal("", clienti(1)("nome"))
            Assert.True(IsDBNull(clienti(1)("eta")))
            ' una lettura fallita chiude il suo reader: la connessione resta usabile
            Assert.Null(s.executeSQLQuery("select eta, eta from clienti"))
            Assert.True(s.isRecordPresent("select * from clienti where eta = 40"))
            Assert.False(s.isRecordPresent("select * from clienti where eta = 41"))
            Assert.False(s.executeSQLnoQuery("insert into fornitori values (1)"))
            Assert.Contains("fornitori", s.getLastError())
            Assert.Null(s.executeSQLQuery("select * from fornitori"))
            s.disposeAll()
            Assert.False(s.ConnessioneAperta())
        Finally
            ' Kill is in Finally so the server never outlives a failed assertion.
            server.Kill()
        End Try
        Dim spento As New SQLServer
        ' Connect Timeout=3 makes the attempt on the killed server fail in about three seconds.
        Assert.False(spento.preparaPreQuery("Data Source=127.0.0.1," & porta & ";User ID=sa;Password=x;Connect Timeout=3"))
        Assert.Contains("Errore aprendo la connessione", spento.getLastError())
    End Sub

    <Fact>
    Sub WriteLogScriveNellaTabellaError()
        Dim cartellaTo As String = NuovoTo()
        ' The fourth argument is prefixed to the message. The folder is the tree root, and the
        ' error table is read from its dbfs subfolder.
        Assert.True(Generale.WriteLog("l'errore", "E", False, "Prog - ver: 1 - ", "", "", cartellaTo, "Prog"))
        Dim riga As Collection = Righe(cartellaTo & "/dbfs", "select errore, tipolog, programma from error")(0)
        Assert.Equal("Prog - ver: 1 - l'errore", riga("errore"))
        Assert.Equal("Prog", riga("programma"))
        Dim versione As String = "", nome As String = "", pc As String = "", dllVer As String = "", dllNome As String = ""
        ' info_generali fills its five ByRef arguments.
        Generale.info_generali(versione, nome, pc, dllVer, dllNome)
        Assert.Equal(Environment.MachineName, pc)
        Assert.Equal("SQLVFP", dllNome)
        Assert.Equal(GetType(Generale).Assembly.GetName().Version.ToString(), dllVer)
        Assert.Equal(getSQLVFPCallerName(), nome)
    End Sub

    <Fact>
    Sub WriteLogOldEcancellazioni()
        Dim nome As String = "old" & Guid.NewGuid().ToString("N") & ".log"
        ' Appends a line ending in CRLF to the file named exactly as given, extension included.
        Assert.True(Generale.WriteLog_old("uno", nome))
        Assert.True(Generale.WriteLog_old("due", nome))
        Assert.Equal("uno" & vbCrLf & "due" & vbCrLf, File.ReadAllText(My.Application.Info.DirectoryPath & "/" & nome))
        Dim cartella As String = NuovoTo() & "/tmp"
        File.WriteAllText(cartella & "/a.txt", "")
        File.WriteAllText(cartella & "/b.txt", "")
        Assert.True(Generale.mykill(cartella & "\a.txt", "a.txt", 0))
        Assert.False(File.Exists(cartella & "/a.txt"))
        ' With False only the files go and the folder stays. With True the folder is removed, and
        ' a second removal returns False.
        Assert.True(Generale.mykill_dir(cartella & "\", False))
        Assert.Empty(Directory.GetFiles(cartella))
        Assert.True(Generale.mykill_dir(cartella, True))
        Assert.False(Directory.Exists(cartella))
        Assert.False(Generale.mykill_dir(cartella, True))
    End Sub

    <Fact>
    Sub InviaEmailConSmtp()
        Dim cartellaTo As String = NuovoTo()
        Dim porta As Integer = PortaLibera()
        Dim posta As String = cartellaTo & "/posta"
        Dim allegato As String = cartellaTo & "/tmp/allegato.txt"
        File.WriteAllText(allegato, "allegato")
        ' aiosmtpd's Mailbox handler stores each message as a maildir file under posta/new, read
        ' below.
        Dim smtp As Process = Avvia("/usr/bin/python3", "-m aiosmtpd -n -l 127.0.0.1:" & porta & " -c aiosmtpd.handlers.Mailbox " & posta, porta)
        Try
            ' The first argument is the dbfs folder where errors are logged. User and password are
            ' empty, and the last argument is the attachment path.
            Assert.True(Generale.InviaEmail(cartellaTo & "/dbfs\", "127.0.0.1", "da@company.example", "a@company.example", "cc@company.example", "", "Oggetto", "Il testo", porta, "", "", False, allegato))
        Finally
            smtp.Kill()
        End Try
        Dim messaggio As String = File.ReadAllText(Directory.GetFiles(posta & "/new")(0))
        Assert.Contains("Subject: Oggetto", messaggio)
        Assert.Contains("Cc: cc@company.example", messaggio)
        Assert.Contains("allegato.txt", messaggio)
        ' senza server: False e una riga in error
        Assert.False(Generale.InviaEmail(cartellaTo & "/dbfs\", "127.0.0.1", "da@company.example", "a@company.example", "", "", "Oggetto", "Il testo", porta, "utente", "pw", False, "-"))
        Assert.Contains("Errore inviando la mail", Righe(cartellaTo & "/dbfs", "select errore from error")(0)("errore"))
    End Sub
End Class
