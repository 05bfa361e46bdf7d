''' <summary>
''' The document window with PDF files: viewer, add pages, delete a page, export.
''' </summary>
Public Class FinestraDocumentoTest
    ''' <summary>
    ''' Pages read from a PDF file are stored for document 1 of Casa and are shown again when the
    ''' document is reopened.
    ''' </summary>
    <Fact>
    Public Sub UnNuovoPdfDaFileEMemorizzatoEMostratoAncheRiaprendo()
        If Not InProcesso() Then Exit Sub
        Dim finestra As zalmeVik.winScan = ApriNuovoDocumento()
        Assert.True(finestra.Visible)
        ' The main window stays hidden while the document window is open, and returns when it is
        ' closed.
        Assert.False(Principale.Visible)
        Assert.True(finestra.pdfViewer.PdfFileName = "")
        Premi(finestra, "btnAcquisisci", CreaPdf("a", "A1", "A2", "A3"))
        Assert.Equal({"A1", "A2", "A3"}, PagineMemorizzate("Casa", 1))
        ' After loading, the viewer shows all 3 pages and starts on page 1.
        Assert.Equal({3, 1}, {finestra.pdfViewer.NumberOfPages, finestra.pdfViewer.CurrentPage})
        Premi(finestra.pdfViewer, "btnSuccessiva")
        Assert.Equal(2, finestra.pdfViewer.CurrentPage)
        Premi(finestra, "btnExit")
        Assert.True(Principale.Visible)
        Assert.Equal("VISUALIZZA", Griglia.Rows(0)("IDIMMAGINE"))
        ' TEMPIMG.PDF is deleted, so finding the three pages in it after reopening proves it was
        ' rewritten from the stored image.
        File.Delete(Cartella & "/TEMPIMG.PDF")
        finestra = ApriDocumento(0)
        Assert.Equal({3, 1}, {finestra.pdfViewer.NumberOfPages, finestra.pdfViewer.CurrentPage})
        Assert.Equal({"A1", "A2", "A3"}, Pagine(Cartella & "/TEMPIMG.PDF"))
    End Sub

    <Fact>
    Public Sub AccodaMetteLePagineInFondoInserisciPrimaDellaPaginaMostrata()
        If Not InProcesso() Then Exit Sub
        Dim finestra As zalmeVik.winScan = ApriNuovoDocumento()
        ' Accoda appends the new pages after the existing ones.
        finestra.optAccoda.Checked = True
        Premi(finestra, "btnAcquisisci", CreaPdf("a", "A1", "A2", "A3"))
        Premi(finestra, "btnAcquisisci", CreaPdf("b", "B1", "B2"))
        Assert.Equal({"A1", "A2", "A3", "B1", "B2"}, PagineMemorizzate("Casa", 1))
        Premi(finestra.pdfViewer, "btnSuccessiva")
        ' Inserisci places the new pages before the page being shown: with page 2 (A2) shown, C1
        ' lands between A1 and A2.
        finestra.optInserisci.Checked = True
        Premi(finestra, "btnAcquisisci", CreaPdf("c", "C1"))
        Assert.Equal({"A1", "C1", "A2", "A3", "B1", "B2"}, PagineMemorizzate("Casa", 1))
        Assert.Equal(6, finestra.pdfViewer.NumberOfPages)
        finestra.optNuovo.Checked = True
        ' Nuovo replaces every page, after a Yes confirmation.
        Premi(finestra, "btnAcquisisci", DialogResult.Yes, CreaPdf("d", "D1"))
        Assert.Equal({"D1"}, PagineMemorizzate("Casa", 1))
    End Sub

    <Fact>
    Public Sub EliminaLaPaginaMostrataEConLUltimaLImmagine()
        If Not InProcesso() Then Exit Sub
        Dim finestra As zalmeVik.winScan = ApriNuovoDocumento()
        ' With nothing loaded, the delete shows "Niente da eliminare!", answered with OK.
        Premi(finestra, "btnEliminaPagina", DialogResult.OK)
        Premi(finestra, "btnAcquisisci", CreaPdf("a", "A1", "A2", "A3"))
        Premi(finestra.pdfViewer, "btnUltima")
        ' Deletes page 3, the page shown after btnUltima, as the message "N° 3" confirms.
        Premi(finestra, "btnEliminaPagina", DialogResult.Yes)
        Assert.Equal({"A1", "A2"}, PagineMemorizzate("Casa", 1))
        ' The viewer is back on page 1 after the deletion, so A1 is removed next.
        Premi(finestra, "btnEliminaPagina", DialogResult.Yes)
        Assert.Equal({"A2"}, PagineMemorizzate("Casa", 1))
        Assert.Equal({"Niente da eliminare!", "Confermi l'elinamzione della pagina N° 3 dal documento?", "Confermi l'elinamzione della pagina N° 1 dal documento?"}, Messaggi)
        ' Removing the only page left removes the stored image, and the grid shows INSERISCI
        ' again.
        Premi(finestra, "btnEliminaPagina", DialogResult.Yes)
        Assert.Empty(PagineMemorizzate("Casa", 1))
        Premi(finestra, "btnExit")
        Assert.Equal("INSERISCI", Griglia.Rows(0)("IDIMMAGINE"))
    End Sub

    <Fact>
    Public Sub EsportaIlPdfNelFileScelto()
        If Not InProcesso() Then Exit Sub
        Dim finestra As zalmeVik.winScan = ApriNuovoDocumento()
        ' With nothing loaded, the export shows "Niente da esportare!".
        Premi(finestra, "btnPdf", DialogResult.OK)
        Assert.Equal({"Niente da esportare!"}, Messaggi)
        Premi(finestra, "btnAcquisisci", CreaPdf("a", "A1", "A2"))
        If File.Exists(Cartella & "/esportato.pdf") Then File.Delete(Cartella & "/esportato.pdf")
        ' The path is given as the save-dialog answer, and the exported file holds the pages A1
        ' and A2.
        Premi(finestra, "btnPdf", Cartella & "/esportato.pdf")
        Assert.Equal({"A1", "A2"}, Pagine(Cartella & "/esportato.pdf"))
        File.WriteAllBytes(Cartella & "/esportato.pdf", {1, 2, 3})
        ' The file now exists, so one more OK is needed; afterwards it holds exactly the stored
        ' bytes.
        Premi(finestra, "btnPdf", Cartella & "/esportato.pdf", DialogResult.OK)
        Assert.Equal(CType(Sql("Casa", "SELECT Immagine FROM Immagini").Rows(0)(0), Byte()), File.ReadAllBytes(Cartella & "/esportato.pdf"))
        File.Delete(Cartella & "/esportato.pdf")
        ' Cancelling the dialog writes no file.
        Premi(finestra, "btnPdf", DialogResult.Cancel)
        Assert.False(File.Exists(Cartella & "/esportato.pdf"))
    End Sub
End Class
