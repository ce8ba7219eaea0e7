''' <summary>
''' La classe che il sistema chiama: apre l'archivio documentale di una scheda (tipo + codice)
''' e passa le funzioni sui documenti della scheda.
''' </summary>
<ComClass()> _
Public Class Archivio

    ''' <summary>
    ''' Called by the system for one scheda: the window is modal, so the call returns only after the
    ''' operator closes it. The tests show no_import_doc turning off both the import and export
    ''' buttons, and no_add_doc turning off the new-document button. Given together, modello and
    ''' nomedest make each new document a copy of the template at that destination.
    ''' </summary>
    Public Sub apri(ByVal To_path As String, ByVal to_tipo As String, ByVal to_codice As String, ByVal to_UserMode As Integer, ByVal to_operatore As String, _
                    Optional ByVal no_delete_doc As Boolean = False, Optional ByVal no_import_doc As Boolean = False, Optional ByVal no_modify_doc As Boolean = False, _
                    Optional ByVal no_add_doc As Boolean = False, Optional ByVal modello As String = "", Optional ByVal nomeapp As String = "", Optional ByVal nomedest As String = "")
        ' Module1 gets the folder, user mode and operator before the window exists.
        ' imposta_variabili below makes the same call for callers that use the document functions
        ' without opening the window.
        Module1.imposta_variabili(To_path, to_tipo, to_codice, to_UserMode, to_operatore)
        Using archivio As New Form1
            archivio.tipo = to_tipo
            archivio.codice = to_codice
            archivio.no_delete_doc = no_delete_doc
            archivio.no_import_doc = no_import_doc
            archivio.no_modify_doc = no_modify_doc
            archivio.no_add_doc = no_add_doc
            archivio.modello = modello
            archivio.nomeapp = nomeapp
            archivio.nomedest = nomedest
            archivio.ShowDialog()
        End Using
    End Sub

    Public Sub imposta_variabili(ByVal To_path, ByVal to_tipo, ByVal to_codice, ByVal to_UserMode, ByVal to_operatore)
        Module1.imposta_variabili(To_path, to_tipo, to_codice, to_UserMode, to_operatore)
    End Sub

    ''' <summary>
    ''' listadoc is ByRef and Module1 fills it. In the tests, two documents give 2 and the text
    ''' a.txt, vbCr, b.txt, vbCr. If the caller leaves it out, it defaults to an underscore.
    ''' </summary>
    Public Function many_doc(ByVal tipo, ByVal codice, Optional ByRef listadoc = "_")
        Return Module1.many_doc(tipo, codice, listadoc)
    End Function

    Public Function cerca_doc(ByVal tipo, ByVal codice, ByVal nomefile, ByVal fileorig)
        Return Module1.cerca_doc(tipo, codice, nomefile, fileorig)
    End Function

    Public Function bomba_doc(ByVal tipo, ByVal codice)
        Return Module1.bomba_doc(tipo, codice)
    End Function

    Public Function move_all_doc(ByVal exp_tipo, ByVal exp_codice, ByVal to_tipo, ByVal to_codice, ByVal to_note)
        Return Module1.move_all_doc(exp_tipo, exp_codice, to_tipo, to_codice, to_note)
    End Function

    ''' <summary>
    ''' The "__" and single-space defaults reach Module1 unchanged; the tests expect True when the
    ''' row is written.
    ''' </summary>
    Public Function scrivi_in_arc_doc(ByVal to_tipo, ByVal to_codice, ByVal to_nome_file, ByVal to_nome_orig, ByVal to_note_doc, ByVal to_no_delete, ByVal to_no_import, ByVal to_utente, ByVal to_no_modify, Optional ByVal to_macchina = "__", Optional ByVal to_data_creaz = "__", Optional ByVal to_data_last = "__", Optional ByVal to_nome_app = " ", Optional ByVal to_modello = " ")
        Return Module1.scrivi_in_arc_doc(to_tipo, to_codice, to_nome_file, to_nome_orig, to_note_doc, to_no_delete, to_no_import, to_utente, to_no_modify, to_macchina, to_data_creaz, to_data_last, to_nome_app, to_modello)
    End Function
End Class
