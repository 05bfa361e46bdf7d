''' <summary>
''' Databases, folders and documents from the main window, over the Jet stand-in.
''' </summary>
Public Class AlberoTest
    ''' <summary>
    ''' Tries five names in the add-database dialog; only "Casa" and "0" become databases, and the
    ''' five recorded messages follow the order in which the names were tried.
    ''' </summary>
    <Fact>
    Public Sub AggiungeUnDatabaseERifiutaNomiVuotiVietatiOGiaPresenti()
        ' When InProcesso returns False the test ends here and passes without checking anything;
        ' every test below starts the same way.
        If Not InProcesso() Then Exit Sub
        Avvia()
        ' The lambda drives the dialog that btnAggDB opens. Each rejected name is paired with a
        ' DialogResult.OK answer for its message, while the accepted "Casa" needs no answer.
        Premi(Principale, "btnAggDB", Sub(f As zalmeVik.frmInsDB)
                                           ' A name made only of spaces counts as empty and gives
                                           ' the first message, "Specificare un nome valido per il
                                           ' Database!".
                                           f.txtNomeDB.Text = "  "
                                           Premi(f, "btnCrea", DialogResult.OK)
                                           ' The asterisk is refused, and the message quotes it
                                           ' back as "(*)".
                                           f.txtNomeDB.Text = "Casa*"
                                           Premi(f, "btnCrea", DialogResult.OK)
                                           f.txtNomeDB.Text = "Casa"
                                           Premi(f, "btnCrea")
                                       End Sub)
        ' Ufficio.dod exists only as a file, with no node in the tree, so the second dialog can
        ' tell the tree check apart from the file check.
        File.Copy(Cartella & "/DB/Casa.dod", Cartella & "/DB/Ufficio.dod")
        Premi(Principale, "btnAggDB", Sub(f As zalmeVik.frmInsDB)
                                           ' "casa" is refused as "già presente" although the node
                                           ' is "Casa", so the name comparison against the tree
                                           ' ignores case.
                                           f.txtNomeDB.Text = "casa"
                                           Premi(f, "btnCrea", DialogResult.OK)
                                           ' "Ufficio" has no node but its file exists, so it gets
                                           ' the other message, "Esiste già un Database…".
                                           f.txtNomeDB.Text = "Ufficio"
                                           Premi(f, "btnCrea", DialogResult.OK)
                                           ' With the DB folder moved away, creating "Nuovo" fails
                                           ' and gives the message starting "Errore in fase di
                                           ' creazione del DB!". The folder is moved back before
                                           ' "0" so that name can succeed, and no Nuovo.dod shows
                                           ' up later.
                                           Directory.Move(Cartella & "/DB", Cartella & "/DB_spostata")
                                           f.txtNomeDB.Text = "Nuovo"
                                           Premi(f, "btnCrea", DialogResult.OK)
                                           Directory.Move(Cartella & "/DB_spostata", Cartella & "/DB")
                                           ' A name made only of a digit is accepted.
                                           f.txtNomeDB.Text = "0"
                                           Premi(f, "btnCrea")
                                       End Sub)
        Assert.Equal({"Specificare un nome valido per il Database!", "Carattere nome valido nel nome del Database (*)!",
                      "Database già presente in calveTix!", "Esiste già un Database in calveTix con il nome specificato!"}, Messaggi.Take(4))
        Assert.StartsWith("Errore in fase di creazione del DB!", Messaggi(4))
        ' Exactly five messages means the two successful creations showed none.
        Assert.Equal(5, Messaggi.Count)
        Assert.Equal("D", Nodo("Casa").Tag)
        ' Only databases created through the dialog get nodes; the copied Ufficio.dod stays out of
        ' the tree.
        Assert.Equal({"Casa", "0"}, Principale.albero.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Assert.Equal({"0.dod", "Casa.dod", "Ufficio.dod"}, Directory.GetFiles(Cartella & "/DB").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        ' The new file is a SQLite database with exactly three tables; sqlite_sequence is filtered
        ' out because SQLite adds it by itself for AUTOINCREMENT tables.
        Assert.Equal({"Cartelle", "Documenti", "Immagini"}, Sql("Casa", "SELECT name FROM sqlite_master WHERE type = 'table' AND name <> 'sqlite_sequence' ORDER BY name").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
    End Sub

    ''' <summary>
    ''' Deleting a database that holds a folder is refused, while an empty one is removed only after
    ''' a Yes.
    ''' </summary>
    <Fact>
    Public Sub EliminaSoloUnDatabaseSenzaCartelleDopoLaConferma()
        If Not InProcesso() Then Exit Sub
        Avvia("Casa", "Ufficio")
        NuovaCartella("Casa", "Bollette")
        Principale.albero.SelectedNode = Nodo("Casa")
        ' The refusal is Messaggi(0), so the folder check runs before any confirmation is asked,
        ' and OK only dismisses it.
        Premi(Principale, "btnTogDB", DialogResult.OK)
        Principale.albero.SelectedNode = Nodo("Ufficio")
        ' Answering No to the confirmation leaves Ufficio.dod on disk.
        Premi(Principale, "btnTogDB", DialogResult.No)
        Assert.True(File.Exists(Cartella & "/DB/Ufficio.dod"))
        Premi(Principale, "btnTogDB", DialogResult.Yes)
        Assert.Equal("Impossibile eliminare il Database!" & vbNewLine & "Esso possiede delle cartelle.", Messaggi(0))
        Assert.False(File.Exists(Cartella & "/DB/Ufficio.dod"))
        Assert.True(File.Exists(Cartella & "/DB/Casa.dod"))
        Assert.Equal({"Casa"}, Principale.albero.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
    End Sub

    ''' <summary>
    ''' Folders get tags built from their record IDs, and only a folder without documents can be
    ''' deleted.
    ''' </summary>
    <Fact>
    Public Sub AggiungeCartelleEEliminaSoloQuelleSenzaDocumenti()
        If Not InProcesso() Then Exit Sub
        Avvia("Casa")
        Dim nodoBollette As TreeNode = NuovaCartella("Casa", "Bollette")
        Dim nodoTasse As TreeNode = NuovaCartella("Casa", "Tasse")
        ' A folder's Tag is "C" followed by its record ID: Bollette is created first and gets 1,
        ' Tasse gets 2.
        Assert.Equal({"C1", "C2"}, {nodoBollette.Tag, nodoTasse.Tag})
        Assert.Equal(Now.Date, CDate(Sql("Casa", "SELECT DataCreazione FROM Cartelle WHERE NomeCartella = 'Tasse'").Rows(0)(0)).Date)
        NuovoDocumento(nodoBollette, "Luce")
        Principale.albero.SelectedNode = nodoBollette
        ' Bollette holds Luce. Yes answers the confirmation and OK the refusal that follows, so
        ' for folders the question comes before the document check, the reverse of database
        ' deletion.
        Premi(Principale, "btnTogCartella", DialogResult.Yes, DialogResult.OK)
        Principale.albero.SelectedNode = nodoTasse
        ' Tasse is empty, so the single Yes removes it from both the tree and the Cartelle table.
        Premi(Principale, "btnTogCartella", DialogResult.Yes)
        Assert.Equal("Impossibile eliminare la Cartella 'Bollette'!" & vbNewLine & "Essa contiene documenti.", Messaggi(1))
        Assert.Equal({"Bollette"}, Nodo("Casa").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Assert.Equal({"Bollette"}, Sql("Casa", "SELECT NomeCartella FROM Cartelle").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
    End Sub

    ''' <summary>
    ''' Refresh rebuilds the tree from the .dod files on disk, including one the program never
    ''' created.
    ''' </summary>
    <Fact>
    Public Sub IlRinfrescoRicostruisceLAlberoDaiFileDB()
        If Not InProcesso() Then Exit Sub
        Avvia("Casa", "Ufficio")
        NuovaCartella("Casa", "Bollette")
        NuovaCartella("Casa", "Tasse")
        NuovaCartella("Ufficio", "Contratti")
        ' Archivio.dod is a byte copy of Ufficio.dod, so after the refresh it shows Ufficio's
        ' folder Contratti.
        File.Copy(Cartella & "/DB/Ufficio.dod", Cartella & "/DB/Archivio.dod")
        Premi(Principale, "btnRefresh")
        Dim radice As TreeNode = Principale.albero.Nodes(0)
        ' The names are sorted before comparing, so the check does not depend on the order of the
        ' rebuilt nodes.
        Assert.Equal({"Archivio", "Casa", "Ufficio"}, radice.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).OrderBy(Function(t) t))
        ' Every database node gets Tag "D" and image index 3.
        Assert.All(radice.Nodes.Cast(Of TreeNode), Sub(n) Assert.Equal({"D", "3"}, {n.Tag, n.ImageIndex.ToString}))
        ' Folder nodes get Tag "C" plus their ID, image 4 and selected image 5, listed in ID
        ' order.
        Assert.Equal({"Bollette|C1|4|5", "Tasse|C2|4|5"}, Nodo("Casa").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text & "|" & n.Tag & "|" & n.ImageIndex & "|" & n.SelectedImageIndex))
        Assert.Equal({"Contratti"}, Nodo("Archivio").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        ' Collects the Name of every node and requires them all to differ, although the folders of
        ' Archivio and Ufficio share both text and Tag.
        Dim nomi As New List(Of String)
        ' The lambda calls itself through raccogli, which works because the variable is assigned
        ' before the lambda first runs.
        Dim raccogli As Action(Of TreeNode) = Sub(n)
                                                  nomi.Add(n.Name)
                                                  For Each figlio As TreeNode In n.Nodes
                                                      raccogli(figlio)
                                                  Next
                                              End Sub
        raccogli(radice)
        Assert.Equal(nomi.Count, nomi.Distinct.Count)
    End Sub

    <Fact>
    Public Sub DopoRinfrescoERiparazioneLaRadiceChiedeDiScegliereUnDatabase()
        If Not InProcesso() Then Exit Sub
        Avvia("Casa")
        Premi(Principale, "btnRefresh")
        Principale.albero.SelectedNode = Principale.albero.Nodes(0)
        ' With the root selected, adding a folder is refused, and OK dismisses the message.
        Premi(Principale, "btnAggCartella", DialogResult.OK)
        ' Yes and OK answer the prompts of the repair.
        Premi(Principale, "btnRipara", DialogResult.Yes, DialogResult.OK)
        Principale.albero.SelectedNode = Principale.albero.Nodes(0)
        Premi(Principale, "btnAggCartella", DialogResult.OK)
        Assert.Equal("selezionare un Database per aggiungere una Cartella!", Messaggi(0))
        ' The last message repeats the first, so after the repair the root still refuses folders.
        Assert.Equal(Messaggi(0), Messaggi.Last)
        ' A database node still accepts a folder after the repair.
        Assert.Equal("Bollette", NuovaCartella("Casa", "Bollette").Text)
    End Sub

    <Fact>
    Public Sub UnaCartellaSenzaNomeERifiutataDalDatabase()
        If Not InProcesso() Then Exit Sub
        Avvia("Casa")
        Principale.albero.SelectedNode = Nodo("Casa")
        ' btnCrea is pressed with the name box left empty. The only message is the database
        ' insertion error, so the refusal comes from the insert itself and not from a check in the
        ' form.
        Premi(Principale, "btnAggCartella", Sub(f As zalmeVik.frmInsCartella) Premi(f, "btnCrea", DialogResult.OK))
        Assert.StartsWith("Errore in fase di inserimento della cartella nel DB!", Messaggi.Single)
        ' The failed insert adds nothing to the tree or to the table.
        Assert.Empty(Nodo("Casa").Nodes)
        Assert.Empty(Sql("Casa", "SELECT * FROM Cartelle").Rows)
        ' A failed insert does not block later ones.
        NuovaCartella("Casa", "Bollette")
        Assert.Equal({"Bollette"}, Sql("Casa", "SELECT NomeCartella FROM Cartelle").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
    End Sub

    <Fact>
    Public Sub LaRicercaSelezionaOgniNodoCheCombaciaPoiRicominciaDallInizio()
        If Not InProcesso() Then Exit Sub
        Avvia("Casa", "Ufficio")
        NuovaCartella("Casa", "Bollette")
        NuovaCartella("Ufficio", "Tasse casa")
        ' Upper-case "CASA" must match both "Casa" and "Tasse casa", so the search ignores case
        ' and matches anywhere in the text.
        Principale.txtRicercaAlbero.Text = "CASA"
        Premi(Principale, "btnRicercaAlbero")
        ' The first press stops on the Casa database node, which comes before any folder under
        ' Ufficio in tree order; Bollette never matches.
        Assert.Same(Nodo("Casa"), Principale.albero.SelectedNode)
        Premi(Principale, "btnRicercaAlbero")
        Assert.Same(Nodo("Ufficio", "Tasse casa"), Principale.albero.SelectedNode)
        ' The third press finds nothing more. It shows the end-of-tree message, answered with OK,
        ' and empties the search box.
        Premi(Principale, "btnRicercaAlbero", DialogResult.OK)
        Assert.Equal({"Raggiunta la fine dell'albero!"}, Messaggi)
        Assert.Equal("", Principale.txtRicercaAlbero.Text)
        Principale.txtRicercaAlbero.Text = "casa"
        ' Searching again starts over from the top, at Casa.
        Premi(Principale, "btnRicercaAlbero")
        Assert.Same(Nodo("Casa"), Principale.albero.SelectedNode)
    End Sub

    <Fact>
    Public Sub LaGrigliaMostraIDocumentiDellaCartellaEChiHaUnImmagine()
        If Not InProcesso() Then Exit Sub
        Avvia("Casa")
        Dim nodoBollette As TreeNode = NuovaCartella("Casa", "Bollette")
        NuovoDocumento(nodoBollette, "Luce")
        NuovoDocumento(nodoBollette, "Gas")
        Principale.albero.SelectedNode = Nodo("Casa")
        ' Selecting a database node leaves the grid without columns; only a folder fills it.
        Assert.Equal(0, Principale.griglia.Columns.Count)
        Principale.albero.SelectedNode = nodoBollette
        ' Rows keep the order of insertion, and a document without an image shows INSERISCI in
        ' IDIMMAGINE.
        Assert.Equal({"Luce|INSERISCI", "Gas|INSERISCI"}, Griglia.Rows.Cast(Of DataRow).Select(Function(r) r("Oggetto") & "|" & r("IDIMMAGINE")))
        Assert.Equal("C", Principale.griglia.Tag)
        Assert.IsType(Of DataGridViewButtonColumn)(Principale.griglia.Columns(9))
        File.WriteAllBytes(Cartella & "/bolletta.pdf", {1, 2, 3})
        ' Stores the bytes of bolletta.pdf in database Casa for document ID "2", which is Gas, the
        ' second document created.
        Call New zalmeVik.scanToImage(IntPtr.Zero).fromImg2DB(Cartella & "/bolletta.pdf", "Casa", "2")
        Premi(Principale, "btnRefreshGriglia")
        Assert.Equal({"Luce|INSERISCI", "Gas|VISUALIZZA"}, Griglia.Rows.Cast(Of DataRow).Select(Function(r) r("Oggetto") & "|" & r("IDIMMAGINE")))
        ' The Immagini row holds exactly the three bytes that were written.
        Assert.Equal({1, 2, 3}, CType(Sql("Casa", "SELECT Immagine FROM Immagini WHERE IDDocumento = 2").Rows(0)(0), Byte()))
    End Sub

    <Fact>
    Public Sub EliminaIlDocumentoSelezionatoConLaSuaImmagine()
        If Not InProcesso() Then Exit Sub
        Avvia("Casa")
        Dim nodoBollette As TreeNode = NuovaCartella("Casa", "Bollette")
        NuovoDocumento(nodoBollette, "Luce")
        NuovoDocumento(nodoBollette, "Gas")
        File.WriteAllBytes(Cartella & "/bolletta.pdf", {1, 2, 3})
        ' The image goes to document 1, Luce, which is the one deleted next.
        Call New zalmeVik.scanToImage(IntPtr.Zero).fromImg2DB(Cartella & "/bolletta.pdf", "Casa", "1")
        Principale.albero.SelectedNode = nodoBollette
        ' Row 0 is Luce, the first document inserted.
        Principale.griglia.Rows(0).Selected = True
        Premi(Principale, "btnTogDoc", DialogResult.Yes)
        Assert.Equal({"Gas"}, Griglia.Rows.Cast(Of DataRow).Select(Function(r) r("Oggetto")))
        ' Deleting the document also removes its image row.
        Assert.Equal(0, Sql("Casa", "SELECT * FROM Immagini").Rows.Count)
        Assert.Equal({"Gas"}, Sql("Casa", "SELECT Oggetto FROM Documenti").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
    End Sub

    <Fact>
    Public Sub TrascinaUnDocumentoInUnaCartellaDiUnAltroDatabaseConLaSuaImmagine()
        If Not InProcesso() Then Exit Sub
        Avvia("Casa", "Ufficio")
        Dim nodoBollette As TreeNode = NuovaCartella("Casa", "Bollette")
        Dim nodoArchivio As TreeNode = NuovaCartella("Ufficio", "Archivio")
        ' Contratto is created first, so in Ufficio it takes IDRec 1 and the moved document has to
        ' take 2.
        NuovoDocumento(nodoArchivio, "Contratto")
        NuovoDocumento(nodoBollette, "Luce")
        NuovoDocumento(nodoBollette, "Gas")
        File.WriteAllBytes(Cartella & "/bolletta.pdf", {7, 8, 9})
        ' The image is attached to ID 2 in Casa, which is Gas.
        Call New zalmeVik.scanToImage(IntPtr.Zero).fromImg2DB(Cartella & "/bolletta.pdf", "Casa", "2")
        Principale.albero.SelectedNode = nodoBollette
        ' Drags grid row 1, Gas, onto the Archivio folder of the other database.
        Trascina(1, nodoArchivio)
        ' The confirmation names the target as database "==>" folder.
        Assert.Equal("Confermi lo spostamento in Ufficio ==> Archivio ?", Messaggi.Last)
        Assert.Equal({"Luce"}, Griglia.Rows.Cast(Of DataRow).Select(Function(r) r("Oggetto")))
        Assert.Equal({"Luce"}, Sql("Casa", "SELECT Oggetto FROM Documenti").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
        Assert.Equal(0, Sql("Casa", "SELECT * FROM Immagini").Rows.Count)
        Dim spostato As DataRow = Sql("Ufficio", "SELECT d.IDRec, d.IDCartella, i.Immagine FROM Documenti d JOIN Immagini i ON i.IDDocumento = d.IDRec WHERE d.Oggetto = 'Gas'").Rows(0)
        ' In Ufficio, Gas gets IDRec 2 (after Contratto) and IDCartella 1 (Archivio). The values
        ' are Long because SQLite returns integers as Int64.
        Assert.Equal({2L, 1L}, {spostato(0), spostato(1)})
        ' The image follows the document under its new ID with the same bytes, and Casa keeps no
        ' image row.
        Assert.Equal({7, 8, 9}, CType(spostato(2), Byte()))
    End Sub

    <Fact>
    Public Sub TrascinaUnDocumentoInUnAltraCartellaDelloStessoDatabase()
        If Not InProcesso() Then Exit Sub
        Avvia("Casa")
        Dim nodoBollette As TreeNode = NuovaCartella("Casa", "Bollette")
        Dim nodoTasse As TreeNode = NuovaCartella("Casa", "Tasse")
        NuovoDocumento(nodoBollette, "Luce")
        Principale.albero.SelectedNode = nodoBollette
        Trascina(0, nodoTasse)
        ' The moved document leaves the grid of Bollette.
        Assert.Equal(0, Griglia.Rows.Count)
        ' Luce ends with IDRec 2 instead of its original 1, so even within one database the move
        ' creates a new row; IDCartella 2 is Tasse.
        Assert.Equal({"2|2|Luce"}, Sql("Casa", "SELECT IDRec, IDCartella, Oggetto FROM Documenti").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1) & "|" & r(2)))
    End Sub

    ''' <summary>
    ''' Runs only in the DEMO case. With two databases already present, adding a third opens
    ''' frmDemo, which writes DEMO to standard output and is closed with OK.
    ''' </summary>
    <Fact>
    Public Sub LEdizioneDemoSiChiudeAlTerzoDatabase()
        If Not InProcesso("DEMO") Then Exit Sub
        Avvia("Casa", "Ufficio")
        Premi(Principale, "btnAggDB", Sub(f As zalmeVik.frmDemo)
                                           Console.WriteLine("DEMO")
                                           f.DialogResult = DialogResult.OK
                                       End Sub)
        ' This line is reached only if the program is still running after the demo form closes,
        ' which makes the test fail.
        Throw New Exception("il programma non è terminato")
    End Sub

    ''' <summary>
    ''' Three documents are allowed; the fourth opens frmDemo instead of the document form, and the
    ''' program must end before the Throw.
    ''' </summary>
    <Fact>
    Public Sub LEdizioneDemoSiChiudeAlQuartoDocumentoDellaCartella()
        If Not InProcesso("DEMO") Then Exit Sub
        Avvia("Casa")
        Dim nodoBollette As TreeNode = NuovaCartella("Casa", "Bollette")
        For Each strOggetto As String In {"Luce", "Gas", "Acqua"}
            NuovoDocumento(nodoBollette, strOggetto)
        Next
        Premi(Principale, "btnAggDoc", Sub(f As zalmeVik.frmDemo)
                                            Console.WriteLine("DEMO")
                                            f.DialogResult = DialogResult.OK
                                        End Sub)
        Throw New Exception("il programma non è terminato")
    End Sub
End Class
