''' <summary>
''' Funzioni generali dei programmi che usano la libreria: versioni, log degli errori, posta,
''' cancellazione di file e cartelle.
''' </summary>
Public Module Generale

    ''' <summary>
    ''' Il programma che usa la libreria; la libreria stessa se non ce n'è uno.
    ''' </summary>
    Private Function assemblyChiamante() As System.Reflection.Assembly
        ' GetEntryAssembly gives Nothing when the first code to run is not managed, as when this
        ' library is loaded through COM. The library's own assembly then stands in, so the
        ' caller's name and version describe the library rather than a program.
        Dim chiamante As System.Reflection.Assembly = System.Reflection.Assembly.GetEntryAssembly()
        If chiamante Is Nothing Then chiamante = System.Reflection.Assembly.GetExecutingAssembly()
        Return chiamante
    End Function

    Public Function getSQLVFPCallerName() As String
        Return assemblyChiamante().GetName().Name
    End Function

    Public Function getSQLVFPCallerVersion() As String
        Return assemblyChiamante().GetName().Version.ToString()
    End Function

    Public Function getSQLVFPDllVersion() As String
        ' Unlike getSQLVFPCallerVersion, this is always the library's own version, even when an
        ' entry assembly exists.
        Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
    End Function

    Public Sub info_generali(ByRef versione As String, ByRef nome_app As String, ByRef nome_pc As String, ByRef dll_ver As String, ByRef dll_nome As String)
        versione = getSQLVFPCallerVersion()
        nome_app = getSQLVFPCallerName()
        nome_pc = System.Environment.MachineName
        dll_ver = getSQLVFPDllVersion()
        dll_nome = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name
    End Sub

    ''' <summary>
    ''' Scrive prefisso e testo nella tabella error di percorso\dbfs\ (TOWriteErr ripiega sul file
    ''' .log locale). Con mostra l'operatore vede anche il testo.
    ''' </summary>
    Public Function WriteLog(ByVal testo As String, ByVal tipolog As String, ByVal mostra As Boolean, ByVal prefisso As String, ByVal S_log As String, ByVal T_log As String, ByVal percorso As String, ByVal app As String) As Boolean
        ' The prefix goes only into the stored text; the message box shows testo alone. percorso
        ' gets \dbfs\ appended, so it must be the TO folder itself, and the result is whatever
        ' TOWriteErr returns.
        Dim riga As String = prefisso & testo
        WriteLog = TOWriteErr(riga, tipolog, percorso & "\dbfs\", Nothing, app)
        If mostra Then MsgBox(testo, MsgBoxStyle.Exclamation, app)
    End Function

    Public Function WriteLog_old(ByVal testo As String, ByVal nomefile As String) As Boolean
        Try
            ' Appends to a file in the running program's folder. Any exception, such as a
            ' read-only folder, becomes False instead of propagating, and nothing is logged.
            System.IO.File.AppendAllText(My.Application.Info.DirectoryPath & "\" & nomefile, testo & vbCrLf)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Un errore d'invio va nella tabella error di pathDbf e il risultato è False.
    ''' </summary>
    Public Function InviaEmail(ByVal pathDbf As String, ByVal server As String, ByVal mittente As String, ByVal destinatario As String, ByVal cc As String, ByVal ccn As String, ByVal oggetto As String, ByVal testo As String, ByVal porta As Integer, ByVal utente As String, ByVal password As String, ByVal ssl As Boolean, ByVal allegato As String) As Boolean
        Try
            ' Disposing the message also disposes its attachments, so the attached file is
            ' released even when Send throws.
            Using messaggio As New System.Net.Mail.MailMessage(mittente, destinatario, oggetto, testo)
                ' MailAddressCollection.Add parses a comma-separated list, so cc and ccn may hold
                ' several addresses; a malformed one throws and ends in the Catch.
                If cc <> "" Then messaggio.CC.Add(cc)
                If ccn <> "" Then messaggio.Bcc.Add(ccn)
                ' An attachment of "-" means none. A path that does not exist throws here, before
                ' any connection is made.
                If allegato <> "" And allegato <> "-" Then messaggio.Attachments.Add(New System.Net.Mail.Attachment(allegato))
                Using client As New System.Net.Mail.SmtpClient(server, porta)
                    ' Without a user name no credentials are set, so the server is contacted
                    ' anonymously.
                    If utente <> "" Then client.Credentials = New System.Net.NetworkCredential(utente, password)
                    client.EnableSsl = ssl
                    client.Send(messaggio)
                End Using
            End Using
            Return True
        Catch ex As Exception
            TOWriteErr("Errore inviando la mail a " & destinatario & " tramite " & server & vbCr & ex.Message, LOG_TYPE_ERRORE, pathDbf)
            Return False
        End Try
    End Function

    Public Function mykill(ByVal percorso_file As String, ByVal nome_file As String, ByVal modo As Integer) As Boolean
        Try
            ' File.Delete does not throw for a missing file whose folder exists, so that case also
            ' returns True; nome_file only labels the log line.
            System.IO.File.Delete(percorso_file)
            Return True
        Catch ex As Exception
            TOWriteLog("Errore cancellando " & nome_file & " (" & percorso_file & "): " & ex.Message, My.Application.Info.AssemblyName)
            Return False
        End Try
    End Function

    Public Function mykill_dir(ByVal cartella As String, ByVal cancella_cartella As Boolean) As Boolean
        Try
            ' Only files directly inside cartella are removed. With cancella_cartella,
            ' Directory.Delete without recursion throws if a subfolder remains, which gives False
            ' while the files already deleted stay deleted.
            For Each file As String In System.IO.Directory.GetFiles(cartella)
                System.IO.File.Delete(file)
            Next
            If cancella_cartella Then System.IO.Directory.Delete(cartella)
            Return True
        Catch ex As Exception
            TOWriteLog("Errore cancellando la cartella " & cartella & ": " & ex.Message, My.Application.Info.AssemblyName)
            Return False
        End Try
    End Function
End Module
