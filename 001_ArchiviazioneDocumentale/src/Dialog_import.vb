Public Class Dialog_import
    ' I tre pulsanti chiudono il dialogo con il DialogResult impostato nella progettazione:
    ' OK importa, Ignore rimanda l'importazione, Cancel annulla l'esportazione.
End Class
