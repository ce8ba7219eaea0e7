''' <summary>
''' Collegamento a OpenOffice tramite il suo service manager.
''' </summary>
Module OOoTools
    Public ServiceManager As Object
    Public StarDesktop As Object
    ' Argomenti vuoti passati alle chiamate di OpenOffice.
    Public dummyArray(-1) As Object

    Public Sub ConnectOpenOffice()
        ServiceManager = CreateObject("com.sun.star.ServiceManager")
        StarDesktop = ServiceManager.createInstance("com.sun.star.frame.Desktop")
    End Sub

    ''' <summary>
    ''' Rilascia gli oggetti; OpenOffice resta aperto per l'utente (modo 1, il solo usato).
    ''' </summary>
    Public Sub DisconnectOpenOffice(ByVal modo As Integer)
        StarDesktop = Nothing
        ServiceManager = Nothing
    End Sub
End Module
