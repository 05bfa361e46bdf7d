''' <summary>
''' Notice that the hardware key is missing, shown by tempo_Tick before the program ends.
''' </summary>
Public Class frmKeyHW
    Inherits frmDemo

    Public Sub New()
        lblAvviso.Text = "Chiave hardware non trovata!" & vbNewLine & "Il programma verrà chiuso."
    End Sub
End Class
