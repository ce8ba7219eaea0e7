''' <summary>
''' Shared helpers for a Visual FoxPro-backed application: appending text to a local log file,
''' inserting error records into an "error" table through an SQLVFP object, mapping between a global
''' position number and a type letter plus local number, and formatting dates, times and folder
''' paths. The error writers all funnel into the four-argument TOWriteErr. It prepares the object on
''' the database path and builds one INSERT, and it falls back to the local log file when
''' preparation or the insert fails. The position helpers share the SOGLIA_ bands: a type's base is
''' added to a local number, and the bands are tested from highest to lowest to reverse it.
''' </summary>
Public Module ToUtils
    ''' <summary>
    ''' Each base starts a band for one type: a global number greater than a base but not greater
    ''' than the next belongs to it, e.g. 20001 to 30000 map to "B" with local numbers 1 to 10000,
    ''' while anything above 70000 is "T".
    ''' </summary>
    Public Const SOGLIA_BUNGALOW As Integer = 20000
    Public Const SOGLIA_CAMERE As Integer = 30000
    Public Const SOGLIA_CABINE As Integer = 40000
    Public Const SOGLIA_OMBRELLONI As Integer = 50000
    Public Const SOGLIA_RESIDENCE As Integer = 60000
    Public Const SOGLIA_TAVOLI As Integer = 70000

    Public Const LOG_TYPE_AGGIUNGI As Char = "A"c
    Public Const LOG_TYPE_CANCELLAZIONE As Char = "C"c
    Public Const LOG_TYPE_DATI_INCOERENTI As Char = "D"c
    Public Const LOG_TYPE_ERRORE As Char = "E"c
    Public Const LOG_TYPE_CONIFUGRAZIONE As Char = "F"c
    Public Const LOG_TYPE_CONFIGURAZIONE_ERRORE As Char = "G"c
    Public Const LOG_TYPE_GUASTO_HARDWARE As Char = "H"c
    Public Const LOG_TYPE_INFO As Char = "I"c
    Public Const LOG_TYPE_MODIFICA As Char = "M"c
    Public Const LOG_TYPE_OPERAZIONE_ERRATA As Char = "O"c
    Public Const LOG_TYPE_RIPARAZIONE_ERRORE As Char = "R"c
    Public Const LOG_TYPE_STAMPA As Char = "S"c
    Public Const LOG_TYPE_TRASMISSIONE As Char = "T"c
    Public Const LOG_TYPE_WARNING As Char = "W"c

    Public Const CONTAB_TYPE_ELETTRO As Char = "E"c
    Public Const CONTAB_TYPE_ACQUA As Char = "A"c
    Public Const CONTAB_TYPE_CALORE As Char = "C"c
    Public Const CONTAB_TYPE_GAS As Char = "G"c
    Public Const CONTAB_TYPE_ACQUA_GRIGIA As Char = "R"c
    Public Const CONTAB_CONSUMI_GENERALI As String = "Consumi generali"

    Public Const CONTAB_TYPE_TEL_NAZIONALE As String = "N"
    Public Const CONTAB_TYPE_TEL_INTERNAZIONALE As String = "I"
    Public Const CONTAB_TYPE_TEL_MOBILE As String = "M"
    Public Const CONTAB_TYPE_TEL_SCATTO As String = "S"

    Public Const CONTAB_CMD_KNX_AMPERE As String = "KNX_AMPERE"
    Public Const CONTAB_CMD_KNX_ONOFF As String = "KNX_ONOFF"
    Public Const CONTAB_CMD_KNX_CTR As String = "KNX_CTR"
    Public Const CONTAB_CMD_CTZ_UPDATE As String = "CTZ_UPDATE"
    Public Const CONTAB_CMD_CTZ_IO As String = "CTZ_IO"

    ''' <summary>
    ''' Appends logstr plus CRLF to filename.log in the application's folder, creating the file if
    ''' absent. It returns False and puts the exception message in ErrInfo when opening or writing
    ''' fails.
    ''' </summary>
    Public Function TOWriteLog(ByVal logstr As String, ByVal filename As String, Optional ByRef ErrInfo As String = "") As Boolean
        Dim streamw As System.IO.StreamWriter
        TOWriteLog = False
        Try
            streamw = New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\" & filename & ".log", True)
            streamw.Write(logstr & vbCrLf)
            streamw.Close()
            TOWriteLog = True
        Catch ex As Exception
            ErrInfo = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Wrapper with its own SQLVFP. Because the object passed on is not Nothing, the four-argument
    ''' overload leaves it open, so it is disposed here after the result is taken.
    ''' </summary>
    Public Function TOWriteErr(ByRef logstr As String, ByRef tipolog As String, ByRef pathDbf As String) As Boolean
        Dim oTO As New SQLVFP
        Dim flagReturn As Boolean = TOWriteErr(logstr, tipolog, pathDbf, oTO)
        oTO.disposeAll()
        Return flagReturn
    End Function

    ''' <summary>
    ''' Same pattern as the three-argument TOWriteErr, but through the overload that prefixes caller
    ''' and library details.
    ''' </summary>
    Public Function TOWriteErrWithInfo(ByRef logstr As String, ByRef tipolog As String, ByRef pathDbf As String) As Boolean
        Dim oTO As New SQLVFP
        Dim flagReturn As Boolean
        flagReturn = TOWriteErrWithInfo(logstr, tipolog, pathDbf, oTO)
        oTO.disposeAll()
        Return flagReturn
    End Function

    Public Function TOWriteErrWithInfo(ByRef logstr As String, ByRef tipolog As String, ByRef pathDbf As String, ByRef sqlObj As SQLVFP) As Boolean
        ' Because logstr is ByRef, the caller's variable also receives the prefixed text; vbCr
        ' separates the header from the message.
        logstr = getSQLVFPCallerName() & " versione " & getSQLVFPCallerVersion() & " - SQLVFP dll " & getSQLVFPDllVersion() & vbCr & logstr
        Return TOWriteErr(logstr, tipolog, pathDbf, sqlObj)
    End Function

    ''' <summary>
    ''' Returns True only when preparation succeeds and the insert leaves getLastError empty, and
    ''' any failure is written to the log named after the assembly. A non-empty Prg_Chiamate
    ''' replaces the assembly name in the programma column.
    ''' </summary>
    Public Function TOWriteErr(ByRef logstr As String, ByRef tipolog As String, ByRef pathDbf As String, ByRef sqlObj As SQLVFP, Optional ByRef Prg_Chiamate As String = "") As Boolean
        Dim createdHere As Boolean
        Dim Data As Date
        Dim strErr, sStrData, sStrOra As String
        Dim l As Integer
        Dim sql As String
        Dim sBlocco As String
        Dim flagReturn As Boolean = False
        Try
            ' Only an object created here is disposed before returning; one passed in stays open.
            If sqlObj Is Nothing Then
                sqlObj = New SQLVFP
                createdHere = True
            End If
            ' If the object cannot be prepared on pathDbf, nothing is inserted and the error text
            ' goes to the local log instead.
            If Not sqlObj.preparaPreQuery(pathDbf, False) Then
                TOWriteLog("Errore:" & sqlObj.getLastError(), My.Application.Info.AssemblyName)
                If createdHere Then
                    sqlObj.disposeAll()
                    sqlObj = Nothing
                End If
                Return False
            End If
            ' Now is read once so the date and time columns describe the same instant.
            Data = Now
            sStrData = getDataForTO(Data)
            sStrOra = getOraForTO(Data)
            strErr = logstr
            sBlocco = ""
            ' The message is cut into 240-character pieces, each a quoted literal with single
            ' quotes doubled, joined by " + " so the database concatenates them. For example, 500
            ' characters give pieces of 240, 240 and 20, written as 'p1' + 'p2' + 'p3'. Doubling
            ' quotes can make a literal longer than 240.
            l = 240
            Do While Len(strErr) > l
                If sBlocco = "" Then
                    sBlocco = sBlocco & "'" & Left(strErr, l).Replace("'", "''") & "'"
                Else
                    sBlocco = sBlocco & " + '" & Left(strErr, l).Replace("'", "''") & "'"
                End If
                strErr = Right(strErr, strErr.Length - l)
            Loop
            ' Adds the last piece, which is at most 240 characters long; an empty message yields
            ' the literal ''.
            If sBlocco = "" Then
                sBlocco = sBlocco & "'" & Left(strErr, l).Replace("'", "''") & "'"
            Else
                sBlocco = sBlocco & " + '" & Left(strErr, l).Replace("'", "''") & "'"
            End If
            ' The date goes in braces as a FoxPro date literal from getDataForTO. macchina holds
            ' the machine and user names separated by " # ", and utente is always "SYSTEM".
            sql = "insert into error " & _
                "(data, ora, errore, macchina, tipolog, utente, programma) " & _
                " values " & _
                "({" & sStrData & "}, " & _
                "'" & sStrOra & "', " & _
                sBlocco & ", " & _
                "'" & System.Environment.MachineName & " # " & Replace(System.Environment.UserName, "'", "''") & "', " & _
                "'" & Replace(tipolog, "'", "''") & "', " & _
                "'" & "SYSTEM" & "', " & _
                "'" & IIf(Prg_Chiamate = "", My.Application.Info.AssemblyName, Replace(Prg_Chiamate, "'", "''")) & "')"
            sqlObj.executeSQLnoQueryOdbc(sql)
            ' Success is read from getLastError, not from a value returned by
            ' executeSQLnoQueryOdbc.
            If sqlObj.getLastError() = "" Then
                flagReturn = True
            Else
                flagReturn = False
                TOWriteLog("Errore:" & sqlObj.getLastError(), My.Application.Info.AssemblyName)
            End If
        Catch excInfo As Exception
            ' On any exception the original message and the exception text both go to the local
            ' log, and flagReturn stays False.
            TOWriteLog(logstr, My.Application.Info.AssemblyName)
            TOWriteLog(excInfo.ToString(), My.Application.Info.AssemblyName)
        End Try
        ' Reached after the insert or after an exception; the early return on preparation failure
        ' does its own disposal.
        If createdHere Then
            sqlObj.disposeAll()
            sqlObj = Nothing
        End If
        Return flagReturn
    End Function

    ''' <summary>
    ''' Reverses getAllRifFromTipoNumero by subtracting the highest base the number exceeds. For
    ''' example, 40015 gives 15, and 20000 gives 20000 because it only exceeds 0. Zero and negatives
    ''' come back unchanged.
    ''' </summary>
    Public Function getNumPiazzFromGlb(ByVal num_piazz_glb As Long) As Long
        If num_piazz_glb > SOGLIA_TAVOLI Then
            Return num_piazz_glb - SOGLIA_TAVOLI
        Else
            If num_piazz_glb > SOGLIA_RESIDENCE Then
                Return num_piazz_glb - SOGLIA_RESIDENCE
            Else
                If num_piazz_glb > SOGLIA_OMBRELLONI Then
                    Return num_piazz_glb - SOGLIA_OMBRELLONI
                Else
                    If num_piazz_glb > SOGLIA_CABINE Then
                        Return num_piazz_glb - SOGLIA_CABINE
                    Else
                        If num_piazz_glb > SOGLIA_CAMERE Then
                            Return num_piazz_glb - SOGLIA_CAMERE
                        Else
                            If num_piazz_glb > SOGLIA_BUNGALOW Then
                                Return num_piazz_glb - SOGLIA_BUNGALOW
                            Else
                                If num_piazz_glb > 0 Then
                                    Return num_piazz_glb
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return num_piazz_glb
    End Function

    ''' <summary>
    ''' Type letter for a global number, using the same bands as getNumPiazzFromGlb. 40015 gives
    ''' "C", but exactly 40000 gives "A" because the test is strictly greater; zero or negatives
    ''' give "".
    ''' </summary>
    Public Function getRifFromGlb(ByVal num_piazz_glb As Long) As String
        If num_piazz_glb > SOGLIA_TAVOLI Then
            Return "T"
        Else
            If num_piazz_glb > SOGLIA_RESIDENCE Then
                Return "R"
            Else
                If num_piazz_glb > SOGLIA_OMBRELLONI Then
                    Return "O"
                Else
                    If num_piazz_glb > SOGLIA_CABINE Then
                        Return "C"
                    Else
                        If num_piazz_glb > SOGLIA_CAMERE Then
                            Return "A"
                        Else
                            If num_piazz_glb > SOGLIA_BUNGALOW Then
                                Return "B"
                            Else
                                If num_piazz_glb > 0 Then
                                    Return "P"
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Adds the base for tipo to numero, so "C" and 15 give 40015. Letters other than the seven
    ''' listed leave Base at 0, the same as "P". A numero of 10000 or more spills into the next
    ''' band: "B" and 10001 give 30001, which reads back as "A" and 1.
    ''' </summary>
    Public Function getAllRifFromTipoNumero(ByVal tipo As String, ByVal numero As Long) As Long
        Dim Base As Long
        If tipo = "T" Then
            Base = SOGLIA_TAVOLI
        Else
            If tipo = "R" Then
                Base = SOGLIA_RESIDENCE
            Else
                If tipo = "O" Then
                    Base = SOGLIA_OMBRELLONI
                Else
                    If tipo = "C" Then
                        Base = SOGLIA_CABINE
                    Else
                        If tipo = "A" Then
                            Base = SOGLIA_CAMERE
                        Else
                            If tipo = "B" Then
                                Base = SOGLIA_BUNGALOW
                            Else
                                If tipo = "P" Then
                                    Base = 0
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return Base + numero
    End Function

    ''' <summary>
    ''' Pads numero with four spaces and keeps the last four characters, so "A" and 7 give "A   7".
    ''' A number with more than four digits keeps only its last four, so 12345 becomes "2345".
    ''' </summary>
    Public Function getCcodiceFromTipoNumero(ByVal tipo As String, ByVal numero As Long) As String
        Dim Riferimento As String
        Riferimento = "    " & numero
        Return tipo & Riferimento.Substring(Len(Riferimento) - 4)
    End Function

    ''' <summary>
    ''' Counts days from dal to al inclusive by stepping one day at a time. The 1st to the 3rd gives
    ''' 3, equal values give 1, and dal after al gives 0. Full Date values are compared, so dal on
    ''' the 1st at 10:00 and al on the 3rd at 09:00 give 2.
    ''' </summary>
    Public Function getDateDiffinDays(ByVal dal As Date, ByVal al As Date) As Integer
        Dim totGiorni As Integer
        totGiorni = 0
        Do While (dal <= al)
            totGiorni = totGiorni + 1
            dal = DateAdd(DateInterval.Day, 1, dal)
        Loop
        Return totGiorni
    End Function

    ''' <summary>
    ''' Produces the text placed inside braces as the FoxPro date literal in TOWriteErr.
    ''' </summary>
    Public Function getDataForTO(ByRef data As Date) As String
        ' The invariant culture keeps "/" whatever the current culture's date separator.
        Return data.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The ":" in the pattern stands for the current culture's time separator, so a "." separator
    ''' is turned back into ":" for the ora column.
    ''' </summary>
    Public Function getOraForTO(ByRef Ora As Date) As String
        Return Ora.ToString("HH:mm:ss").Replace(".", ":")
    End Function

    ''' <summary>
    ''' Day-first with a two-digit year. "/" and ":" follow the current culture's separators, and
    ''' every "." in the result is then turned into ":".
    ''' </summary>
    Public Function getDataOraItaForTO(ByRef data As Date) As String
        Return data.ToString("dd/MM/yy HH:mm:ss").Replace(".", ":")
    End Function

    Public Function getTmpDirForTO() As String
        Dim folder As String
        Dim position As Integer
        folder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) & "\"
        position = folder.ToLower.IndexOf("\" & System.Environment.UserName.ToLower & "\")
        If position > 0 Then
            folder = folder.Substring(0, position + System.Environment.UserName.ToLower.Length + 1)
        Else
            position = folder.ToLower.IndexOf("\temp")
            If position > 0 Then
                folder = folder.Substring(0, position + 1) & System.Environment.UserName.ToLower
            Else
                position = folder.ToLower.IndexOf("\tmp")
                If position > 0 Then
                    folder = folder.Substring(0, position + 1) & System.Environment.UserName.ToLower
                Else
                    folder = folder & System.Environment.UserName.ToLower
                End If
            End If
        End If
        Return folder & "\sfera"
    End Function

    ''' <summary>
    ''' Shared "sfera" folder under the all-users application data folder.
    ''' </summary>
    Public Function getCommonDirForTO() As String
        Return System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\sfera"
    End Function

End Module
