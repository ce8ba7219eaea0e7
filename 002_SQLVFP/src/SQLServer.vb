' Wraps one SQL Server connection held in Conn and returns query results as plain collections. A
' caller sets it up with preparaPreQuery, or Instanzia then ApriConnessione, runs statements
' through executeSQLnoQuery and queries through executeSQLQuery or isRecordPresent, and releases
' it with disposeAll. Failures return False or Nothing and leave text in lastError. Only
' preparaPreQuery clears lastError, so getLastError can show an older error after later successful
' calls.
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System

Public Class SQLServer
    Private Conn As SqlConnection
    Dim lastError As String

    Public Function Instanzia(ByVal connectionString As String) As Boolean
        Try
            ' Only builds the object; the server is not contacted until ApriConnessione, so a
            ' wrong server or login fails there, while a malformed string fails on this
            ' assignment.
            Me.Conn = New SqlClient.SqlConnection
            Me.Conn.ConnectionString = connectionString
            Return True
        Catch ex As Exception
            Me.lastError = "Errore instanziando la classe System.Data.SqlClient.SqlConnection " & vbCr & ex.Message
            Return False
        End Try
    End Function


    Public Function ApriConnessione() As Boolean
        Try
            Me.Conn.Open()
            Return True
        Catch ex As Exception
            Me.lastError = "Errore aprendo la connessione SqlClient al database " & vbCr & ex.Message
            Return False
        End Try
    End Function

    Public Function ChiudiConnessione() As Boolean
        Try
            Me.Conn.Close()
            ' Clearing Conn here makes disposeAll skip Dispose after a successful close, and makes
            ' later commands fail until Instanzia runs again.
            Me.Conn = Nothing
            Return True
        Catch ex As Exception
            Me.lastError = "Errore chiudendo la connessione SqlClient al database " & vbCr & ex.Message
            Return False
        End Try
    End Function

    Public Function ConnessioneAperta() As Boolean
        If Me.Conn Is Nothing Then Return False
        ' The ConnectionState converts to Boolean: Closed (0) gives False, any other state gives
        ' True.
        Return Me.Conn.State
    End Function

    Public Function executeSQLnoQuery(ByVal sqlStr As String) As Boolean
        Dim cmd As SqlCommand
        cmd = New SqlCommand
        Try
            cmd.Connection = Me.Conn
            cmd.CommandText = sqlStr
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As SqlClient.SqlException
            Me.lastError = "Errore eseguendo la query SqlClient di comando." & vbCr & sqlStr & vbCr & ex.Message
            Return False
        Catch ex As Exception
            Me.lastError = "Errore eseguendo la query ODBC di selezione." & vbCr & sqlStr & vbCr & ex.Message
            Return False
        End Try
    End Function

    Public Function executeSQLQuery(ByVal sqlStr As String) As System.Collections.ArrayList
        ' Restituisce un arraylist contenente collection con
        ' intestazione in chiave e valori nel capo campo
        ' e il record come elemento dell'arraylist.

        ' Se il risultato della query è vuoto allora la
        ' funzione ritorna un ArrayList vuoto

        Dim rArrayList As New System.Collections.ArrayList
        Dim colonna As String
        Dim record As Collection
        Dim valore As Object
        Dim cmd As SqlCommand
        Dim dr As SqlDataReader
        Dim idxField As Integer
        cmd = New SqlCommand
        Try
            cmd.Connection = Me.Conn
            cmd.CommandText = sqlStr
            dr = cmd.ExecuteReader
            If dr.HasRows Then
                While dr.Read
                    record = New Collection
                    For idxField = 0 To dr.FieldCount - 1
                        valore = Me.getFieldValue(dr, idxField)
                        colonna = dr.GetName(idxField)
                        ' Keys are column names and Collection keys ignore case, so two columns
                        ' named alike make Add raise and the call returns Nothing.
                        record.Add(valore, colonna)
                    Next
                    rArrayList.Add(record)
                End While
            End If
        Catch ex As OleDbException
            Me.lastError = "Errore eseguendo la query di selezione." & vbCr & sqlStr & vbCr & ex.Message
            Return Nothing
        Catch ex As Exception
            Me.lastError = "Errore eseguendo la query di selezione." & vbCr & sqlStr & vbCr & ex.Message
            Return Nothing
        Finally
            ' Runs after either Return too, so the reader never stays open on the connection.
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return rArrayList
    End Function

    Public Function isRecordPresent(ByVal strin As String) As Boolean
        Dim arrRisposta As System.Collections.ArrayList

        Try
            arrRisposta = Me.executeSQLQuery(strin)
            ' A failed query gives Nothing, so Count raises here and the Catch overwrites the
            ' query's message with this one before returning False.
            If arrRisposta.Count > 0 Then
                isRecordPresent = True
            Else
                isRecordPresent = False
            End If
        Catch ex As Exception
            Me.lastError = "Errore eseguendo la query SqlClient di verifica presenza record." & vbCr & strin & vbCr & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only string columns are altered: blanks at both ends are trimmed and a null becomes an empty
    ''' string, so a padded "AB  " returns "AB". Nulls in other columns come back as DBNull.Value.
    ''' </summary>
    Private Function getFieldValue(ByRef dr As SqlClient.SqlDataReader, ByVal i As Integer) As Object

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

    Public Function getLastError() As String
        Return Me.lastError
    End Function
    Public Sub disposeAll()
        If Me.Conn Is Nothing Then Return
        If Me.ConnessioneAperta Then
            Me.ChiudiConnessione()
        End If
        ' ChiudiConnessione sets Conn to Nothing when it succeeds, so Dispose runs only for a
        ' connection that was not open or whose Close raised.
        If Me.Conn IsNot Nothing Then
            Me.Conn.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Builds a new connection on every call and ignores the results of Instanzia and
    ''' ApriConnessione, judging success only by whether either wrote to the lastError cleared at
    ''' entry.
    ''' </summary>
    Public Function preparaPreQuery(ByVal connectionString As String) As Boolean
        Me.lastError = ""
        Me.Instanzia(connectionString)
        Me.ApriConnessione()
        If Me.lastError = "" Then Return True

        Return False
    End Function
End Class
