''' <summary>
''' Lets the user name a new database, creates it as a Jet file with three tables and adds a node
''' for it to the main form's tree. The create button checks the name in order: not blank, free of
''' the barred file-name characters, not matching a node under the tree's first root, and not an
''' existing .dod file in the DB subfolder of the startup folder. Only then does creaDB build the
''' file. On success a node tagged "D" is added and the form closes; on any failed check the form
''' stays open with focus back in the name box.
''' </summary>
Public Class frmInsDB
#Region "Variabili globali"
    ''' <summary>
    ''' Characters barred in Windows file names; the typed name becomes part of the file path, so
    ''' any of them would break the path or point it into another folder.
    ''' </summary>
    Dim strCaratteriNonConsentiti() As String = {"*", "/", "\", ":", ControlChars.Quote, "<", ">", "|", "?"}
#End Region

#Region "Funzioni private"
    ''' <summary>
    ''' True once the database file and its tables are made; False after the error message.
    ''' </summary>
    Private Function creaDB(ByVal strPathDB As String) As Boolean
        Dim objCat As New ADOX.Catalog
        Dim objTable As New ADOX.Table
        Try
            ' Writes a new empty database file at the path and opens the catalog connection that
            ' the table appends below use.
            objCat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPathDB)

            objTable.Name = "Cartelle"
            ' The table must belong to the catalog before provider properties such as
            ' AutoIncrement can be looked up on its columns.
            objTable.ParentCatalog = objCat

            With objTable.Columns
                .Append("IDRec", ADOX.DataTypeEnum.adInteger, 0)
                .Append("NomeCartella", ADOX.DataTypeEnum.adVarWChar, 75)
                .Append("DataCreazione", ADOX.DataTypeEnum.adDate, 0)

                ' Numbering starts at 1 and grows by 1, so the first row gets 1 and the next 2.
                .Item("IDRec").Properties("AutoIncrement").Value = True
                .Item("IDRec").Properties("Seed").Value = 1
                .Item("IDRec").Properties("Increment").Value = 1
            End With
            ' Appending to the catalog writes the table into the file; the variable is then reset
            ' for the next table.
            objCat.Tables.Append(objTable)
            objTable = Nothing

            objTable = New ADOX.Table
            objTable.Name = "Documenti"
            objTable.ParentCatalog = objCat

            With objTable.Columns
                .Append("IDRec", ADOX.DataTypeEnum.adInteger, 0)
                ' Holds a Cartelle IDRec value; no foreign key is declared here.
                .Append("IDCartella", ADOX.DataTypeEnum.adInteger, 0)
                .Append("DataArrivo", ADOX.DataTypeEnum.adDate, 0)
                .Append("DataOriginale", ADOX.DataTypeEnum.adDate, 0)
                .Append("ProtocolloOriginale", ADOX.DataTypeEnum.adVarWChar, 20)
                .Append("Mittente", ADOX.DataTypeEnum.adVarWChar, 50)
                .Append("Oggetto", ADOX.DataTypeEnum.adVarWChar, 50)
                .Append("Annotazioni", ADOX.DataTypeEnum.adVarWChar, 255)
                .Append("Locazione", ADOX.DataTypeEnum.adVarWChar, 50)

                .Item("IDRec").Properties("AutoIncrement").Value = True
                .Item("IDRec").Properties("Seed").Value = 1
                .Item("IDRec").Properties("Increment").Value = 1

                ' Only the columns listed here accept Null, so IDCartella needs a value on every
                ' insert.
                .Item("DataArrivo").Properties("Nullable").Value = True
                .Item("DataOriginale").Properties("Nullable").Value = True
                .Item("ProtocolloOriginale").Properties("Nullable").Value = True
                .Item("Mittente").Properties("Nullable").Value = True
                .Item("Oggetto").Properties("Nullable").Value = True
                .Item("Annotazioni").Properties("Nullable").Value = True
                .Item("Locazione").Properties("Nullable").Value = True

                ' Lets these text columns store an empty string as well as Null.
                .Item("ProtocolloOriginale").Properties("Jet OLEDB:Allow Zero Length").Value = True
                .Item("Mittente").Properties("Jet OLEDB:Allow Zero Length").Value = True
                .Item("Oggetto").Properties("Jet OLEDB:Allow Zero Length").Value = True
                .Item("Annotazioni").Properties("Jet OLEDB:Allow Zero Length").Value = True
                .Item("Locazione").Properties("Jet OLEDB:Allow Zero Length").Value = True
            End With
            objCat.Tables.Append(objTable)
            objTable = Nothing

            objTable = New ADOX.Table
            objTable.Name = "Immagini"
            objTable.ParentCatalog = objCat

            With objTable.Columns
                .Append("IDRec", ADOX.DataTypeEnum.adInteger, 0)
                .Append("IDDocumento", ADOX.DataTypeEnum.adInteger, 0)
                ' Long binary column for image bytes, one row per image, linked to Documenti
                ' through IDDocumento.
                .Append("Immagine", ADOX.DataTypeEnum.adLongVarBinary, 0)

                .Item("IDRec").Properties("AutoIncrement").Value = True
                .Item("IDRec").Properties("Seed").Value = 1
                .Item("IDRec").Properties("Increment").Value = 1

                .Item("Immagine").Properties("Nullable").Value = True
            End With
            objCat.Tables.Append(objTable)
            objTable = Nothing

            ' Closing the connection releases the file so it can be opened again later.
            If Not IsNothing(objCat.ActiveConnection) Then
                objCat.ActiveConnection.close()
            End If

            objCat = Nothing
            creaDB = True
        Catch ex As Exception
            MsgBox("Errore in fase di creazione del DB!" & vbCrLf _
            & "Descrizione Errore " & ex.Message _
            & vbCrLf & "Contattare via e-mail l'indirizzo bug@assistenza.example descrivendo l'errore.", MsgBoxStyle.Critical, Application.ProductName)
            ' The connection is closed here too so a half-built file is not left open; the
            ' function then returns its default False.
            If Not IsNothing(objCat.ActiveConnection) Then objCat.ActiveConnection.close()
        End Try
    End Function
#End Region

#Region "Procedure Form"
    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnulla.Click
        Me.Close()
    End Sub

    Private Sub btnCrea_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCrea.Click
        Dim c As TreeNode
        Dim n As TreeNode
        Dim i As Integer

        ' Trim makes a name of only spaces count as blank, though the untrimmed text is used for
        ' the file and node.
        If txtNomeDB.Text.Trim = "" Then
            MessageBox.Show("Specificare un nome valido per il Database!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtNomeDB.Focus()
            Exit Sub
        End If

        ' Checks each barred character in turn and reports the first one found.
        For i = 0 To UBound(strCaratteriNonConsentiti)
            If txtNomeDB.Text.Contains(strCaratteriNonConsentiti(i)) Then
                MessageBox.Show("Carattere nome valido nel nome del Database (" & strCaratteriNonConsentiti(i) & ")!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                txtNomeDB.Focus()
                Exit Sub
            End If
        Next

        Me.Cursor = Cursors.WaitCursor
        For Each c In frmCalveTix.albero.Nodes(0).Nodes
            ' Upper-casing makes "Archivio" match an existing "ARCHIVIO"; only direct children of
            ' the first root node are compared.
            If c.Text.ToUpper = txtNomeDB.Text.ToUpper Then
                MessageBox.Show("Database già presente in calveTix!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                txtNomeDB.Focus()
                Me.Cursor = Cursors.Default
                Exit Sub
            End If
        Next
        ' Also catches a database file on disk that has no node in the tree.
        If System.IO.File.Exists(Application.StartupPath & "\DB\" & txtNomeDB.Text & ".dod") Then
            MessageBox.Show("Esiste già un Database in calveTix con il nome specificato!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtNomeDB.Focus()
            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        If Not creaDB(Application.StartupPath & "\DB\" & txtNomeDB.Text & ".dod") Then
            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        ' c is reused to hold the root node the new database goes under.
        c = frmCalveTix.albero.Nodes(0)
        n = New TreeNode
        ' Index 3 picks the database icon from the tree's image list, both selected and not.
        n.ImageIndex = 3
        n.SelectedImageIndex = 3

        n.Text = txtNomeDB.Text
        ' The node name comes from the intContaNomi counter, incremented right after so the next
        ' node gets a different name.
        n.Name = intContaNomi
        intContaNomi += 1
        ' "D" marks the node's kind for code that reads the tree.
        n.Tag = "D"
        c.Nodes.Add(n)
        c.Expand()

        Me.Close()
    End Sub
#End Region

End Class
