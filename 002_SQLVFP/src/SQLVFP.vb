' Reads and writes a directory of DBF tables through two independent connections: an OLE DB one in
' oConn using the vfpoledb provider, and an ODBC one in odbcConn, each with its own create, open,
' close and state methods. preparaPreQuery checks that the path exists, then creates and opens
' whichever connection isOle selects, reusing one already present. The execute methods run SQL on
' the matching connection and return rows as ArrayLists or Collections of Collections keyed by
' column name, with string fields trimmed. Failures return False or Nothing and leave text in the
' shared lastError, which only preparaPreQuery clears; disposeAll closes and releases both
' connections.
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System

Public Class SQLVFP
    ''' <summary>
    ''' OLE DB methods use only oConn and the Odbc-named methods only odbcConn, so a query sent to
    ''' the family whose connection preparaPreQuery did not open fails.
    ''' </summary>
    Private oConn As OleDbConnection
    Private odbcConn As OdbcConnection
    Dim lastError As String
    Public Function Instanzia(ByVal ds As String) As Boolean
        Try
            Me.oConn = New OleDbConnection
            ' ds is appended unchanged as the data source; nothing about the path is checked here,
            ' so a bad path surfaces only when ApriConnessione opens the connection.
            Me.oConn.ConnectionString = "provider=vfpoledb; data source=" & ds
            Return True
        Catch ex As Exception
            Me.lastError = "Errore instanziando la classe System.Data.OleDb.OleDbConnection " & vbCr & ex.Message
            Return False
        End Try
    End Function
    Public Function InstanziaOdbc(ByVal ds As String) As Boolean
        Try
            Me.odbcConn = New OdbcConnection
            ' Exclusive=No requests shared rather than exclusive use of the tables in the SourceDB
            ' directory.
            Me.odbcConn.ConnectionString = "Driver={Microsoft Visual FoxPro Driver}; SourceType=DBF;SourceDB=" & ds & ";Exclusive=No"
            Return True
        Catch ex As Exception
            Me.lastError = "Errore instanziando la classe System.Data.Odbc.OdbcConnection " & vbCr & ex.Message
            Return False
        End Try
    End Function


    ''' <summary>
    ''' A Sub: failures show only as text in lastError, which is why preparaPreQuery tests lastError
    ''' after calling this or ApriConnessioneOdbc.
    ''' </summary>
    Public Sub ApriConnessione()
        Try
            Me.oConn.Open()
        Catch ex As Exception
            Me.lastError = "Errore aprendo la connessione oledb al database " & Me.oConn.ConnectionString & vbCr & ex.Message
        End Try
    End Sub

    Public Sub ApriConnessioneOdbc()
        Try
            Me.odbcConn.Open()
        Catch ex As Exception
            Me.lastError = "Errore aprendo la connessione odbc al database " & Me.odbcConn.ConnectionString & vbCr & ex.Message
        End Try
    End Sub

    Public Sub ChiudiConnessione()
        Try
            Me.oConn.Close()
            ' Clearing oConn makes Instanziata return False, so the next preparaPreQuery builds a
            ' new connection instead of reopening this one. If Close raises, the field is kept.
            Me.oConn = Nothing
        Catch ex As Exception
            Me.lastError = "Errore chiudendo la connessione oledb al database " & vbCr & ex.Message
        End Try
    End Sub

    Public Sub ChiudiConnessioneOdbc()
        Try
            Me.odbcConn.Close()
            ' As in ChiudiConnessione, clearing odbcConn makes InstanziataOdbc return False and
            ' forces a fresh connection on the next preparaPreQuery.
            Me.odbcConn = Nothing
        Catch ex As Exception
            Me.lastError = "Errore chiudendo la connessione odbc al database " & vbCr & ex.Message
        End Try
    End Sub

    Public Function Instanziata() As Boolean
        If Me.oConn Is Nothing Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Function InstanziataOdbc() As Boolean
        If Me.odbcConn Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function ConnessioneAperta() As Boolean
        If Me.oConn Is Nothing Then Return False
        ' ConnectionState converts to Boolean: Closed (0) gives False and every other state True;
        ' ConnessioneApertaOdbc does the same for odbcConn.
        Return Me.oConn.State
    End Function

    Public Function ConnessioneApertaOdbc() As Boolean
        If Me.odbcConn Is Nothing Then Return False
        Return Me.odbcConn.State
    End Function
    Public Function executeSQLnoQuery(ByVal sqlStr As String) As Boolean
        Dim cmd As OleDbCommand
        cmd = New OleDbCommand

        Try
            cmd.Connection = Me.oConn
            cmd.CommandText = sqlStr
            ' Returns True whatever the number of affected rows, including none.
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As OleDb.OleDbException
            Me.lastError = "Errore eseguendo la query OLEDB di comando." & vbCr & sqlStr & vbCr & ex.Message
            Return False
        Catch ex As Exception
            Me.lastError = "Errore eseguendo la query OLEDB di comando." & vbCr & sqlStr & vbCr & ex.Message
            Return False
        End Try
    End Function

    Public Function executeSQLQuery(ByVal sqlStr As String) As ArrayList
        Return Me.executeSQLQuery(sqlStr, False)
    End Function

    Public Function executeSQLQuery(ByVal sqlStr As String, ByVal conIntestazione As Boolean) As System.Collections.ArrayList
        ' Restituisce un arraylist contenente collection con
        ' intestazione in chiave e valori nel capo campo
        ' e il record come elemento dell'arraylist.

        ' Se il risultato della query è vuoto allora la
        ' funzione ritorna un ArrayList vuoto

        Dim rArrayList As New System.Collections.ArrayList
        Dim colonna As String
        Dim primoGiro As Boolean
        Dim record As Collection
        Dim valore As Object
        Dim cmd As OleDbCommand
        Dim dr As OleDbDataReader
        Dim idxField As Integer
        ' primoGiro marks that the header row is still owed. It is written only when the first
        ' data row is read, so an empty result gives an empty list even when conIntestazione is
        ' True.
        If conIntestazione Then primoGiro = True
        cmd = New OleDbCommand
        Try
            cmd.Connection = Me.oConn
            cmd.CommandText = sqlStr
            dr = cmd.ExecuteReader
            If dr.HasRows Then
                While dr.Read
                    If conIntestazione And primoGiro Then
                        record = New Collection
                        For idxField = 0 To dr.FieldCount - 1
                            colonna = dr.GetName(idxField)
                            ' The header maps each column name to itself. Example: columns CODICE
                            ' and NOME, two rows, conIntestazione True give three elements, with
                            ' the header at index 0 and the data rows at 1 and 2.
                            record.Add(colonna, colonna)
                        Next
                        rArrayList.Add(record)
                        primoGiro = False
                    End If
                    record = New Collection
                    For idxField = 0 To dr.FieldCount - 1
                        valore = Me.getFieldValue(dr, idxField)
                        colonna = dr.GetName(idxField)
                        ' Collection keys ignore case, so two columns whose names repeat or differ
                        ' only in case make Add raise, and the call returns Nothing.
                        record.Add(valore, colonna)
                    Next
                    rArrayList.Add(record)
                End While
            End If
        Catch ex As OleDbException
            Me.lastError = "Errore eseguendo la query OLEDB di selezione." & vbCr & sqlStr & vbCr & ex.Message
            Return Nothing
        Catch ex As Exception
            Me.lastError = "Errore eseguendo la query OLEDB di selezione." & vbCr & sqlStr & vbCr & ex.Message
            Return Nothing
        Finally
            ' Closes the reader on every path, including the Returns in the Catch blocks, so the
            ' connection is free for the next command.
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return rArrayList
    End Function

    ''' <summary>
    ''' parametri fill the ? markers of sqlStr, in order; Nothing goes in as an empty string.
    ''' </summary>
    Public Function executeSQLnoQueryOdbc(ByVal sqlStr As String, ByVal ParamArray parametri() As Object) As Boolean
        Dim cmd As OdbcCommand
        cmd = New OdbcCommand
        Try
            cmd.Connection = Me.odbcConn
            cmd.CommandText = sqlStr
            For Each parametro As Object In parametri
                ' OdbcCommand binds parameters by position and not by name, so the names passed
                ' are not used. Only Nothing is replaced, while DBNull.Value is sent as is.
                cmd.Parameters.AddWithValue("", If(parametro, ""))
            Next
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Odbc.OdbcException
            Me.lastError = "Errore eseguendo la query ODBC di comando." & vbCr & sqlStr & vbCr & ex.Message
            Return False
        Catch ex As Exception
            Me.lastError = "Errore eseguendo la query ODBC di comando." & vbCr & sqlStr & vbCr & ex.Message
            Return False
        End Try
    End Function
    Public Function executeSQLQueryOdbcFirstRecCol(ByVal sqlStr As String, ByVal column As Integer, ByVal defColumnVal As Object) As System.Collections.ArrayList
        ' Restituisce un arraylist contenente collection con
        ' intestazione in chiave e valori nel capo campo
        ' e il record come elemento dell'arraylist.
        ' Solo il primo record con valore diverso nella colonna passata
        ' Se il risultato della query è vuoto allora la
        ' funzione ritorna un ArrayList vuoto

        Dim rArrayList As New System.Collections.ArrayList
        Dim colonna As String
        Dim record As Collection
        Dim valore As Object
        Dim cmd As OdbcCommand
        Dim dr As OdbcDataReader
        Dim idxField As Integer

        Dim colValue As Object
        ' colValue holds the column value of the last kept row; seeding it with defColumnVal drops
        ' leading rows whose value equals it.
        colValue = defColumnVal

        cmd = New OdbcCommand
        Try
            cmd.Connection = Me.odbcConn
            cmd.CommandText = sqlStr
            dr = cmd.ExecuteReader
            If dr.HasRows Then
                While dr.Read
                    record = New Collection
                    ' After the first kept row, both sides come from getFieldValueOdbc, so string
                    ' values are compared trimmed.
                    ' A null differs from any value and equals another null.
                    valore = Me.getFieldValueOdbc(dr, column)
                    ' Example with defColumnVal "" and column values A, A, B, A: rows 1, 3 and 4
                    ' are kept, so a query sorted on that column returns the first row of each
                    ' group. A string column that is null or blank reads as "" and equals that
                    ' seed. Values the late-bound = cannot compare, such as a numeric seed against
                    ' non-numeric text, raise and the call returns Nothing; so does a column index
                    ' outside 0 to FieldCount - 1.
                    If If(IsDBNull(colValue) Or IsDBNull(valore), colValue IsNot valore, Not (colValue = valore)) Then
                        colValue = Me.getFieldValueOdbc(dr, column)
                        For idxField = 0 To dr.FieldCount - 1
                            valore = Me.getFieldValueOdbc(dr, idxField)
                            colonna = dr.GetName(idxField)
                            record.Add(valore, colonna)
                        Next
                        rArrayList.Add(record)
                    End If
                End While
            End If
        Catch ex As Odbc.OdbcException
            Me.lastError = "Errore eseguendo la query ODBC di selezione." & vbCr & sqlStr & vbCr & ex.Message
            Return Nothing
        Catch ex As Exception
            Me.lastError = "Errore eseguendo la query ODBC di selezione." & vbCr & sqlStr & vbCr & ex.Message
            Return Nothing
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return rArrayList
    End Function
    Public Function executeSQLQueryOdbc(ByVal sqlStr As String) As ArrayList
        ' Entry used by isRecordPresentOdbc, with no header row and no parameters.
        Return Me.executeSQLQueryOdbc(sqlStr, False)
    End Function
    Public Function executeSQLQueryOdbc(ByVal sqlStr As String, ByVal conIntestazione As Boolean, ByVal ParamArray parametri() As Object) As System.Collections.ArrayList

        ' Restituisce un arraylist contenente collection con
        ' intestazione in chiave e valori nel capo campo
        ' e il record come elemento dell'arraylist.
        Dim primoGiro As Boolean
        ' As in executeSQLQuery, the header row is added only together with the first data row.
        If conIntestazione Then primoGiro = True

        ' Se il risultato della query è vuoto allora la
        ' funzione ritorna un ArrayList vuoto

        Dim rArrayList As New System.Collections.ArrayList
        Dim colonna As String
        Dim record As Collection
        Dim valore As Object
        Dim cmd As OdbcCommand
        Dim dr As OdbcDataReader
        Dim idxField As Integer
        cmd = New OdbcCommand
        Try
            cmd.Connection = Me.odbcConn
            cmd.CommandText = sqlStr
            For Each parametro As Object In parametri
                ' Bound by position as in executeSQLnoQueryOdbc, so parametri must follow the
                ' order of the ? markers in sqlStr.
                cmd.Parameters.AddWithValue("", If(parametro, ""))
            Next
            dr = cmd.ExecuteReader
            If dr.HasRows Then
                While dr.Read
                    If conIntestazione And primoGiro Then
                        record = New Collection
                        For idxField = 0 To dr.FieldCount - 1
                            colonna = dr.GetName(idxField)
                            record.Add(colonna, colonna)
                        Next
                        rArrayList.Add(record)
                        primoGiro = False
                    End If
                    record = New Collection
                    For idxField = 0 To dr.FieldCount - 1
                        valore = Me.getFieldValueOdbc(dr, idxField)
                        colonna = dr.GetName(idxField)
                        record.Add(valore, colonna)
                    Next
                    rArrayList.Add(record)
                End While
            End If
        Catch ex As Odbc.OdbcException
            Me.lastError = "Errore eseguendo la query ODBC di selezione." & vbCr & sqlStr & vbCr & ex.Message
            Return Nothing
        Catch ex As Exception
            Me.lastError = "Errore eseguendo la query ODBC di selezione." & vbCr & sqlStr & vbCr & ex.Message
            Return Nothing
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return rArrayList
    End Function
    Public Function executeSQLQueryOdbcCollection(ByVal sqlStr As String) As Collection

        ' Restituisce una collection con
        ' chiave nella prima colonna
        ' e un collection con intestazione in chiave e valori nel capo campo con
        ' la chiave data 

        ' Se il risultato della query è vuoto allora la
        ' funzione ritorna una collection vuota

        Dim rCollection As New Collection
        Dim colonna As String
        Dim riga As Collection
        Dim valore As Object
        Dim cmd As OdbcCommand
        Dim dr As OdbcDataReader
        Dim idxField As Integer
        cmd = New OdbcCommand
        Try
            cmd.Connection = Me.odbcConn
            cmd.CommandText = sqlStr
            dr = cmd.ExecuteReader
            If dr.HasRows Then
                While dr.Read
                    riga = New Collection
                    For idxField = 0 To dr.FieldCount - 1
                        valore = Me.getFieldValueOdbc(dr, idxField)
                        colonna = dr.GetName(idxField)
                        riga.Add(valore, colonna)
                    Next
                    ' The key is the first column as returned by getFieldValueOdbc and turned into
                    ' a String for Collection.Add: trimmed text, or a number such as 17 becoming
                    ' "17", so that row is read back as rCollection("17")("NOME"). Repeated keys,
                    ' keys differing only in case, and a null in a non-string first column all
                    ' raise, and the call returns Nothing.
                    rCollection.Add(riga, Me.getFieldValueOdbc(dr, 0))
                End While
            End If
        Catch ex As Odbc.OdbcException
            Me.lastError = "Errore eseguendo la query ODBC di selezione." & vbCr & sqlStr & vbCr & ex.Message
            Return Nothing
        Catch ex As Exception
            Me.lastError = "Errore eseguendo la query ODBC di selezione." & vbCr & sqlStr & vbCr & ex.Message
            Return Nothing
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return rCollection
    End Function

    Public Function isRecordPresent(ByVal strin As String) As Boolean
        Dim arrRisposta As System.Collections.ArrayList

        Try
            arrRisposta = Me.executeSQLQuery(strin)
            ' A failed executeSQLQuery gives Nothing, so Count raises and the Catch overwrites the
            ' query's message with this one. The result is False, as for an empty result.
            If arrRisposta.Count > 0 Then
                isRecordPresent = True
            Else
                isRecordPresent = False
            End If
        Catch ex As Exception
            Me.lastError = "Errore eseguendo la query OLEDB di verifica presenza record." & vbCr & strin & vbCr & ex.Message
            Return False
        End Try
    End Function


    Public Function isRecordPresentOdbc(ByVal strin As String) As Boolean
        Dim arrRisposta As System.Collections.ArrayList

        Try
            arrRisposta = Me.executeSQLQueryOdbc(strin)
            ' Same handling as isRecordPresent, over the ODBC connection.
            If arrRisposta.Count > 0 Then
                isRecordPresentOdbc = True
            Else
                isRecordPresentOdbc = False
            End If
        Catch ex As Exception
            Me.lastError = "Errore eseguendo la query ODBC di verifica presenza record." & vbCr & strin & vbCr & ex.Message
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Only string columns are altered: trimmed at both ends, with null as an empty string, so a
    ''' padded "AB  " returns "AB". Nulls in other columns come back as DBNull.Value.
    ''' </summary>
    Private Function getFieldValue(ByRef dr As OleDbDataReader, ByVal i As Integer) As Object

        Dim ft As Type
        ft = dr.GetFieldType(i)
        If ft.Name = "String" Then
            If Not IsDBNull(dr.GetValue(i)) Then
                getFieldValue = Trim(CType(dr.GetValue(i), String))
            Else
                getFieldValue = ""
            End If
        Else
            getFieldValue = dr.GetValue(i)
        End If
    End Function

    ''' <summary>
    ''' Same rule as getFieldValue, for the ODBC reader; the FirstRecCol comparison and the
    ''' Collection keys depend on this trimming.
    ''' </summary>
    Private Function getFieldValueOdbc(ByRef dr As OdbcDataReader, ByVal i As Integer) As Object

        Dim ft As Type
        ft = dr.GetFieldType(i)
        If ft.Name = "String" Then
            If Not IsDBNull(dr.GetValue(i)) Then
                getFieldValueOdbc = Trim(CType(dr.GetValue(i), String))
            Else
                getFieldValueOdbc = ""
            End If
        Else
            getFieldValueOdbc = dr.GetValue(i)
        End If
    End Function

    Public Function getLastError() As String
        Return Me.lastError
    End Function

    Public Sub disposeAll()
        ' Releases the ODBC connection first, then the OLE DB one. Close nulls the field when it
        ' succeeds, so Dispose runs only for a connection that was not open or whose Close raised.
        ' In the first case the field stays set, so Instanziata or InstanziataOdbc still returns
        ' True afterwards.
        If Not Me.odbcConn Is Nothing Then
            If Me.ConnessioneApertaOdbc Then
                Me.ChiudiConnessioneOdbc()
            End If
            If Not Me.odbcConn Is Nothing Then
                Me.odbcConn.Dispose()
            End If
        End If

        If Not Me.oConn Is Nothing Then
            If Me.ConnessioneAperta Then
                Me.ChiudiConnessione()
            End If
            If Not Me.oConn Is Nothing Then
                Me.oConn.Dispose()
            End If

        End If
    End Sub

    Public Function preparaPreQuery(ByVal ds As String, ByVal isOle As Boolean) As Boolean
        Me.lastError = ""
        Try
            ' se il percorso non esistesse
            ' basta usare Dir()
            If Dir(ds, vbDirectory) = "" Then
                lastError = "Percorso " & ds & " non disponibile"
                Return False
            End If
        Catch ex As Exception
            lastError = "Percorso " & ds & " non disponibile. " & ex.Message
            Return False
        End Try

        Try
            If isOle Then
                ' An existing oConn is reused as it is, even if it was built for another ds. Only
                ' a field never set, or one cleared by ChiudiConnessione, gets a connection for
                ' this path.
                If Not Me.Instanziata Then
                    If Not Me.Instanzia(ds) Then
                        Return False
                    End If
                End If

                If Not Me.ConnessioneAperta Then
                    Me.ApriConnessione()
                End If
            Else

                If Not Me.InstanziataOdbc Then
                    If Not Me.InstanziaOdbc(ds) Then
                        Return False
                    End If
                End If

                If Not Me.ConnessioneApertaOdbc Then
                    Me.ApriConnessioneOdbc()
                End If
            End If

            ' Success is judged by lastError because the open methods are Subs that only record
            ' failures there; any text now was written during this call.
            If Me.lastError = "" Then Return True
            Return False
        Catch ex As Exception
            lastError = ex.Message
            Return False
        End Try
    End Function
End Class
