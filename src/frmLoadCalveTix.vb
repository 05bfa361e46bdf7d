''' <summary>
''' Fills the root of frmCalveTix.albero with one node per DB\*.dod file and, under it, one node
''' per folder of its Cartelle table, then closes itself.
''' </summary>
Public Class frmLoadCalveTix
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Status line that caricaAlbero rewrites with the name of each database while it loads.
    ''' </summary>
    Private lblStato As New Label

    Public Sub New()
        Me.Text = Application.ProductName
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.ClientSize = New Size(360, 60)
        lblStato.Text = "Caricamento dei Database in corso..."
        lblStato.SetBounds(12, 20, 336, 20)
        Me.Controls.Add(lblStato)
    End Sub

    ''' <summary>
    ''' The loading runs here, not in New, so the dialog is already on screen; the wait cursor and
    ''' DoEvents let it paint before the loop blocks the UI thread.
    ''' </summary>
    Private Sub frmLoadCalveTix_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.Cursor = Cursors.WaitCursor
        Application.DoEvents()
        ' Fills the first node of frmCalveTix's default instance, so that tree must already have
        ' its root node.
        caricaAlbero(frmCalveTix.albero.Nodes(0))
        Me.Cursor = Cursors.Default
        Me.Close()
    End Sub

    Private Sub caricaAlbero(ByVal nodoRadice As TreeNode)
        Dim nodoDB As TreeNode
        Dim nodoCartella As TreeNode
        Dim connDB As OleDb.OleDbConnection
        Dim cmdDB As OleDb.OleDbCommand
        Dim rDB As OleDb.OleDbDataReader
        ' Makes one database node per DB\*.dod file; the file name without extension is both the
        ' node text and the way back to the file when the connection string is built.
        For Each strFile As String In IO.Directory.GetFiles(Application.StartupPath & "\DB", "*.dod")
            nodoDB = New TreeNode
            nodoDB.Text = IO.Path.GetFileNameWithoutExtension(strFile)
            nodoDB.ImageIndex = 3
            nodoDB.SelectedImageIndex = 3
            nodoDB.Tag = "D"
            ' Database and folder nodes take Names from the same shared counter: with the counter
            ' at 0, a first file holding two folders gets Names "0", "1" and "2".
            nodoDB.Name = intContaNomi
            intContaNomi += 1
            lblStato.Text = "Caricamento di " & nodoDB.Text & "..."
            Application.DoEvents()
            Try
                connDB = New OleDb.OleDbConnection
                connDB.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source = " & _
                      Application.StartupPath & "\DB\" & nodoDB.Text & ".dod"
                connDB.Open()
                cmdDB = New OleDb.OleDbCommand("SELECT IDRec, NomeCartella FROM Cartelle ORDER BY IDRec", connDB)
                rDB = cmdDB.ExecuteReader
                While rDB.Read()
                    nodoCartella = New TreeNode
                    nodoCartella.Text = rDB(1).ToString
                    nodoCartella.ImageIndex = 4
                    nodoCartella.SelectedImageIndex = 5
                    ' A folder tag joins "C" to its record key, so IDRec 12 gives "C12", while
                    ' database nodes carry "D".
                    nodoCartella.Tag = "C" & rDB(0).ToString
                    nodoCartella.Name = intContaNomi
                    intContaNomi += 1
                    nodoDB.Nodes.Add(nodoCartella)
                End While
                rDB.Close()
                connDB.Close()
            Catch er As Exception
                MsgBox("Errore in fase di caricamento del Database " & nodoDB.Text & "!" & vbNewLine & "Descrizione Errore " & er.Message & vbNewLine & "Contattare via e-mail l'indirizzo bug@assistenza.example descrivendo l'errore.", MsgBoxStyle.Critical, Application.ProductName)
            End Try
            nodoRadice.Nodes.Add(nodoDB)
        Next
        nodoRadice.Expand()
    End Sub
End Class
