Imports Microsoft.Win32
Imports System.Runtime.InteropServices
''' <summary>
''' Holds the global state that every part of the program reads and writes, together with the Win32
''' declarations, the global error handlers and the document-archive data functions. Most functions
''' here use percorso and tablePath, so imposta_variabili must run before them.
''' </summary>
Module Module1
    ''' <summary>
    ''' percorso is the root folder passed to imposta_variabili. tablePath is percorso plus "\dbfs\"
    ''' and is the ODBC path used by the archive functions. mailBody is a shared buffer that the two
    ''' exception handlers fill and then clear. Prefisso_log, S_log, T_log and Mia_App are passed to
    ''' every WriteLog call.
    ''' </summary>
    Public Versione_Mia_App, Mia_App, Prefisso_log, percorso_log, percorso, S_log, T_log, S_testo, PC_Name, mailBody, tablePath As String
    ''' <summary>
    ''' Is_Debug becomes True only when the arc_doc_dbg.ini file exists under percorso\to32.
    ''' </summary>
    Public Is_Debug, exp_one, exp_all As Boolean
    Public UserMode As Integer
    ''' <summary>
    ''' last_path is the arcdocpath preference that carica_pref reads from the per-user temp folder
    ''' in Personal_Sfera. Utente is the operator name, which move_all_doc writes into the utente
    ''' column.
    ''' </summary>
    Public last_path, Personal_Sfera, Utente As String
    ''' <summary>
    ''' move_all_doc overwrites exp_doc with the name of each file it moves. After the loop it still
    ''' holds the name of the last file.
    ''' </summary>
    Public exp_doc, exp_tipo, exp_codice As String
    ''' <summary>
    ''' imposta_variabili fills these flags from registry ProgID lookups when the program starts.
    ''' </summary>
    Public word_present, excell_present, power_present, publisher_present, opendoc_present, openxls_present As Boolean

    ''' <summary>
    ''' These values are passed as nCmdShow to ShowWindow. Maximize and ShowMaximized share the
    ''' value 3.
    ''' </summary>
    Enum ShowWindowCommands As Integer
        Hide = 0
        Normal = 1
        ShowMinimized = 2
        Maximize = 3
        ShowMaximized = 3
        ShowNoActivate = 4
        Show = 5
        Minimize = 6
        ShowMinNoActive = 7
        ShowNA = 8
        Restore = 9
        ShowDefault = 10
        ForceMinimize = 11
    End Enum

    ''' <summary>
    ''' FindWindow returns IntPtr.Zero when no top-level window matches the class or title.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr

    End Function

    <System.Runtime.InteropServices.DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Function ShowWindow(ByVal hwnd As IntPtr, ByVal nCmdShow As ShowWindowCommands) As Boolean

    End Function

    ''' <summary>
    ''' Both functions return nonzero for True, so callers compare the Integer result against 0.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll")> _
    Public Function IsIconic(ByVal hWnd As IntPtr) As Integer

    End Function

    <System.Runtime.InteropServices.DllImport("user32.dll")> _
    Public Function IsWindowVisible(ByVal hWnd As IntPtr) As Integer

    End Function
