''' <summary>
''' Esempio che fa la parte del sistema: apre in un solo processo l'archivio di ogni scheda data.
''' Uso: Esempio.exe cartella_TO operatore modo_utente tipo codice [tipo codice ...]
''' </summary>
Module Esempio
    Sub Main(ByVal args As String())
        Dim archivio As New Archivio
        For i As Integer = 3 To args.Length - 2 Step 2
            archivio.apri(args(0), args(i), args(i + 1), CInt(args(2)), args(1))
        Next
    End Sub
End Module
