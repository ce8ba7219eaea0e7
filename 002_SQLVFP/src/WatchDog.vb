''' <summary>
''' Uses a "watchdog" table, reached through SQLVFP, to pass closing requests to a program
''' identified by titolo. richiestaChiusuraPresente looks for a not-yet-updated row with stato 'C',
''' and doHeartBit flags matching rows as updated. After doHeartBit with Closing True, the check
''' therefore returns False until a new row appears. Each call opens and disposes its own SQLVFP
''' object.
''' </summary>
Public Class WatchDog
    Public Function richiestaChiusuraPresente(ByVal toTempPath As String, ByVal titolo As String) As Boolean
        richiestaChiusuraPresente = False
        Dim WatchDogs As New SQLVFP
        WatchDogs.preparaPreQuery(toTempPath, False)
        ' A row counts only while its updated flag is false; titolo is quoted with single quotes
        ' doubled.
        If WatchDogs.isRecordPresentOdbc("Select titolo from watchdog where titolo = '" & Replace(titolo, "'", "''") & "' and stato='C' and not updated") Then
            richiestaChiusuraPresente = True
        End If
        WatchDogs.disposeAll()
        WatchDogs = Nothing
    End Function

    Public Sub doHeartBit(ByVal Closing As Boolean, ByVal toTempPath As String, ByVal titolo As String)
        ' "*|*" is the marker that makes the other overload skip the parametri filter.
        doHeartBit(Closing, toTempPath, titolo, "*|*")
    End Sub

    Public Sub doHeartBit(ByVal Closing As Boolean, ByVal toTempPath As String, ByVal titolo As String, ByVal parametri As String)
        Dim stato As Char
        Dim sqlcmd As String
        Dim WatchDogs As New SQLVFP
        WatchDogs.preparaPreQuery(toTempPath, False)
        ' Closing selects stato 'C' rows, otherwise 'R' rows; only rows not yet updated are
        ' changed.
        If Closing Then
            stato = "C"c
        Else
            stato = "R"c
        End If
        sqlcmd = "Update watchdog set updated = .t."
        sqlcmd = sqlcmd & " where titolo = '" & Replace(titolo, "'", "''") & "' and stato='" & stato & "' and not updated"
        If parametri <> "*|*" Then
            sqlcmd = sqlcmd & " and parametri='" & Replace(parametri, "'", "''") & "'"
        End If
        WatchDogs.executeSQLnoQueryOdbc(sqlcmd)
        WatchDogs.disposeAll()
        WatchDogs = Nothing
    End Sub
End Class