#Region "Chiamate API per gestire i menu"
    ''' <summary>
    ''' MF_BYPOSITION makes RemoveMenu read nPosition as a zero-based index rather than a command
    ''' ID.
    ''' </summary>
    Private Const MF_BYPOSITION As Integer = &H400
    Private Const MF_REMOVE As Integer = &H1000
    ''' <summary>
    ''' In the standard window menu the last item is Close and the item before it is a separator.
    ''' Removing both by position drops the Close command, which also disables the caption's X
    ''' button.
    ''' </summary>
    Public Sub RemoveCloseButton(ByVal frmForm As Form)
        Dim hMenu As IntPtr
        Dim nCount As Integer
        ' Passing bRevert = 0 returns the window's own modifiable copy of the system menu, not a
        ' reset copy.
        hMenu = GetSystemMenu(frmForm.Handle, 0)
        If Not hMenu.Equals(IntPtr.Zero) Then
            nCount = GetMenuItemCount(hMenu)
            If nCount > 0 Then
                ' The last item is removed first so that index nCount - 2 still points at the item
                ' before it. For example, with 7 items, index 6 goes first and then index 5.
                RemoveMenu(hMenu, nCount - 1, MF_BYPOSITION Or MF_REMOVE)
                RemoveMenu(hMenu, nCount - 2, MF_BYPOSITION Or MF_REMOVE)
                ' DrawMenuBar repaints the caption so the removed Close command is reflected right
                ' away.
                DrawMenuBar(frmForm.Handle)
            End If
        End If
    End Sub
    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Function GetSystemMenu(ByVal hWnd As IntPtr, ByVal bRevert As Integer) As IntPtr

    End Function
    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Function GetMenuItemCount(ByVal hMenu As IntPtr) As Integer

    End Function
    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Function DrawMenuBar(ByVal hWnd As IntPtr) As Integer

    End Function
    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Function RemoveMenu(ByVal hMenu As IntPtr, ByVal nPosition As Integer, ByVal wFlags As Integer) As Integer

    End Function
#End Region

    ''' <summary>
    ''' Application.ThreadException catches exceptions raised on the Windows Forms UI thread.
    ''' AppDomain.UnhandledException catches those from any other thread. imposta_variabili calls
    ''' this as its last step, so errors raised before that point are not reported by these
    ''' handlers.
    ''' </summary>
    Public Sub preparazioneAllaGestioneEccezioniNonGestite()
        ' Collego la gestione degli errori globale
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf MYExHandler
        AddHandler Application.ThreadException, AddressOf MYThreadHandler
    End Sub

    ''' <summary>
    ''' Builds a report from the top stack frame's line number, the machine name and the stack
    ''' trace. It writes the report to a fixed log file, sends it by email on port 25 and finally
    ''' writes it to the application log. tablePath must already be set, because the email call
    ''' receives it.
    ''' </summary>
    Sub MYExHandler(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Dim objError As Exception
        objError = CType(e.ExceptionObject, Exception)
        Dim trace As New System.Diagnostics.StackTrace(objError, True)
        ' GetFileLineNumber returns 0 when no debug symbols are available for that frame.
        mailBody = "Linea dell'errore: " & trace.GetFrame(0).GetFileLineNumber().ToString & vbCr
        mailBody = mailBody & PC_Name & vbCr & objError.StackTrace

        SQLVFP.Generale.WriteLog_old(mailBody, "Arc_DocEx.log")
        SQLVFP.Generale.InviaEmail(tablePath, "www.company.example", "Arc_DocEx@company.example", "support@company.example", "", "", "Eccezione non gestita", mailBody, 25, "", "", False, "-")

        ' Any CRLF pairs inside the stack trace are turned into single CRs, matching the vbCr
        ' separators used when building mailBody.
        SQLVFP.Generale.WriteLog("Errore: " & mailBody.Replace(vbCrLf, vbCr), "E", True, Prefisso_log, S_log, T_log, percorso, Mia_App)
        ' mailBody is shared, so it is cleared here so that the next report starts empty.
        mailBody = ""
    End Sub

    ''' <summary>
    ''' Handles UI-thread exceptions the same way as MYExHandler, but with a different fixed log
    ''' file name and sender.
    ''' </summary>
    Sub MYThreadHandler(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        Dim trace As New System.Diagnostics.StackTrace(e.Exception, True)
        mailBody = "Linea dell'errore: " & trace.GetFrame(0).GetFileLineNumber().ToString & vbCr
        mailBody = mailBody & PC_Name & vbCr & e.Exception.StackTrace

        SQLVFP.Generale.WriteLog_old(mailBody, "Arc_DocTread.log")
        SQLVFP.Generale.InviaEmail(tablePath, "www.company.example", "Arc_DoC@company.example", "support@company.example", "", "", "Eccezione non gestita", mailBody, 25, "", "", False, "-")

        SQLVFP.Generale.WriteLog("Errore: " & mailBody.Replace(vbCrLf, vbCr), "E", True, Prefisso_log, S_log, T_log, percorso, Mia_App)
        mailBody = ""
    End Sub

    ''' <summary>
    ''' Initialises the global state in a fixed order. The paths and the log header come first,
    ''' because carica_pref logs with Prefisso_log and percorso on failure. The registry flags and
    ''' tablePath follow, and the global exception handlers are registered last.
    ''' </summary>
    Sub imposta_variabili(ByVal To_path, ByVal to_tipo, ByVal to_codice, ByVal to_UserMode, ByVal to_operatore)
        Dim dll_nome As String = ""
        Dim dll_ver As String = ""
        percorso = To_path
        percorso_log = To_path & "\pilot"
        UserMode = to_UserMode
        Utente = to_operatore

        ' Versione_Mia_App and Mia_App are passed here but overwritten just below from the
        ' executable's file version info. Only dll_ver and dll_nome from this call reach
        ' Prefisso_log.
        SQLVFP.Generale.info_generali(Versione_Mia_App, Mia_App, PC_Name, dll_ver, dll_nome)

        Versione_Mia_App = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart & "." & _
        System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart & "." & _
        System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart & "." & _
        System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FilePrivatePart & " " & _
        System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).Comments

        Mia_App = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).ProductName

        Prefisso_log = Mia_App & " - ver: " & Versione_Mia_App & " - " & dll_nome & ".dll -ver: " & dll_ver & vbCr & vbCr
        percorso_log = To_path & "\pilot"

        ' carica_pref opens its ODBC source in the per-user temp folder, not in tablePath, which
        ' is set only later.
        Personal_Sfera = SQLVFP.ToUtils.getTmpDirForTO()
        last_path = carica_pref(Personal_Sfera & "\")

        If IO.File.Exists(percorso & "\to32\arc_doc_dbg.ini") Then Is_Debug = True

        ' Each flag is True when the matching ProgID key exists under HKEY_CLASSES_ROOT. The
        ' Access and Outlook checks are not used here.
        word_present = isInstalledMS(MSApp.Word)
        excell_present = isInstalledMS(MSApp.Excel)
        power_present = isInstalledMS(MSApp.Powerpoint)
        publisher_present = isInstalledMS(MSApp.Publisher)
        opendoc_present = isInstalledOpen(OpenApp.Doc)
        openxls_present = isInstalledOpen(OpenApp.Xls)

        ' The trailing backslash is part of the value that InstanziaOdbc receives in every archive
        ' function below.
        tablePath = percorso & "\dbfs\"

        preparazioneAllaGestioneEccezioniNonGestite()

    End Sub


    ''' <summary>
    ''' Returns the arcdocpath value from the first usr_prefs row. When the table is empty, it
    ''' inserts "C:\" and returns that. On an exception it returns "", because carica_pref was set
    ''' to "" before Exit Function.
    ''' </summary>
    Function carica_pref(ByVal table_path As String)
        Dim mq As String = Nothing
        Dim MCol As Collection
        Dim m_pref As String
        Dim m_lista As ArrayList
        m_pref = ""
        carica_pref = ""
        Dim sql_tipo As New SQLVFP.SQLVFP
        Try
            sql_tipo.InstanziaOdbc(table_path)
            sql_tipo.ApriConnessioneOdbc()

            mq = "select arcdocpath from usr_prefs"
            m_lista = sql_tipo.executeSQLQueryOdbc(mq)
            ' An empty table gets a seed row, so later calls find a preference instead of
            ' inserting again.
            If m_lista.Count = 0 Then

                mq = "insert into usr_prefs (arcdocpath) values ('" & "C:\" & "')"
                m_lista = sql_tipo.executeSQLQueryOdbc(mq)
                m_pref = "C:\"

            Else
                ' Only the first row is read; any further rows are ignored.
                MCol = m_lista.Item(0)
                m_pref = MCol("arcdocpath")
            End If

            ' A driver error is only logged here; m_pref is still returned to the caller.
            If sql_tipo.getLastError IsNot Nothing Then
                SQLVFP.Generale.WriteLog("Errore: " & sql_tipo.getLastError, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
                SQLVFP.Generale.WriteLog("sottoprocesso Carica_lista terminato" & vbCr, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            End If
            sql_tipo.ChiudiConnessioneOdbc()
            sql_tipo = Nothing

        Catch ex As Exception
            sql_tipo.disposeAll()
            SQLVFP.Generale.WriteLog("Errore: " & ex.ToString() & "-> " & mq, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            SQLVFP.Generale.WriteLog("sottoprocesso Carica_lista terminato" & vbCr, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Exit Function
        End Try
        Return m_pref
    End Function

    ''' <summary>
    ''' Inserts one arc_doc row and returns True on success or False on any driver error or
    ''' exception. Optional arguments left at "__" mean "use the default": the file's own timestamps
    ''' for the dates and PC_Name for the machine.
    ''' </summary>
    Function scrivi_in_arc_doc(ByVal to_tipo, ByVal to_codice, ByVal to_nome_file, ByVal to_nome_orig, ByVal to_note_doc, ByVal to_no_delete, ByVal to_no_import, ByVal to_utente, ByVal to_no_modify, Optional ByVal to_macchina = "__", Optional ByVal to_data_creaz = "__", Optional ByVal to_data_last = "__", Optional ByVal to_nome_app = " ", Optional ByVal to_modello = " ")
        Dim m_data_creaz As String = ""
        Dim m_data_last As String = ""
        Dim msql1 As String = Nothing
        Dim mdatadaconv As Date
        Dim mdatadaconv_last As Date
        Dim m_creaz_to As String
        Dim m_last_to As String

        ' The dates are read from the timestamps of to_nome_orig only when both date arguments are
        ' left at "__".
        If to_data_last = "__" And to_data_creaz = "__" Then
            leggi_date_filename(to_nome_orig, m_data_creaz, m_data_last)
        Else
            m_data_creaz = to_data_creaz
            m_data_last = to_data_last

        End If

        ' The three flags are turned into 1 or 0 because they are concatenated into the SQL text
        ' rather than bound as parameters.
        If to_no_delete Then
            to_no_delete = 1
        Else
            to_no_delete = 0
        End If
        If to_no_import Then
            to_no_import = 1
        Else
            to_no_import = 0
        End If

        If to_no_modify Then
            to_no_modify = 1
        Else
            to_no_modify = 0
        End If

        ' The date text is converted to a Date for getDataForTO. Everything from character 10 on
        ' is then appended, and every "." becomes ":". For example, "25/03/2021 14.30.05"
        ' contributes " 14:30:05" after the formatted date.
        mdatadaconv = m_data_creaz
        m_creaz_to = SQLVFP.ToUtils.getDataForTO(mdatadaconv)
        m_creaz_to = m_creaz_to & m_data_creaz.Substring(10)
        m_creaz_to = m_creaz_to.Replace(".", ":")

        mdatadaconv_last = m_data_last
        m_last_to = SQLVFP.ToUtils.getDataForTO(mdatadaconv_last)
        m_last_to = m_last_to & m_data_last.Substring(10)
        m_last_to = m_last_to.Replace(".", ":")

        ' The machine name defaults to the current PC when the caller leaves "__".
        If to_macchina = "__" Then
            to_macchina = PC_Name
        End If


        Dim sql_esc As New SQLVFP.SQLVFP
        Try
            sql_esc.InstanziaOdbc(tablePath)
            sql_esc.ApriConnessioneOdbc()
            ' The two dates are inlined between braces as date literals. The nine "?" placeholders
            ' bind, in order: tipo, codice, nome_file, utente, macchina, nome_orig, note_doc,
            ' nome_app and modello. That order must match the arguments on the next line.
            msql1 = "insert into arc_doc (tipo, codice, nome_file, utente, macchina, data_creaz, data_last, nome_orig, note_doc, no_delete, no_import,no_modify,nome_app,modello) values (?, ?, ?, ?, ?, {" & m_creaz_to & "}, {" & m_last_to & "}, ?, ?," & to_no_delete & ", " & to_no_import & ", " & to_no_modify & ",?, ?)"
            sql_esc.executeSQLnoQueryOdbc(msql1, to_tipo, to_codice, to_nome_file, to_utente, to_macchina, to_nome_orig, to_note_doc, to_nome_app, to_modello)
            ' The connection is closed before returning False, so a failed insert does not leave
            ' it open.
            If sql_esc.getLastError() IsNot Nothing Then
                SQLVFP.Generale.WriteLog("Errore: " & sql_esc.getLastError(), "E", True, Prefisso_log, S_log, T_log, percorso, Mia_App)
                SQLVFP.Generale.WriteLog("sottoprocesso metti_in_lista terminato" & vbCr, "E", True, Prefisso_log, S_log, T_log, percorso, Mia_App)
                sql_esc.ChiudiConnessioneOdbc()
                sql_esc = Nothing
                Return False
            End If
            sql_esc.ChiudiConnessioneOdbc()
            sql_esc = Nothing

        Catch ex As Exception
            sql_esc.disposeAll()
            SQLVFP.Generale.WriteLog("Errore: " & ex.ToString() & "-> " & msql1, "E", True, Prefisso_log, S_log, T_log, percorso, Mia_App)
            SQLVFP.Generale.WriteLog("sottoprocesso metti_in_lista terminato" & vbCr, "E", True, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns its results through the ByRef arguments, the creation and last-write times of the
    ''' file, and no function value.
    ''' </summary>
    Function leggi_date_filename(ByVal nome, ByRef mdata_creaz, ByRef mdata_last)
        Dim finfo As New System.IO.FileInfo(nome)
        mdata_creaz = finfo.CreationTime
        mdata_last = finfo.LastWriteTime
    End Function

    ''' <summary>
    ''' Moves every archived file of (exp_tipo, exp_codice) into the folder for (to_tipo,
    ''' to_codice). It renames a file when that name is already taken, rewrites each row's key and
    ''' name, and finally removes the source folder if it has no files left. It returns False on a
    ''' driver error or exception and True otherwise.
    ''' </summary>
    Function move_all_doc(ByVal exp_tipo, ByVal exp_codice, ByVal to_tipo, ByVal to_codice, ByVal to_note)
        Dim mpathdest
        ' Archive folders follow the layout percorso\attachments\Archiviazione
        ' Documentale\<tipo>\<codice>.
        mpathdest = percorso & "\attachments\Archiviazione Documentale\" & to_tipo & "\" & to_codice
        Dim mpathsource
        Dim n_dest As String = Nothing
        Dim n_orig As String = Nothing
        Dim m_doc As Collection
        Dim m_lista As ArrayList
        Dim app_doc As String
        Dim app_str
        Dim sql_esc As New SQLVFP.SQLVFP
        Try
            sql_esc.InstanziaOdbc(tablePath)
            sql_esc.ApriConnessioneOdbc()

            n_orig = "select nome_file from arc_doc where tipo=? and codice=?"
            m_lista = sql_esc.executeSQLQueryOdbc(n_orig, False, exp_tipo, exp_codice)

            If Not m_lista Is Nothing Then
                If m_lista.Count > 0 Then
                    For j = 0 To m_lista.Count - 1
                        m_doc = m_lista(j)
                        app_doc = m_doc("nome_file")
                        ' The original name is kept in exp_doc because the update below must find
                        ' the row by its old nome_file.
                        exp_doc = app_doc
                        mpathsource = percorso & "\attachments\Archiviazione Documentale\" & exp_tipo & "\" & exp_codice & "\" & app_doc

                        Dim contatore As Integer = 0
                        Dim estensione As String
                        Dim suffisso

                        estensione = IO.Path.GetExtension(app_doc)

                        ' On a name clash the loop tries name(0).ext, then name(1).ext, and so on.
                        ' For example, "fattura.pdf" becomes "fattura(0).pdf", or "fattura(1).pdf"
                        ' if that is taken too. A name without an extension gets just "(0)"
                        ' appended.
                        If System.IO.File.Exists(mpathdest & "\" & app_doc) Then
                            ' The Until condition is never true, so the only way out is the Exit
                            ' Do that runs once a free name has been used.
                            Do
                                suffisso = "(" & contatore & ")" & estensione
                                app_str = If(estensione = "", app_doc & suffisso, app_doc.Replace(estensione, suffisso))

                                If Not System.IO.Directory.Exists(mpathdest) Then
                                    System.IO.Directory.CreateDirectory(mpathdest)
                                End If

                                If Not System.IO.File.Exists(mpathdest & "\" & app_str) Then
                                    ' The copy followed by Kill acts as a move. If the copy
                                    ' throws, the source file stays and the Catch returns False.
                                    FileCopy(mpathsource, mpathdest & "\" & app_str)
                                    Kill(mpathsource)
                                    app_doc = app_str
                                    Exit Do
                                End If
                                contatore = contatore + 1

                            Loop Until 1 = 0
                        Else
                            If Not System.IO.Directory.Exists(mpathdest) Then
                                System.IO.Directory.CreateDirectory(mpathdest)
                            End If
                            FileCopy(mpathsource, mpathdest & "\" & app_doc)
                            Kill(mpathsource)

                        End If
                        ' The row is found by its old name and old key. Its key, its possibly
                        ' renamed nome_file, its note and utente are then replaced.
                        n_dest = "update arc_doc SET tipo = ?,codice= ?,nome_file=?,note_doc=?,utente=? where nome_file= ? and tipo=? and codice=?"
                        sql_esc.executeSQLnoQueryOdbc(n_dest, to_tipo, to_codice, app_doc, to_note, Utente, exp_doc, exp_tipo, exp_codice)

                    Next j
                End If
            Else
                Dim errore_r As String = "ERRORE non ci sono strutture"
            End If
            ' getLastError is checked once, after all files have been moved and updated.
            If sql_esc.getLastError IsNot Nothing Then
                SQLVFP.Generale.WriteLog("Errore: " & sql_esc.getLastError, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
                SQLVFP.Generale.WriteLog("sottoprocesso importa_all terminato" & vbCr, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
                sql_esc.ChiudiConnessioneOdbc()
                sql_esc = Nothing
                Return False
            End If
            sql_esc.ChiudiConnessioneOdbc()
            sql_esc = Nothing
        Catch ex As Exception
            sql_esc.disposeAll()
            SQLVFP.Generale.WriteLog("Errore: " & ex.ToString() & "-> " & n_orig, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            SQLVFP.Generale.WriteLog("sottoprocesso importa_all terminato" & vbCr, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Return False
        End Try

        ' The source folder is deleted only when Dir finds no file left in it.
        mpathsource = percorso & "\attachments\Archiviazione Documentale\" & exp_tipo & "\" & exp_codice

        If IO.Directory.Exists(mpathsource) AndAlso Dir(mpathsource & "\*.*") = "" Then IO.Directory.Delete(mpathsource)

        Return True
    End Function

    ''' <summary>
    ''' Deletes every arc_doc row for tipo and codice, then empties and removes that folder. It
    ''' returns False on a driver error or exception; if the folder removal throws, the rows are
    ''' already deleted.
    ''' </summary>
    Function bomba_doc(ByRef tipo, ByRef codice)
        Dim m_del As String = Nothing
        Dim n_cart
        n_cart = percorso & "\attachments\Archiviazione Documentale\" & tipo & "\" & codice
        Dim sql_esc As New SQLVFP.SQLVFP
        Try

            sql_esc.InstanziaOdbc(tablePath)
            sql_esc.ApriConnessioneOdbc()
            m_del = "delete from arc_doc where tipo=? and codice=?"
            Dim m_lista As ArrayList = sql_esc.executeSQLQueryOdbc(m_del, False, tipo, codice)
            If sql_esc.getLastError() IsNot Nothing Then
                SQLVFP.Generale.WriteLog("Errore: " & sql_esc.getLastError(), "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
                SQLVFP.Generale.WriteLog("sottoprocesso bomba_doc terminato" & vbCr, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
                sql_esc.ChiudiConnessioneOdbc()
                sql_esc = Nothing
                Return False
            End If
            sql_esc.ChiudiConnessioneOdbc()
            sql_esc = Nothing
            ' mykill_dir empties the folder first, because Directory.Delete without the recursive
            ' flag needs an empty folder.
            SQLVFP.Generale.mykill_dir(n_cart & "\", False)
            IO.Directory.Delete(percorso & "\attachments\Archiviazione Documentale\" & tipo & "\" & codice)
        Catch ex As Exception
            ' sql_esc is already Nothing when a folder step throws, so this check avoids calling
            ' disposeAll on Nothing.
            If sql_esc IsNot Nothing Then sql_esc.disposeAll()
            SQLVFP.Generale.WriteLog("Errore: " & ex.ToString() & "-> " & m_del, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            SQLVFP.Generale.WriteLog("sottoprocesso bomba_doc terminato" & vbCr, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns the number of archived files for tipo and codice, or -1 on a driver error or
    ''' exception. listadoc is reset to "" and then filled with each nome_file followed by vbCr. For
    ''' example, two files give "a.pdf" &amp; vbCr &amp; "b.doc" &amp; vbCr.
    ''' </summary>
    Function many_doc(ByVal tipo, ByVal codice, Optional ByRef listadoc = "_")
        Dim mpath
        Dim m_lista As ArrayList
        Dim mq As String = Nothing
        Dim m_col As Collection
        mpath = percorso & "\attachments\Archiviazione Documentale\" & tipo & "\" & codice
        Dim appdoc, err_r As String

        Dim sql_tipo As New SQLVFP.SQLVFP
        Try
            sql_tipo.InstanziaOdbc(tablePath)
            sql_tipo.ApriConnessioneOdbc()

            mq = "select nome_file from arc_doc where tipo=? and codice=?"
            m_lista = sql_tipo.executeSQLQueryOdbc(mq, False, tipo, codice)
            appdoc = ""
            listadoc = ""
            If Not m_lista Is Nothing Then
                ' The count is assigned to the function name, so a normal run returns it without
                ' an explicit Return.
                many_doc = m_lista.Count
                If m_lista.Count > 0 And listadoc <> "_" Then
                    For I = 0 To m_lista.Count - 1
                        m_col = m_lista(I)
                        appdoc = m_col("nome_file")
                        listadoc = listadoc & appdoc & vbCr
                    Next I
                End If
            Else
                many_doc = -1
                err_r = "ERRORE non ci sono strutture"
            End If

            If sql_tipo.getLastError() IsNot Nothing Then
                SQLVFP.Generale.WriteLog("Errore: " & sql_tipo.getLastError(), "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
                SQLVFP.Generale.WriteLog("sottoprocesso importa_all terminato" & vbCr, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
                sql_tipo.ChiudiConnessioneOdbc()
                sql_tipo = Nothing
                Return -1
            End If
            sql_tipo.ChiudiConnessioneOdbc()
            sql_tipo = Nothing
        Catch ex As Exception
            sql_tipo.disposeAll()
            SQLVFP.Generale.WriteLog("Errore: " & ex.ToString() & "-> " & mq, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            SQLVFP.Generale.WriteLog("sottoprocesso importa_all terminato" & vbCr, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Return -1

        End Try

    End Function

    ''' <summary>
    ''' Counts the rows whose nome_file and nome_orig match the given names without regard to case,
    ''' and returns -1 on error. Both arguments are lowercased first so they compare equal to the
    ''' SQL lower() of each column.
    ''' </summary>
    Function cerca_doc(ByVal tipo, ByVal codice, ByVal nomefile, ByVal fileorig)
        Dim mq As String = Nothing
        Dim m_lista As ArrayList
        nomefile = LCase(nomefile)
        fileorig = LCase(fileorig)
        Dim sql_tipo As New SQLVFP.SQLVFP
        Try
            sql_tipo.InstanziaOdbc(tablePath)
            sql_tipo.ApriConnessioneOdbc()
            ''keyword to lower case

            mq = "select nome_file from arc_doc where tipo=? and codice=? and lower(nome_file)=? and lower(nome_orig)=?"
            m_lista = sql_tipo.executeSQLQueryOdbc(mq, False, tipo, codice, nomefile, fileorig)
            If Not m_lista Is Nothing Then
                cerca_doc = m_lista.Count
            Else
                cerca_doc = -1
            End If

            If sql_tipo.getLastError() IsNot Nothing Then
                SQLVFP.Generale.WriteLog("Errore: " & sql_tipo.getLastError(), "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
                SQLVFP.Generale.WriteLog("sottoprocesso importa_all terminato" & vbCr, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
                sql_tipo.ChiudiConnessioneOdbc()
                sql_tipo = Nothing
                Return -1
            End If
            sql_tipo.ChiudiConnessioneOdbc()
            sql_tipo = Nothing
        Catch ex As Exception
            sql_tipo.disposeAll()
            SQLVFP.Generale.WriteLog("Errore: " & ex.ToString() & "-> " & mq, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            SQLVFP.Generale.WriteLog("sottoprocesso importa_all terminato" & vbCr, "E", False, Prefisso_log, S_log, T_log, percorso, Mia_App)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Each member maps, in isInstalledMS, to a registry ProgID of the form
    ''' "&lt;Name&gt;.Application".
    ''' </summary>
    Public Enum MSApp
        Word
        Excel
        Access
        Outlook
        Publisher
        Powerpoint

    End Enum

    Public Enum OpenApp
        Doc
        Xls
        Ppt
    End Enum

    ''' <summary>
    ''' Reports an application as installed when its ProgID key can be opened under
    ''' HKEY_CLASSES_ROOT. The key is closed straight away, because only its existence matters.
    ''' </summary>
    Public Function isInstalledMS(ByVal App As MSApp) As Boolean
        Dim app_str As String
        Select Case App
            Case MSApp.Access : app_str = "Access.Application"
            Case MSApp.Excel : app_str = "Excel.Application"
            Case MSApp.Word : app_str = "Word.Application"
            Case MSApp.Outlook : app_str = "Outlook.Application"
            Case MSApp.Powerpoint : app_str = "Powerpoint.Application"
            Case MSApp.Publisher : app_str = "Publisher.Application"
        End Select
        Dim chiave As Microsoft.Win32.RegistryKey = Registry.ClassesRoot.OpenSubKey(app_str)

        If chiave Is Nothing Then
            Return False
        Else
            chiave.Close()
            Return True
        End If
    End Function

    ''' <summary>
    ''' Uses the same registry test as isInstalledMS, applied to the OpenOffice ProgIDs of each
    ''' document kind.
    ''' </summary>
    Public Function isInstalledOpen(ByVal App As OpenApp) As Boolean
        Dim app_str As String
        Select Case App
            Case OpenApp.Doc : app_str = "OpenOffice.Doc"
            Case OpenApp.Xls : app_str = "OpenOffice.Xls"
            Case OpenApp.Ppt : app_str = "OpenOffice.Ppt"

        End Select
        Dim chiave As Microsoft.Win32.RegistryKey = Registry.ClassesRoot.OpenSubKey(app_str)

        If chiave Is Nothing Then
            Return False
        Else
            chiave.Close()
            Return True
        End If
    End Function


End Module
