''' <summary>
''' Repairs and compacts every DB\*.dod in turn, the Jet way: JetEngine.CompactDatabase writes a
''' compacted copy that then takes the place of the old file. Closes itself when done.
''' </summary>
Public Class frmRipara
    Inherits System.Windows.Forms.Form

    Private lblStato As New Label

    Public Sub New()
        Me.Text = "Riparazione e compattazione dei Database"
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.ClientSize = New Size(360, 60)
        lblStato.SetBounds(12, 20, 336, 20)
        Me.Controls.Add(lblStato)
    End Sub

    ''' <summary>
    ''' The work runs in Shown so the dialog and its status label are visible while each file is
    ''' compacted.
    ''' </summary>
    Private Sub frmRipara_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim jet As New JRO.JetEngine
        Dim strTemp As String
        Me.Cursor = Cursors.WaitCursor
        For Each strFile As String In IO.Directory.GetFiles(Application.StartupPath & "\DB", "*.dod")
            lblStato.Text = "Riparazione di " & IO.Path.GetFileNameWithoutExtension(strFile) & "..."
            Application.DoEvents()
            ' The compacted copy goes beside the original with a .tmp extension, so DB\Casa.dod is
            ' compacted into DB\Casa.tmp.
            strTemp = Application.StartupPath & "\DB\" & IO.Path.GetFileNameWithoutExtension(strFile) & ".tmp"
            Try
                ' Removes a leftover .tmp first, because CompactDatabase refuses a destination
                ' that already exists.
                If IO.File.Exists(strTemp) Then IO.File.Delete(strTemp)
                jet.CompactDatabase("PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source = " & strFile, _
                                    "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source = " & strTemp)
                ' The original is replaced only after the compaction has returned, so a failed
                ' compaction leaves the .dod file as it was and the loop moves on to the next
                ' file.
                IO.File.Delete(strFile)
                IO.File.Move(strTemp, strFile)
            Catch er As Exception
                MsgBox("Errore in fase di riparazione del Database " & IO.Path.GetFileNameWithoutExtension(strFile) & "!" & vbNewLine & "Descrizione Errore " & er.Message & vbNewLine & "Contattare via e-mail l'indirizzo bug@assistenza.example descrivendo l'errore.", MsgBoxStyle.Critical, Application.ProductName)
            End Try
        Next
        Me.Cursor = Cursors.Default
        Me.Close()
    End Sub
End Class
