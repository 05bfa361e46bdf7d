' Main window of a document archive: a tree with one root node (Tag "R"), database nodes (Tag "D",
' the node text names a .dod Jet file under the DB folder beside the executable) and folder nodes
' (Tag "C" followed by the folder's IDCartella), plus a grid showing the documents of the selected
' folder. Selecting a folder runs a fixed nine-column query through rinfrescaGriglia and records
' that folder as the drag source in strDragDB and lngDragCartella. Toolbar handlers open dialogs
' or run SQL directly to add or remove databases, folders and documents, and when bolDemo is set
' they first enforce count limits. Right-dragging a grid row onto another folder node moves the
' document with spostaDocumento, and a text search walks a flattened copy of the tree one match
' per click.
#Region " Import "

Imports System
Imports System.Data
Imports OleDb
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing
Imports Microsoft.Win32

#End Region

Public Class frmCalveTix

#Region " Private, Public, Const "

    ''' <summary>
    ''' Receives the document id when the grid's image button is clicked.
    ''' </summary>
    Public xWinForm As New winScan
    ''' <summary>
    ''' Database name (parent node text) of the folder whose image button was last clicked;
    ''' reloadGriglia reads it back.
    ''' </summary>
    Public strDBGriglia As String
    ''' <summary>
    ''' Folder id taken from the clicked folder's Tag after its leading "C"; it is concatenated
    ''' straight into reloadGriglia's WHERE clause.
    ''' </summary>
    Public strCartellaGriglia As String
    ''' <summary>
    ''' Stop flag shared by the recursive tree searches: once a match sets it to True, every level
    ''' of the recursion unwinds, so callers must reset it to False before starting a new search.
    ''' </summary>
    Public bolRicercaAlbero As Boolean = False
    ''' <summary>
    ''' IDCartella of the folder currently shown in the grid, set by albero_AfterSelect; DragOver
    ''' compares drop targets against it and DragDrop reloads this folder after a move.
    ''' </summary>
    Private lngDragCartella As Long
    ''' <summary>
    ''' Database name of the folder shown in the grid, set together with lngDragCartella and used as
    ''' the source database when a dragged document is moved.
    ''' </summary>
    Private strDragDB As String

    ''' <summary>
    ''' Preorder snapshot of the tree that btnRicercaAlbero_Click rebuilds on each click; slot 0
    ''' stays empty and real nodes start at index 1.
    ''' </summary>
    Private strNodi() As NodiAlbero
    ''' <summary>
    ''' Index in strNodi where the next search resumes; it is set one past the last match, and set
    ''' back to 1 when the search text changes or the end of the tree is reached.
    ''' </summary>
    Private intIndiceNodo As Integer

    ''' <summary>
    ''' Pairs a node's display text, which is what the search matches, with its Name, which is used
    ''' to find and select that node again.
    ''' </summary>
    Private Structure NodiAlbero
        Public strNodo As String
        Public strNome As String
    End Structure

#End Region

#Region " Funzioni albero e griglia "

    ''' <summary>
    ''' Depth-first walk below nodo that selects the first node whose Name equals strNome and sets
    ''' bolRicercaAlbero. Setting SelectedNode raises albero_AfterSelect, so the grid follows the
    ''' found node.
    ''' </summary>
    Private Sub selezioneNodoXNome(ByVal nodo As TreeNode, ByVal strNome As String)
        Dim tnc As TreeNode
        For Each tnc In nodo.Nodes
            If tnc.Name = strNome Then
                bolRicercaAlbero = True
                Me.albero.SelectedNode = tnc
                Me.albero.Focus()
                Exit Sub
            Else
                ' The flag is checked after the recursive call returns, so a match deep in a
                ' branch stops the loops of all the enclosing levels too.
                selezioneNodoXNome(tnc, strNome)
                If bolRicercaAlbero = True Then Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Appends every descendant of nodo to strNodi in preorder: a node comes first, then its whole
    ''' subtree. The array grows by one element per node, so a root with one database "A" holding
    ''' folders "Posta" and "Fatture" yields slots 1 to 3 = A, Posta, Fatture.
    ''' </summary>
    Private Sub caricaStrutturaAlbero(ByVal nodo As TreeNode, ByRef strNodi() As NodiAlbero)
        Dim tnc As TreeNode
        For Each tnc In nodo.Nodes
            ' ReDim Preserve keeps the entries already collected. The caller must size the array
            ' first (ReDim strNodi(0)), because UBound of an unallocated array would fail.
            ReDim Preserve strNodi(UBound(strNodi) + 1)
            strNodi(UBound(strNodi)).strNodo = tnc.Text
            strNodi(UBound(strNodi)).strNome = tnc.Name
            caricaStrutturaAlbero(tnc, strNodi)
        Next
    End Sub

    ''' <summary>
    ''' Moves one document between databases, or between folders of the same database, in four
    ''' steps. It copies the DOCUMENTI row into the destination under the new folder, reads the new
    ''' row's id, copies the image into IMMAGINI, and then deletes the image and the document from
    ''' the source. Two ADO connections are used, one for each file.
    ''' </summary>
    Private Sub spostaDocumento(ByVal strDBOrig As String, ByVal lngIdDocOrig As Long, ByVal strDBDest As String, ByVal lngIDCartellaDest As Long)
        Dim connDB1 As New ADODB.Connection
        Dim connDB2 As New ADODB.Connection
        Dim rsDB1 As New ADODB.Recordset
        Dim rsDB2 As New ADODB.Recordset
        Dim lngIdDoc2 As Long
        Dim strSQLDocOrig As String
        Me.Cursor = Cursors.WaitCursor
        Application.DoEvents()
        connDB1.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source = " & _
                   Application.StartupPath & "\DB\" & strDBOrig & ".dod"
        connDB1.Open()
        ' The Jet "IN 'file'" clause lets the source connection insert straight into the
        ' destination file, and the SELECT supplies the new IDCartella in place of the original
        ' one. Single quotes in the path are doubled so they cannot close the literal.
        strSQLDocOrig = "Insert into DOCUMENTI (IDCartella,DataArrivo,DataOriginale,ProtocolloOriginale,Mittente,Oggetto,Annotazioni,Locazione) IN '" & _
                   Replace(Application.StartupPath & "\DB\" & strDBDest, "'", "''") & ".dod' " & _
                   "Select " & lngIDCartellaDest & ",DataArrivo,DataOriginale,ProtocolloOriginale,Mittente,Oggetto,Annotazioni,Locazione from DOCUMENTI Where IDREC=" & lngIdDocOrig
        connDB1.Execute(strSQLDocOrig)
        connDB2.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source = " & _
           Application.StartupPath & "\DB\" & strDBDest & ".dod"
        connDB2.Open()
        rsDB2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The new document's id is taken as the largest IDREC in the destination; the insert just
        ' run ensures at least one row exists, so MASSIMO is not null.
        rsDB2.Open("Select max(IDREC) AS MASSIMO From DOCUMENTI", connDB2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
        lngIdDoc2 = CType(rsDB2.Fields("MASSIMO").Value, Long)
        rsDB2.Close()
        rsDB1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' A client-side cursor is used so that RecordCount below is an actual count rather than
        ' -1.
        rsDB1.Open("Select * from IMMAGINI Where IDDocumento=" & lngIdDocOrig, connDB1, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
        If rsDB1.RecordCount <> 0 Then
            rsDB2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            rsDB2.Open("Select * from IMMAGINI Where IDREC=0", connDB2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
            rsDB2.AddNew()
            rsDB2.Fields("IDDocumento").Value = lngIdDoc2
            ' Copies the image from the first IMMAGINI row of the source document and links it to
            ' the new id.
            rsDB2.Fields("Immagine").Value = rsDB1.Fields("Immagine").Value
            rsDB2.Update()
            rsDB2.Close()
            rsDB2 = Nothing
        End If

        rsDB1.Close()
        rsDB1 = Nothing
        ' Images are deleted before their document, after both copies have been made, so the
        ' source rows are removed only once the destination holds the data.
        strSQLDocOrig = "Delete From IMMAGINI Where IDDOCUMENTO=" & lngIdDocOrig
        connDB1.Execute(strSQLDocOrig)
        strSQLDocOrig = "Delete From DOCUMENTI Where IDREC=" & lngIdDocOrig
        connDB1.Execute(strSQLDocOrig)
        connDB2.Close()
        connDB2 = Nothing
        connDB1.Close()
        connDB1 = Nothing
        Me.Cursor = Cursors.Default
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Reloads the folder from the last image button click. strDBGriglia holds the database name and
    ''' strCartellaGriglia the folder id, both set in griglia_CellContentClick.
    ''' </summary>
    Public Sub reloadGriglia()
        Dim strSQL As String
        ' Same nine-column query as the other grid loaders; rinfrescaGriglia configures columns by
        ' position, so the order of the selected fields must not change.
        strSQL = "SELECT Documenti.IDRec, Documenti.DataArrivo, Documenti.DataOriginale, Documenti.ProtocolloOriginale, Documenti.Mittente, Documenti.Oggetto, Documenti.Annotazioni, iif(NOT isnull(Immagini.IDRec),'VISUALIZZA','INSERISCI') AS IDIMMAGINE, Locazione "
        strSQL &= "FROM Documenti LEFT JOIN Immagini ON Documenti.IDRec = Immagini.IDDocumento "
        strSQL &= "WHERE Documenti.IDCartella = " & Me.strCartellaGriglia
        rinfrescaGriglia(strSQL, Me.strDBGriglia)
        ' Clearing the automatic first-row selection leaves SelectedRows empty, so the delete and
        ' edit buttons act only on a row the user picks.
        If Me.griglia.SelectedRows.Count > 0 Then
            Me.griglia.SelectedRows(0).Selected = False
        End If
    End Sub

    ''' <summary>
    ''' Depth-first search that selects the first node below nodo whose Text contains strTesto,
    ''' ignoring case; like selezioneNodoXNome, it needs bolRicercaAlbero to be False beforehand and
    ''' uses it to stop every level once a match is found.
    ''' </summary>
    Private Sub ricercaAlbero(ByVal nodo As TreeNode, ByVal strTesto As String)
        Dim tnc As TreeNode
        For Each tnc In nodo.Nodes
            If tnc.Text.ToUpper().IndexOf(strTesto.ToUpper) <> -1 Then
                Me.albero.SelectedNode = tnc
                bolRicercaAlbero = True
                Me.albero.Focus()
                Exit Sub
            Else
                ricercaAlbero(tnc, strTesto)
                If bolRicercaAlbero = True Then Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes the .dod file for a database name if the file exists; a failure is reported in a
    ''' message box and not rethrown.
    ''' </summary>
    Public Sub cancellaDB(ByVal strDB As String)
        Try
            If IO.File.Exists(Application.StartupPath & "\DB\" & strDB & ".dod") Then IO.File.Delete(Application.StartupPath & "\DB\" & strDB & ".dod")
        Catch er As Exception
            MsgBox("Errore in fase di cancellazione del DB!" & vbNewLine & "Descrizione Errore " & er.Message & vbNewLine & "Contattare via e-mail l'indirizzo bug@assistenza.example descrivendo l'errore.", MsgBoxStyle.Critical, Application.ProductName)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the grid from strSql run against the database file named strNomeNodo, then sets
    ''' headers and widths by column position. The query must return IDRec, five document fields,
    ''' Annotazioni, IDIMMAGINE and Locazione in that order. The text column IDIMMAGINE (VISUALIZZA
    ''' or INSERISCI) is hidden and shown again through a button column bound to it.
    ''' </summary>
    Public Sub rinfrescaGriglia(ByVal strSql As String, ByVal strNomeNodo As String)
        Dim myConn As New OleDbConnection
        Dim myCmd As New OleDbCommand
        Dim myAdapter As New OleDbDataAdapter
        Dim myDataSet As New DataSet("Tabella")
        Dim btnCol As New DataGridViewButtonColumn
        Dim chkCol As New DataGridViewCheckBoxColumn
        Try
            ' Tag stays "" while loading and becomes "C" only after the whole setup succeeds, so
            ' an exception leaves it marking an unloaded grid.
            Me.griglia.Tag = ""
            Me.griglia.Columns.Clear()
            myConn.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source = " & _
                  Application.StartupPath & "\DB\" & strNomeNodo & ".dod"
            myConn.Open()
            myCmd.Connection = myConn
            myCmd.CommandText = strSql
            myAdapter.SelectCommand = myCmd
            myAdapter.Fill(myDataSet, "Tabella")
            Me.griglia.DataSource = myDataSet
            Me.griglia.DataMember = "Tabella"
            'immagini
            btnCol.DataPropertyName = "IDIMMAGINE"
            btnCol.HeaderText = "Immagine"
            btnCol.Width = 90
            'configurazione delle colonne della griglia
            Me.griglia.Columns.Item(0).Visible = False
            Me.griglia.Columns.Item(1).HeaderText = "Data Arrivo"
            Me.griglia.Columns.Item(1).Width = 80
            Me.griglia.Columns.Item(2).HeaderText = "Data Originale"
            Me.griglia.Columns.Item(2).Width = 80
            Me.griglia.Columns.Item(3).HeaderText = "Protocollo Orig."
            Me.griglia.Columns.Item(3).Width = 80
            Me.griglia.Columns.Item(4).HeaderText = "Mittente"
            Me.griglia.Columns.Item(4).Width = 110
            Me.griglia.Columns.Item(5).HeaderText = "Oggetto"
            Me.griglia.Columns.Item(5).Width = 110
            Me.griglia.Columns.Item(6).HeaderText = "Note"
            Me.griglia.Columns.Item(6).Width = 120
            ' Column 7 is the plain text form of IDIMMAGINE; the button column inserted next
            ' displays the same value as a clickable button.
            Me.griglia.Columns.Item(7).Visible = False
            Me.griglia.Columns.Item(8).HeaderText = "Locazione"
            Me.griglia.Columns.Item(8).Width = 120
            ' Inserting at index 9 places the button after all nine bound columns;
            ' griglia_CellContentClick recognises image clicks by this index.
            Me.griglia.Columns.Insert(9, btnCol)
            ' DisplayIndex 8 moves the button visually in front of Locazione while its real index
            ' stays 9.
            Me.griglia.Columns.Item(9).DisplayIndex = 8
            Me.griglia.Tag = "C"
            myCmd.Dispose()
            myConn.Close()
            myConn.Dispose()
        Catch er As Exception
            MsgBox("Errore in fase di refresh della griglia!" & vbNewLine & "Descrizione Errore " & er.Message & vbNewLine & "Contattare via e-mail l'indirizzo bug@assistenza.example descrivendo l'errore.", MsgBoxStyle.Critical, Application.ProductName)
        End Try
    End Sub

#End Region

#Region " richiamo delle form necessarie "

    Private Sub frmCalveTix_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    ''' <summary>
    ''' Makes sure the DB folder exists, adds the root node, and then runs frmLoadCalveTix as a
    ''' modal dialog.
    ''' </summary>
    Private Sub frmCalveTix_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim frmLoad As New frmLoadCalveTix
        Dim nodo As New TreeNode
        Me.Cursor = Cursors.WaitCursor
        If Not IO.Directory.Exists(Application.StartupPath & "\DB") Then
            Try
                IO.Directory.CreateDirectory(Application.StartupPath & "\DB")
            Catch er As Exception
                MsgBox("Errore in fase di creazione della directory DB!" & vbNewLine & "Descrizione Errore " & er.Message & vbNewLine & "Contattare via e-mail l'indirizzo bug@assistenza.example descrivendo l'errore.", MsgBoxStyle.Critical, Application.ProductName)
            End Try
        End If
        'carica il nodo principale ...
        nodo.ImageIndex = 0
        nodo.SelectedImageIndex = 0
        nodo.Text = "calveTix Evo"
        ' Node Names come from the running counter intContaNomi; the tree search selects nodes
        ' again by these Names.
        nodo.Name = intContaNomi
        intContaNomi = intContaNomi + 1
        nodo.Tag = "R"
        ' The root is added before frmLoadCalveTix is shown, the same order btnRefresh_Click follows.
        Me.albero.Nodes.Add(nodo)
        frmLoad.ShowDialog()
        Me.albero.Focus()
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' In demo mode, counts the database nodes under the root before opening the insert dialog. For
    ''' example, with two databases present the count is 2, so frmDemo is shown and End ends the
    ''' program before frmInsDB can open.
    ''' </summary>
    Private Sub btnAggDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAggDB.Click
        Dim fInsDB As New frmInsDB
        Dim tnNodi As TreeNode
        Dim intContaDB As Integer
        Dim tnc As TreeNode
        Dim frmDemo As frmDemo
        tnNodi = Me.albero.Nodes(0)
        If bolDemo = True Then
            intContaDB = 0
            For Each tnc In tnNodi.Nodes
                If tnc.Tag = "D" Then
                    intContaDB = intContaDB + 1
                End If
            Next
            If intContaDB >= 2 Then
                frmDemo = New frmDemo
                frmDemo.ShowDialog()
                End
            End If
        End If
        fInsDB.ShowDialog()
        'apri il file-form che permette l'inserimento del DB in calvetix
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Opens the new-folder dialog only when a database node is selected. In demo mode a database
    ''' that already holds two folders triggers frmDemo and the program ends.
    ''' </summary>
    Private Sub btnAggCartella_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAggCartella.Click
        Dim tnNodoSel As TreeNode = Me.albero.SelectedNode
        Dim fInsCartella As New frmInsCartella
        Dim strTipoNodo As String
        Dim frmDemo As frmDemo
        Dim tnDemo As TreeNode
        Dim intContaCartella As Integer
        If IsNothing(tnNodoSel) Then
            MsgBox("selezionare un Database per aggiungere una Cartella!", MsgBoxStyle.Information, Application.ProductName)
            Exit Sub
        End If
        ' The first character of the Tag tells the node kind; folder Tags carry the id after it,
        ' so only the first character is compared here.
        strTipoNodo = tnNodoSel.Tag.ToString.Substring(0, 1)
        If strTipoNodo = "D" Then
            If bolDemo = True Then
                tnDemo = tnNodoSel
                intContaCartella = 0
                For Each tnc As TreeNode In tnDemo.Nodes
                    If tnc.Tag.ToString.Substring(0, 1) = "C" Then
                        intContaCartella = intContaCartella + 1
                    End If
                Next
                If intContaCartella >= 2 Then
                    frmDemo = New frmDemo
                    frmDemo.ShowDialog()
                    End
                End If
            End If
            'apri la form che permette l'inserimento della cartella in calvetix
            fInsCartella.ShowDialog()
            Me.Cursor = Cursors.Default

        ElseIf (strTipoNodo = "C" Or strTipoNodo = "R") Then
            MsgBox("selezionare un Database per aggiungere una Cartella!", MsgBoxStyle.Information, Application.ProductName)
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected database node and deletes its file, but only if it has no folders. Only
    ''' the direct children of the root are checked, so a selected folder or root counts as "no
    ''' database selected".
    ''' </summary>
    Private Sub btnTogDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTogDB.Click
        Dim nodoPadre As TreeNode
        Dim strNomeNodo As String = ""
        Dim bolDBSelezionato As Boolean = False
        Dim tnc As TreeNode
        nodoPadre = Me.albero.Nodes(0)
        If nodoPadre.Nodes.Count = 0 Then
            MsgBox("Nessun nodo da eliminare!", MsgBoxStyle.Information, Application.ProductName)
            Exit Sub
        End If
        For Each tnc In nodoPadre.Nodes
            If tnc.IsSelected = True Then
                If tnc.Nodes.Count > 0 Then
                    MsgBox("Impossibile eliminare il Database!" & vbNewLine & "Esso possiede delle cartelle.", MsgBoxStyle.Information, Application.ProductName)
                    Exit Sub
                Else
                    Dim msgRes As Integer = MsgBox("Confermi l'eliminazione del Database?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Application.ProductName)
                    If msgRes = MsgBoxResult.Yes Then
                        Me.Cursor = Cursors.WaitCursor
                        strNomeNodo = tnc.Text
                        ' The node is removed before its file is deleted. Exit For follows at once
                        ' because the Nodes collection being enumerated has just changed.
                        tnc.Remove()
                        cancellaDB(strNomeNodo)
                        bolDBSelezionato = True
                        Me.Cursor = Cursors.Default
                        Exit For
                    End If
                    ' Answering No still marks a database as selected, which suppresses the
                    ' "select a database" message below.
                    bolDBSelezionato = True
                End If
            End If
        Next
        If bolDBSelezionato = False Then
            MsgBox("Selezionare un Database per eliminarlo!", MsgBoxStyle.Information, Application.ProductName)
        End If
    End Sub

    ''' <summary>
    ''' Database and root nodes clear the grid. A folder node loads its documents from the parent
    ''' database's file and becomes the drag source for later drag-and-drop moves.
    ''' </summary>
    Private Sub albero_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles albero.AfterSelect
        Dim nodoSel As TreeNode
        Dim nodoPadre As TreeNode
        Dim strSQL As String = ""
        Dim strIDCartella As String = ""
        nodoSel = Me.albero.SelectedNode
        ' Nodes without a Tag are ignored, so Substring is never called on Nothing.
        If IsNothing(nodoSel.Tag) Then Exit Sub

        Select Case nodoSel.Tag.ToString.Substring(0, 1)
            Case "R", "D"
                Me.Cursor = Cursors.WaitCursor
                Me.griglia.Tag = ""
                Me.griglia.Columns.Clear()
                Me.griglia.Refresh()
                Me.Cursor = Cursors.Default
            Case "C"
                Me.Cursor = Cursors.WaitCursor
                nodoPadre = nodoSel.Parent
                ' Tag "C15", for example, yields folder id "15".
                strIDCartella = nodoSel.Tag.ToString.Substring(1)
                strSQL = "SELECT Documenti.IDRec, Documenti.DataArrivo, Documenti.DataOriginale, Documenti.ProtocolloOriginale, Documenti.Mittente, Documenti.Oggetto, Documenti.Annotazioni, iif(NOT isnull(Immagini.IDRec),'VISUALIZZA','INSERISCI') AS IDIMMAGINE, LOCAZIONE "
                strSQL &= "FROM Documenti LEFT JOIN Immagini ON Documenti.IDRec = Immagini.IDDocumento "
                strSQL &= "WHERE Documenti.IDCartella = " & strIDCartella
                rinfrescaGriglia(strSQL, nodoPadre.Text)
                If Me.griglia.SelectedRows.Count > 0 Then
                    Me.griglia.SelectedRows(0).Selected = False
                End If
                ' These two fields let DragOver reject drops on the folder already shown, and let
                ' DragDrop reload it after a move.
                Me.strDragDB = nodoPadre.Text
                Me.lngDragCartella = strIDCartella
                Me.Cursor = Cursors.Default
        End Select

    End Sub

    ''' <summary>
    ''' Rebuilds the tree from scratch: clears the grid and tree, restarts the Name counter at 0 for
    ''' the new root, and lets frmLoadCalveTix repopulate the tree.
    ''' </summary>
    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        Dim frmLoadCalveTix As New frmLoadCalveTix()
        Me.Cursor = Cursors.WaitCursor
        intContaNomi = 0
        Me.griglia.Columns.Clear()
        Me.griglia.Refresh()
        Me.albero.Nodes.Clear()
        Me.albero.Refresh()
        Me.albero.Nodes.Add(0, "calveTix Evo")
        Me.albero.Nodes(0).Name = intContaNomi
        Me.albero.Nodes(0).Tag = "R"
        intContaNomi = intContaNomi + 1
        frmLoadCalveTix.ShowDialog()
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Deletes the selected folder's CARTELLE row and its tree node, but only after a COUNT on
    ''' DOCUMENTI shows the folder is empty.
    ''' </summary>
    Private Sub btnTogCartella_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTogCartella.Click
        Dim tnNodoSel As TreeNode = Me.albero.SelectedNode
        Dim cmdDB As OleDbCommand
        Dim connDB As New OleDbConnection
        Dim rDB As OleDbDataReader
        Dim strTipoNodo As String
        Dim strIDCartella As String = ""
        Dim intMsgRes As Integer
        Dim lngContaDoc As Long = 0
        Dim tnNodoPadre As TreeNode
        If IsNothing(tnNodoSel) Then
            MsgBox("selezionare una Cartella per eliminarla!", MsgBoxStyle.Information, Application.ProductName)
            Exit Sub
        End If
        strTipoNodo = tnNodoSel.Tag.ToString.Substring(0, 1)
        If strTipoNodo = "C" Then
            intMsgRes = MsgBox("Confermi l'eliminazione della Cartella '" & tnNodoSel.Text & "'?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Application.ProductName)
            If intMsgRes = vbYes Then
                Try
                    Me.Cursor = Cursors.WaitCursor
                    strIDCartella = tnNodoSel.Tag.ToString.Substring(1)
                    'prima di eliminare la cartella è bene verificare se essa contiene documenti
                    'nel caso ne contenesse è inutile procedere !!
                    tnNodoPadre = Me.albero.SelectedNode.Parent
                    connDB.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source = " & _
                            Application.StartupPath & "\DB\" & tnNodoPadre.Text & ".dod"
                    connDB.Open()
                    cmdDB = New OleDbCommand
                    cmdDB.Connection = connDB
                    ' The folder id is converted with CLng before concatenation, so a non-numeric
                    ' Tag raises an error caught below instead of reaching the SQL.
                    cmdDB.CommandText = "SELECT COUNT(IDREC) AS MASSIMO FROM DOCUMENTI WHERE IDCARTELLA = " & CLng(strIDCartella)
                    rDB = cmdDB.ExecuteReader
                    While rDB.Read()
                        lngContaDoc = CLng(rDB.Item(0).ToString)
                    End While
                    rDB.Close()
                    If lngContaDoc > 0 Then
                        Me.Cursor = Cursors.Default
                        MsgBox("Impossibile eliminare la Cartella '" & tnNodoSel.Text & "'!" & vbNewLine & _
                           "Essa contiene documenti.", MsgBoxStyle.Information, Application.ProductName)
                        connDB.Close()
                        ' Exit Try skips the delete and node removal when documents exist; the
                        ' connection has already been closed on the line above.
                        Exit Try
                    End If
                    ' The node is removed only after the DELETE succeeds, so a database error
                    ' leaves the tree unchanged.
                    cmdDB.CommandText = "DELETE FROM CARTELLE WHERE IDREC = " & CLng(strIDCartella)
                    cmdDB.ExecuteNonQuery()
                    tnNodoSel.Remove()
                    connDB.Close()
                    connDB = Nothing
                    Me.Cursor = Cursors.Default
                Catch er As Exception
                    MsgBox("Errore in fase di eliminazione della cartella dal DB!" & vbNewLine & "Descrizione Errore " & er.Message & vbNewLine & "Contattare via e-mail l'indirizzo bug@assistenza.example descrivendo l'errore.", MsgBoxStyle.Critical, Application.ProductName)
                End Try
            End If
        ElseIf strTipoNodo = "D" Or strTipoNodo = "R" Then
            MsgBox("Selezionare una Cartella per elimianrla!", MsgBoxStyle.Information, Application.ProductName)
        End If
    End Sub

    Private Sub btnInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfo.Click
        Dim frmInfo As New frmInfo()
        frmInfo.ShowDialog()
    End Sub

    ''' <summary>
    ''' Opens the document entry dialog for the selected folder. In demo mode it first counts that
    ''' folder's documents in the parent database: with 3 or more, frmDemo is shown and End ends the
    ''' program, so a folder holds at most three documents.
    ''' </summary>
    Private Sub btnAggDoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAggDoc.Click
        Dim tnNodoSel As TreeNode = Me.albero.SelectedNode
        Dim fInsDoc As New frmInsDocumento("")
        Dim strTipoNodo As String
        Dim connDB As New OleDbConnection
        Dim cmdDB As OleDbCommand
        Dim rDB As OleDbDataReader
        Dim intNumDoc As Integer
        Dim strSQL As String
        Dim strIDCartella As String
        Dim frmDemo As frmDemo
        If IsNothing(tnNodoSel) Then
            MsgBox("selezionare una Cartella per aggiungere un Documento!", MsgBoxStyle.Information, Application.ProductName)
            Exit Sub
        End If
        strTipoNodo = tnNodoSel.Tag.ToString.Substring(0, 1)
        If strTipoNodo = "C" Then
            If bolDemo = True Then
                strIDCartella = tnNodoSel.Tag.ToString.Substring(1)
                'verifica se il numero di documenti esistenti per la cartella selezionata
                strSQL = "SELECT count(Documenti.IDRec) "
                strSQL &= "FROM Documenti "
                strSQL &= "WHERE Documenti.IDCartella = " & CLng(strIDCartella)
                connDB.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source = " & _
                       Application.StartupPath & "\DB\" & tnNodoSel.Parent.Text & ".dod"
                connDB.Open()
                cmdDB = New OleDbCommand
                cmdDB.Connection = connDB
                cmdDB.CommandText = strSQL
                rDB = cmdDB.ExecuteReader
                intNumDoc = 0
                While rDB.Read()
                    intNumDoc = CInt(CLng(rDB.Item(0).ToString))
                End While
                rDB.Close()
                If intNumDoc >= 3 Then
                    frmDemo = New frmDemo
                    frmDemo.ShowDialog()
                    End
                End If
                connDB.Close()
            End If
            'apri la form che permette l'inserimento del documento in calvetix
            fInsDoc.ShowDialog()
            Me.Cursor = Cursors.Default
        ElseIf strTipoNodo = "D" Or strTipoNodo = "R" Then
            MsgBox("selezionare una Cartella per aggiungere un Documento!", MsgBoxStyle.Information, Application.ProductName)
        End If
    End Sub

    ''' <summary>
    ''' Handles clicks on the image button column. Before passing the document id to xWinForm, it
    ''' saves the current database and folder so that reloadGriglia can refresh this folder
    ''' afterwards.
    ''' </summary>
    Private Sub griglia_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles griglia.CellContentClick
        Dim rigaGriglia As DataGridViewRow
        Dim nodoSel As TreeNode
        Dim pNodo As TreeNode
        If e.RowIndex < 0 Then Exit Sub
        rigaGriglia = griglia.Rows(e.RowIndex)
        Try
            ' Index 9 is the button column inserted by rinfrescaGriglia; clicks on data cells are
            ' ignored.
            If Me.griglia.Columns(e.ColumnIndex).Index.Equals(9) Then
                Me.Cursor = Cursors.WaitCursor
                nodoSel = Me.albero.SelectedNode
                pNodo = nodoSel.Parent
                Me.strDBGriglia = pNodo.Text
                Me.strCartellaGriglia = nodoSel.Tag.ToString.Substring(1)
                ' The id comes from the first selected row's hidden IDRec cell, not from
                ' e.RowIndex.
                xWinForm.avvia(griglia.SelectedRows.Item(0).Cells(0).Value.ToString)
                Me.Cursor = Cursors.Default
            End If
        Catch er As Exception
            MsgBox("Errore in fase di caricamento dell'immagine del documento!" & vbNewLine & "Descrizione Errore " & er.Message & vbNewLine & "Contattare via e-mail l'indirizzo bug@assistenza.example descrivendo l'errore.", MsgBoxStyle.Critical, Application.ProductName)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected grid row's IMMAGINI rows and then its DOCUMENTI row in the database of
    ''' the selected folder's parent node, then reloads the folder.
    ''' </summary>
    Private Sub btnTogDoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTogDoc.Click
        Dim cmdDB As New OleDbCommand
        Dim connDB As New OleDbConnection
        Dim intMsgRes As Integer
        Dim strSQLDel As String = ""
        Dim tnNodoPadre As TreeNode
        Dim tnNodoSel As TreeNode
        Dim strIDCartella As String
        Dim strSQL As String
        If Me.griglia.SelectedRows.Count = 0 Then
            MsgBox("Selezionare un riga-Documento dalla griglia per eliminarla!", MsgBoxStyle.Information, Application.ProductName)
            Exit Sub
        End If
        intMsgRes = MsgBox("Sei sicuro di voler elimare permanentemente il Documento selezionato?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Application.ProductName)
        If intMsgRes = MsgBoxResult.Yes Then
            Try
                Me.Cursor = Cursors.WaitCursor
                tnNodoSel = Me.albero.SelectedNode
                tnNodoPadre = tnNodoSel.Parent
                connDB.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source = " & _
                     Application.StartupPath & "\DB\" & tnNodoPadre.Text & ".dod"
                connDB.Open()
                cmdDB.Connection = connDB
                ' Images go first, so no IMMAGINI row is left pointing at a deleted document.
                strSQLDel = "Delete from IMMAGINI WHERE IDDOCUMENTO=" & CLng(Me.griglia.SelectedRows.Item(0).Cells(0).Value)
                cmdDB.CommandText = strSQLDel
                cmdDB.ExecuteNonQuery()
                strSQLDel = "Delete from DOCUMENTI WHERE IDREC=" & CLng(Me.griglia.SelectedRows.Item(0).Cells(0).Value)
                cmdDB.CommandText = strSQLDel
                cmdDB.ExecuteNonQuery()
                cmdDB.Dispose()
                connDB.Close()
                connDB.Dispose()
                'rinfresca la griglia
                strIDCartella = tnNodoSel.Tag.ToString.Substring(1)
                strSQL = "SELECT Documenti.IDRec, Documenti.DataArrivo, Documenti.DataOriginale, Documenti.ProtocolloOriginale, Documenti.Mittente, Documenti.Oggetto, Documenti.Annotazioni, iif(NOT isnull(Immagini.IDRec),'VISUALIZZA','INSERISCI') AS IDIMMAGINE, Locazione "
                strSQL &= "FROM Documenti LEFT JOIN Immagini ON Documenti.IDRec = Immagini.IDDocumento "
                strSQL &= "WHERE Documenti.IDCartella = " & strIDCartella
                rinfrescaGriglia(strSQL, tnNodoPadre.Text)
                ' The reload selects a row automatically; clearing it stops a second click from
                ' deleting another document without the user picking it.
                If Me.griglia.SelectedRows.Count > 0 Then
                    Me.griglia.SelectedRows(0).Selected = False
                End If
                Me.Cursor = Cursors.Default
            Catch er As Exception
                MsgBox("Errore in fase di eliminazione del documento dalla cartella!" & vbNewLine & "Descrizione Errore " & er.Message & vbNewLine & "Contattare via e-mail l'indirizzo bug@assistenza.example descrivendo l'errore.", MsgBoxStyle.Critical, Application.ProductName)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Opens frmInsDocumento with the selected row's IDRec and, after the modal dialog closes,
    ''' reloads the current folder so any changes show in the grid.
    ''' </summary>
    Private Sub btnModDoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModDoc.Click
        Dim strSQL As String
        Dim frmInsDoc As frmInsDocumento
        Dim tnNodoPadre As TreeNode
        Dim tnNodoSel As TreeNode
        If Me.griglia.SelectedRows.Count = 0 Then
            MsgBox("Selezionare un riga-Documento dalla griglia per modificarla!", MsgBoxStyle.Information, Application.ProductName)
            Exit Sub
        End If
        ' The IDRec is read before the dialog opens, while the grid still holds the selection.
        frmInsDoc = New frmInsDocumento(Me.griglia.SelectedRows.Item(0).Cells(0).Value.ToString)
        Me.Cursor = Cursors.WaitCursor
        tnNodoSel = Me.albero.SelectedNode
        tnNodoPadre = tnNodoSel.Parent
        frmInsDoc.ShowDialog()
        'rinfresca la griglia
        strSQL = "SELECT Documenti.IDRec, Documenti.DataArrivo, Documenti.DataOriginale, Documenti.ProtocolloOriginale, Documenti.Mittente, Documenti.Oggetto, Documenti.Annotazioni, iif(NOT isnull(Immagini.IDRec),'VISUALIZZA','INSERISCI') AS IDIMMAGINE, Locazione "
        strSQL &= "FROM Documenti LEFT JOIN Immagini ON Documenti.IDRec = Immagini.IDDocumento "
        strSQL &= "WHERE Documenti.IDCartella = " & tnNodoSel.Tag.ToString.Substring(1)
        rinfrescaGriglia(strSQL, tnNodoPadre.Text)
        If Me.griglia.SelectedRows.Count > 0 Then
            Me.griglia.SelectedRows(0).Selected = False
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Double-click does the same as the edit button. The extra Rows.Count check lets a
    ''' double-click on an empty grid return without showing a message.
    ''' </summary>
    Private Sub griglia_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles griglia.DoubleClick
        Dim strSQL As String
        Dim frmInsDoc As frmInsDocumento
        Dim tnNodoPadre As TreeNode
        Dim tnNodoSel As TreeNode
        If griglia.Rows.Count = 0 Then Exit Sub
        If Me.griglia.SelectedRows.Count = 0 Then
            MsgBox("Selezionare un riga-Documento dalla griglia per modificarla!", MsgBoxStyle.Information, Application.ProductName)
            Exit Sub
        End If
        frmInsDoc = New frmInsDocumento(Me.griglia.SelectedRows.Item(0).Cells(0).Value.ToString)
        Me.Cursor = Cursors.WaitCursor
        tnNodoSel = Me.albero.SelectedNode
        tnNodoPadre = tnNodoSel.Parent
        frmInsDoc.ShowDialog()
        'rinfresca la griglia
        strSQL = "SELECT Documenti.IDRec, Documenti.DataArrivo, Documenti.DataOriginale, Documenti.ProtocolloOriginale, Documenti.Mittente, Documenti.Oggetto, Documenti.Annotazioni, iif(NOT isnull(Immagini.IDRec),'VISUALIZZA','INSERISCI') AS IDIMMAGINE, Locazione "
        strSQL &= "FROM Documenti LEFT JOIN Immagini ON Documenti.IDRec = Immagini.IDDocumento "
        strSQL &= "WHERE Documenti.IDCartella = " & tnNodoSel.Tag.ToString.Substring(1)
        rinfrescaGriglia(strSQL, tnNodoPadre.Text)
        If Me.griglia.SelectedRows.Count > 0 Then
            Me.griglia.SelectedRows(0).Selected = False
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Reloads the grid for the selected folder with the standard nine-column query, and shows a
    ''' message if a database or root node is selected.
    ''' </summary>
    Private Sub btnRefreshGriglia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshGriglia.Click
        Dim tnNodoSel As TreeNode = Me.albero.SelectedNode
        Dim strTipoNodo As String
        Dim tnNodoPadre As TreeNode
        Dim strIDCartella As String
        Dim strSQL As String
        If IsNothing(tnNodoSel) Then
            MsgBox("selezionare una Cartella per aggiornare la griglia dei Documenti!", MsgBoxStyle.Information, Application.ProductName)
            Exit Sub
        End If
        strTipoNodo = tnNodoSel.Tag.ToString.Substring(0, 1)
        If strTipoNodo = "C" Then
            Me.Cursor = Cursors.WaitCursor
            tnNodoPadre = tnNodoSel.Parent
            strIDCartella = tnNodoSel.Tag.ToString.Substring(1)
            strSQL = "SELECT Documenti.IDRec, Documenti.DataArrivo, Documenti.DataOriginale, Documenti.ProtocolloOriginale, Documenti.Mittente, Documenti.Oggetto, Documenti.Annotazioni, iif(NOT isnull(Immagini.IDRec),'VISUALIZZA','INSERISCI') AS IDIMMAGINE, Locazione "
            strSQL &= "FROM Documenti LEFT JOIN Immagini ON Documenti.IDRec = Immagini.IDDocumento "
            strSQL &= "WHERE Documenti.IDCartella = " & strIDCartella
            rinfrescaGriglia(strSQL, tnNodoPadre.Text)

            If Me.griglia.SelectedRows.Count > 0 Then
                Me.griglia.SelectedRows(0).Selected = False
            End If
            Me.Cursor = Cursors.Default
        ElseIf strTipoNodo = "D" Or strTipoNodo = "R" Then
            MsgBox("selezionare una Cartella per aggiornare la griglia dei Documenti!", MsgBoxStyle.Information, Application.ProductName)
        End If
    End Sub

    ''' <summary>
    ''' After confirmation, runs frmRipara as a modal dialog, then clears the grid and tree,
    ''' recreates the root node and reloads everything through frmLoadCalveTix.
    ''' </summary>
    Private Sub btnRipara_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRipara.Click
        Dim intMsgRes As Integer
        intMsgRes = MsgBox("L'operazione di riparazione e compattazione dei database potrebbe richiedere del tempo." & vbNewLine & _
                           "Vuoi continuare?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Application.ProductName)
        If intMsgRes = vbYes Then
            Me.Cursor = Cursors.WaitCursor
            Dim fRipara As New frmRipara
            Dim frmLoad As New frmLoadCalveTix()
            fRipara.ShowDialog()
            Me.griglia.Columns.Clear()
            Me.griglia.Refresh()
            Me.albero.Nodes.Clear()
            Me.albero.Refresh()
            ' The root is added under the key "0" and Tag "R", matching what albero_AfterSelect
            ' and the add and remove handlers expect of the top node.
            Me.albero.Nodes.Add("0", "calveTix Evo")
            Me.albero.Nodes(0).Tag = "R"
            frmLoad.ShowDialog()
            MsgBox("Operazione di riparazione eseguita con successo!", MsgBoxStyle.Information, Application.ProductName)
            Me.Cursor = Cursors.Default
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Polls modComune.showChiaveMancante on each timer tick; once it is True, frmKeyHW is shown
    ''' and the program ends.
    ''' </summary>
    Private Sub tempo_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tempo.Tick
        If modComune.showChiaveMancante = True Then
            ' The timer is stopped before the modal dialog opens so that further ticks cannot show
            ' it again while it is up.
            tempo.Enabled = False
            frmKeyHW.ShowDialog()
            End
        End If
    End Sub

    ''' <summary>
    ''' End ends the process immediately, without raising the form's closing events.
    ''' </summary>
    Private Sub btnEsci_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEsci.Click
        End
    End Sub

    ''' <summary>
    ''' Finds the next node whose text contains the search text, ignoring case, resuming after the
    ''' previous match. With strNodi = [empty, A, Posta, Fatture] and text "a": the first click
    ''' matches index 1 and sets intIndiceNodo to 2, then clicks match 2 and 3. The next click finds
    ''' intIndiceNodo 4 past UBound 3, so it reports the end of the tree and restarts from 1.
    ''' </summary>
    Private Sub btnRicercaAlbero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRicercaAlbero.Click

        If txtRicercaAlbero.Text = "" Then
            MsgBox("Specificare cosa ricercare", MsgBoxStyle.Information, Application.ProductName)
            griglia.Focus()
            Exit Sub
        End If
        ' The snapshot is rebuilt on every click so nodes added or removed since the last search
        ' are included.
        ReDim strNodi(0)
        caricaStrutturaAlbero(albero.Nodes(0), strNodi)
        bolRicercaAlbero = False

        ' Matching is done on the snapshot; selezioneNodoXNome then finds the live node by Name
        ' and selects it, which also reloads the grid.
        If intIndiceNodo <= UBound(strNodi) Then
            For i As Integer = intIndiceNodo To UBound(strNodi)
                If strNodi(i).strNodo.ToUpper().IndexOf(txtRicercaAlbero.Text.ToUpper()) <> -1 Then
                    selezioneNodoXNome(albero.Nodes(0), strNodi(i).strNome)
                    intIndiceNodo = i + 1
                    Exit For
                End If
            Next
        End If

        ' A failed scan resets the index to 1 and clears the text; the clear raises TextChanged,
        ' which also sets 1.
        If bolRicercaAlbero = False Then
            MsgBox("Raggiunta la fine dell'albero!", MsgBoxStyle.Exclamation, Application.ProductName)
            Me.txtRicercaAlbero.Text = ""
            intIndiceNodo = 1
        End If


    End Sub

    ''' <summary>
    ''' A right-button press on a data row starts a drag carrying that row's DataRowView; column 0
    ''' of it is the document's IDRec, which DragDrop reads.
    ''' </summary>
    Private Sub griglia_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles griglia.MouseDown
        ' ok, inizio il Btn2DragDrop
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim myHitTestInfo As DataGridView.HitTestInfo = griglia.HitTest(e.X, e.Y)
            If myHitTestInfo.RowIndex >= 0 Then
                Dim oDv As DataRowView = CType(griglia.Rows(myHitTestInfo.RowIndex).DataBoundItem, DataRowView)
                If oDv IsNot Nothing Then
                    ' Link is the only effect offered, and albero_DragOver grants Link only over
                    ' valid folder targets.
                    Me.griglia.DoDragDrop(oDv, DragDropEffects.Link)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Completes a document move onto a folder node after confirmation. In demo mode, if the target
    ''' already holds 3 documents, frmDemo is shown and the program ends; with 2 it proceeds and the
    ''' folder reaches 3. The source folder is then reloaded, and the moved row disappears from the
    ''' grid.
    ''' </summary>
    Private Sub albero_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles albero.DragDrop
        Dim adoconncount As New ADODB.Connection
        Dim adorscount As New ADODB.Recordset
        If e.Data.GetDataPresent(GetType(DataRowView)) Then
            Dim theTree As TreeView = CType(sender, TreeView)
            ' The drop point is in screen coordinates, so it is converted to tree coordinates
            ' before finding the node under it.
            Dim tnDest As TreeNode = theTree.GetNodeAt(theTree.PointToClient(New Point(e.X, e.Y)))
            Dim tnDestPadre As TreeNode = tnDest.Parent
            Dim intMsgRes As Integer
            intMsgRes = MsgBox("Confermi lo spostamento in " & tnDestPadre.Text & " ==> " & tnDest.Text & " ?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Application.ProductName)
            ' un pò complesso il discorso del drag&drop ...
            ' bisogna vedere in che modo potrebbe conveniente permetterlo all'utente e in che modo è più
            ' semplice per l'utente.
            ' potrebbe funzionare in questo modo:
            ' potrebbe essere richiesto allo User di inserire in una third-location, diciamo solo un apposita
            ' drop-zone, l'indicazione di dove andare a spostare/copiare i files...
            ' infatti io potrei rendere la DRAG-ZONE solo la griglia facendo sì che il Drop potesse avvenire
            ' solo sull'albero, e naturalmente otterrei un risultato, abbastanza carino, pari a:
            ' UN DRAG & DROP VISUALE !!!!!!!!!!!!!!
            ' ciò potrebbe tuttavia causare più BUG di quanti ne vorremmo risolvere, mentre
            ' un algoritmo di drag&drop tra l'albero e la griglia ha comunque una migliore affidabilita e
            ' certezza dei risultati.
            If intMsgRes = vbYes Then
                If bolDemo = True Then
                    adoconncount.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source = " & _
                        Application.StartupPath & "\DB\" & tnDestPadre.Text & ".dod"
                    adoconncount.Open()
                    adorscount.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    adorscount.Open("Select count(*) from documenti where IDCARTELLA=" & CLng(tnDest.Tag.ToString.Substring(1)), adoconncount, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
                    If adorscount.Fields(0).Value >= 3 Then
                        Dim frmDemo As New frmDemo
                        frmDemo.ShowDialog()
                        End
                    End If
                    adorscount.Close()
                    adoconncount.Close()
                End If
                Dim dv As DataRowView = CType(e.Data.GetData(GetType(DataRowView)), DataRowView)
                Dim strSQL As String
                ' The source database is strDragDB, the folder shown in the grid; the destination
                ' is the target node's parent database and its folder id.
                spostaDocumento(strDragDB, CLng(dv(0)), tnDestPadre.Text, CLng(tnDest.Tag.ToString.Substring(1)))

                strSQL = "SELECT Documenti.IDRec, Documenti.DataArrivo, Documenti.DataOriginale, Documenti.ProtocolloOriginale, Documenti.Mittente, Documenti.Oggetto, Documenti.Annotazioni, iif(NOT isnull(Immagini.IDRec),'VISUALIZZA','INSERISCI') AS IDIMMAGINE, LOCAZIONE "
                strSQL &= "FROM Documenti LEFT JOIN Immagini ON Documenti.IDRec = Immagini.IDDocumento "
                strSQL &= "WHERE Documenti.IDCartella = " & lngDragCartella
                ' The grid is reloaded for the source folder (lngDragCartella), not the target,
                ' because the source folder is the one still on screen.
                rinfrescaGriglia(strSQL, strDragDB)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Allows a drop only over a folder node that is not the folder currently shown. Two folders
    ''' with the same id in different databases are told apart by comparing parent text with
    ''' strDragDB.
    ''' </summary>
    Private Sub albero_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles albero.DragOver
        Dim theTree As TreeView = CType(sender, TreeView)
        Dim tnDest As TreeNode = theTree.GetNodeAt(theTree.PointToClient(New Point(e.X, e.Y)))
        'VERSIONE EVO!!!
        If Not IsNothing(tnDest) Then
            If tnDest.Tag.ToString.Substring(0, 1) = "C" Then
                Dim tnPadre As TreeNode = tnDest.Parent
                ' Both conditions must match to refuse the drop: folder 5 of database "A" is
                ' rejected while "A"/5 is shown, but folder 5 of database "B" is accepted.
                If tnPadre.Text = strDragDB And CLng(tnDest.Tag.ToString.Substring(1)) = lngDragCartella Then
                    e.Effect = DragDropEffects.None
                Else
                    e.Effect = DragDropEffects.Link
                End If
            Else
                e.Effect = DragDropEffects.None
            End If
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Any edit to the search text restarts the next search from the first real node of the
    ''' snapshot.
    ''' </summary>
    Private Sub txtRicercaAlbero_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRicercaAlbero.TextChanged
        intIndiceNodo = 1
    End Sub

End Class
