''' <summary>
''' Inserts a folder row into the Jet database named after the node selected in frmCalveTix's tree,
''' then adds a matching child node under it. The insert, the read of the new IDREC and the node
''' creation must run in that order, because the node's Tag carries the ID. Node names come from the
''' shared counter intContaNomi. A helper doubles single quotes in a string.
''' </summary>
Public Class frmInsCartella
    Public Function strSostituisciApice(ByVal stringa As String) As String
        'Sostituisce agni singolo apice con 2 apici consecutivi.
        Dim stringaTrasformata As String
        Dim intApice As Integer
        Dim intApicePartenza As Integer = 1
        ' IndexOf is zero-based, so the start is shifted down by 1 and the result up by 1, giving
        ' a 1-based position where 0 means no quote. For "l'ab" the quote is at 2, so the result
        ' is "l''" followed by the tail "ab", which gives "l''ab".
        intApice = stringa.IndexOf("'", intApicePartenza - 1) + 1
        If intApice > 0 Then
            stringaTrasformata = Strings.Left(stringa, intApice) + "'"
            intApicePartenza = intApice + 1
            intApice = stringa.IndexOf("'", intApicePartenza - 1) + 1
            Do While intApice > 0
                stringaTrasformata = stringaTrasformata + Mid(stringa, intApicePartenza, intApice - intApicePartenza + 1) + "'"
                intApicePartenza = intApice + 1
                intApice = stringa.IndexOf("'", intApicePartenza - 1) + 1
            Loop
            ' The text after the last quote is appended only if there is any; a string ending in a
            ' quote adds nothing more.
            If intApicePartenza <= Len(stringa) Then
                stringaTrasformata = stringaTrasformata + Strings.Right(stringa, Len(stringa) - intApicePartenza + 1)
            End If
        Else
            stringaTrasformata = stringa
        End If
        Return stringaTrasformata
    End Function

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAnnulla.Click
        Me.Close()
    End Sub

    Private Sub btnCrea_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCrea.Click

        Dim objConnection As New OleDb.OleDbConnection
        Dim strComando As String = ""
        Dim strRitornoIDREC As String = ""

        Try
            Dim cmdInsert As OleDb.OleDbCommand
            Dim cmdLettura As OleDb.OleDbCommand
            Dim drRisultati As OleDb.OleDbDataReader
            Me.Cursor = Cursors.WaitCursor
            ' The database file is StartupPath\DB\<selected node text>.dod, so a node must be
            ' selected before this runs.
            objConnection.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source = " & System.Windows.Forms.Application.StartupPath & "\DB\" & frmCalveTix.albero.SelectedNode.Text & ".dod"
            objConnection.Open()
            strComando = "Insert into Cartelle (NomeCartella, DataCreazione) Values(?, ?)"
            cmdInsert = New OleDb.OleDbCommand
            cmdInsert.Connection = objConnection
            cmdInsert.CommandText = strComando
            cmdInsert.Parameters.AddWithValue("@NomeCartella", Me.txtNomeCartella.Text)
            ' The ? placeholders bind by position, so parameters must be added in column order;
            ' Now.Date stores today with no time part.
            cmdInsert.Parameters.Add("@DataCreazione", OleDb.OleDbType.Date).Value = Now.Date
            cmdInsert.ExecuteNonQuery()
            cmdInsert.Dispose()
            cmdLettura = New OleDb.OleDbCommand
            cmdLettura.Connection = objConnection
            cmdLettura.CommandText = "SELECT MAX(IDREC) AS MASSIMO FROM CARTELLE"
            drRisultati = cmdLettura.ExecuteReader
            Do While drRisultati.Read()
                ' The new folder's ID is taken as the highest IDREC after the insert.
                strRitornoIDREC = drRisultati(0).ToString
            Loop
            drRisultati.Close()
            cmdLettura.Dispose()
            objConnection.Close()
            objConnection.Dispose()
            Dim nodoCorrente As TreeNode = frmCalveTix.albero.SelectedNode
            Dim nodoNuovo As New TreeNode
            nodoNuovo.ImageIndex = 4
            nodoNuovo.SelectedImageIndex = 5
            nodoNuovo.Text = Me.txtNomeCartella.Text
            nodoNuovo.Tag = "C"
            ' Tag becomes "C" followed by the ID, e.g. "C17" for IDREC 17.
            nodoNuovo.Tag &= strRitornoIDREC
            nodoNuovo.Name = intContaNomi
            intContaNomi += 1
            nodoCorrente.Nodes.Add(nodoNuovo)
            nodoCorrente.Expand()
            Me.Close()
        Catch ex As Exception
            MsgBox("Errore in fase di inserimento della cartella nel DB!" & vbCrLf & _
            "Descrizione Errore " & ex.Message & vbCrLf & _
            "Contattare via e-mail l'indirizzo bug@assistenza.example descrivendo l'errore.", MsgBoxStyle.Critical, Application.ProductName)
            ' On failure the connection is closed but the form stays open, so the name can be
            ' changed and submitted again.
            objConnection.Close()
        End Try
    End Sub

End Class
