''' <summary>
''' Repair and compaction of the databases.
''' </summary>
Public Class RiparaTest
    <Fact>
    Public Sub LaRiparazioneCompattaOgniDatabaseETieneTutteLeRighe()
        If Not InProcesso() Then Exit Sub
        Avvia("Casa", "Ufficio")
        Dim nodoBollette As TreeNode = NuovaCartella("Casa", "Bollette")
        NuovaCartella("Ufficio", "Contratti")
        NuovoDocumento(nodoBollette, "Luce")
        NuovoDocumento(nodoBollette, "Gas")
        NuovoDocumento(nodoBollette, "Acqua")
        ' Dim byt(300000) holds 300001 zero bytes, so dropping this image must free more than the
        ' 250000 bytes checked below.
        Dim byt(300000) As Byte
        File.WriteAllBytes(Cartella & "/grande.pdf", byt)
        ' Stored as the image of document 1 (Luce), which is the row deleted before the repair.
        Call New zalmeVik.scanToImage(IntPtr.Zero).fromImg2DB(Cartella & "/grande.pdf", "Casa", "1")
        File.WriteAllBytes(Cartella & "/piccolo.pdf", {4, 5, 6})
        ' The image of document 3 (Acqua) must come through the repair byte for byte.
        Call New zalmeVik.scanToImage(IntPtr.Zero).fromImg2DB(Cartella & "/piccolo.pdf", "Casa", "3")
        Principale.albero.SelectedNode = nodoBollette
        Principale.griglia.Rows(0).Selected = True
        ' Grid row 0 is Luce, and Yes answers the delete confirmation.
        Premi(Principale, "btnTogDoc", DialogResult.Yes)
        ' Measured after the delete, so the removed row's space is still counted in the file until
        ' the repair.
        Dim lngPrima As Long = New FileInfo(Cartella & "/DB/Casa.dod").Length

        ' Yes confirms the repair and OK dismisses the result message.
        Premi(Principale, "btnRipara", DialogResult.Yes, DialogResult.OK)

        Assert.Equal("Operazione di riparazione eseguita con successo!", Messaggi.Last)
        ' The file shrinking by over 250000 bytes shows that the deleted image's space was
        ' reclaimed.
        Assert.True(New FileInfo(Cartella & "/DB/Casa.dod").Length < lngPrima - 250000)
        Assert.Equal({"Gas", "Acqua"}, Sql("Casa", "SELECT Oggetto FROM Documenti ORDER BY IDRec").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
        Assert.Equal({4, 5, 6}, CType(Sql("Casa", "SELECT Immagine FROM Immagini WHERE IDDocumento = 3").Rows(0)(0), Byte()))
        Assert.Equal({"Contratti"}, Sql("Ufficio", "SELECT NomeCartella FROM Cartelle").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
        Assert.Equal({"Casa", "Ufficio"}, Principale.albero.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).OrderBy(Function(t) t))
        Assert.Equal({"Bollette"}, Nodo("Casa").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Assert.Empty(Directory.GetFiles(Cartella & "/DB", "*.tmp"))
        NuovoDocumento(Nodo("Casa", "Bollette"), "Telefono")
        ' Keys were 1 to 3 before, so 4 shows that numbering goes on after the highest key and
        ' does not refill the deleted 1.
        Assert.Equal(4L, Sql("Casa", "SELECT IDRec FROM Documenti WHERE Oggetto = 'Telefono'").Rows(0)(0))
    End Sub
End Class
