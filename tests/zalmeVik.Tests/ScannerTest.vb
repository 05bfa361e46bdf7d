Imports System.Runtime.InteropServices

''' <summary>
''' Scanning through TWAIN and the scanner stand-in, and DIBs into images.
''' </summary>
Public Class ScannerTest
    ''' <summary>
    ''' A BMP file's bytes, bottom-up: 24 bits a pixel, or 1 with black and white in its table;
    ''' colore gives the colour of each pixel, counted from the top left.
    ''' </summary>
    Private Function Bmp(ByVal intBit As Integer, ByVal intLargo As Integer, ByVal intAlto As Integer, ByVal colore As Func(Of Integer, Integer, Color)) As Byte()
        ' Row length rounded up to whole 4-byte words. With 24 bits and 3 pixels, (72+31)\32*4 =
        ' 12. With 1 bit and 10 pixels, (10+31)\32*4 = 4.
        Dim intRiga As Integer = ((intLargo * intBit + 31) \ 32) * 4
        ' A 1-bit image gets a two-entry palette of 4 bytes each. A 24-bit image has none.
        Dim intTavola As Integer = If(intBit = 1, 8, 0)
        ' The size is the 14-byte file header plus the 40-byte info header, the palette and all
        ' rows. The bound is the length minus one.
        Dim dati(14 + 40 + intTavola + intRiga * intAlto - 1) As Byte
        Dim scrivi As Action(Of Integer, Integer) = Sub(intPos, intValore) BitConverter.GetBytes(intValore).CopyTo(dati, intPos)
        dati(0) = AscW("B"c)
        dati(1) = AscW("M"c)
        scrivi(2, dati.Length)
        ' Offset of the pixel data. The info header size, width and height follow.
        scrivi(10, 14 + 40 + intTavola)
        scrivi(14, 40)
        scrivi(18, intLargo)
        scrivi(22, intAlto)
        ' Planes at offset 26 and bit count at 28. Compression and the remaining fields stay zero.
        dati(26) = 1
        dati(28) = CByte(intBit)
        ' Palette entry 0 stays zero, which is black, and entry 1, at offset 58, is white.
        If intBit = 1 Then scrivi(14 + 40 + 4, &HFFFFFF)
        For y As Integer = 0 To intAlto - 1
            ' Rows are bottom-up, so the top row is stored last. For 3x2 at 24 bits, y=0 starts at
            ' 54+12=66 and y=1 at 54.
            Dim intInizio As Integer = 14 + 40 + intTavola + (intAlto - 1 - y) * intRiga
            For x As Integer = 0 To intLargo - 1
                Dim c As Color = colore(x, y)
                If intBit = 24 Then
                    ' Pixels at 24 bits are stored in blue, green, red order.
                    dati(intInizio + x * 3) = c.B
                    dati(intInizio + x * 3 + 1) = c.G
                    dati(intInizio + x * 3 + 2) = c.R
                ElseIf c.R > 127 Then
                    ' At 1 bit the leftmost pixel is the high bit, and a set bit selects white.
                    ' For x=9 that is byte 1 with mask &H80>>1 = &H40.
                    dati(intInizio + x \ 8) = dati(intInizio + x \ 8) Or CByte(&H80 >> (x Mod 8))
                End If
            Next
        Next
        Return dati
    End Function

    ''' <summary>
    ''' The DIB of a BMP as a scanner hands it over: the file without its header, in memory that
    ''' GlobalFree releases.
    ''' </summary>
    Private Function Dib(ByVal bmp() As Byte) As IntPtr
        ' Drops the 14-byte file header, leaving the info header, palette and pixels. The memory
        ' is not released here.
        Dim ptr As IntPtr = Marshal.AllocHGlobal(bmp.Length - 14)
        Marshal.Copy(bmp, 14, ptr, bmp.Length - 14)
        Return ptr
    End Function

    <Fact>
    Public Sub UnDibDiventaUnImmagineDritta()
        If Not InProcesso() Then Exit Sub
        ' Distinct corners (red top left, blue bottom right) show whether the image came out
        ' flipped on either axis.
        Dim colore As Func(Of Integer, Integer, Color) = Function(x, y) If(y = 0, If(x = 0, Color.Red, Color.White), If(x = 2, Color.Blue, Color.Black))
        Dim immagine As Bitmap = CType(New zalmeVik.scanToImage(IntPtr.Zero).ImgToBitmap(Dib(Bmp(24, 3, 2, colore))), Bitmap)
        Assert.Equal(New Size(3, 2), immagine.Size)
        Assert.Equal({Color.Red.ToArgb, Color.White.ToArgb, Color.Black.ToArgb, Color.Blue.ToArgb},
                     {immagine.GetPixel(0, 0).ToArgb, immagine.GetPixel(1, 0).ToArgb, immagine.GetPixel(0, 1).ToArgb, immagine.GetPixel(2, 1).ToArgb})

        ' Only (9,0) is white, in the second byte of the top row, which checks both bit order and
        ' row order.
        Dim bianco As Func(Of Integer, Integer, Color) = Function(x, y) If(x = 9 And y = 0, Color.White, Color.Black)
        immagine = CType(New zalmeVik.scanToImage(IntPtr.Zero).ImgToBitmap(Dib(Bmp(1, 10, 3, bianco))), Bitmap)
        Assert.Equal(New Size(10, 3), immagine.Size)
        Assert.Equal({Color.White.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb},
                     {immagine.GetPixel(9, 0).ToArgb, immagine.GetPixel(8, 0).ToArgb, immagine.GetPixel(9, 2).ToArgb})
    End Sub

    ''' <summary>
    ''' Scans the pages of the folder with the option given, as the user does, and waits until the
    ''' window has stored them.
    ''' </summary>
    Private Sub Scansiona(ByVal finestra As zalmeVik.winScan, ByVal opzione As RadioButton, ParamArray pagine()() As Byte)
        Dim strCartella As String = Cartella & "/scanner"
        If Directory.Exists(strCartella) Then Directory.Delete(strCartella, True)
        Directory.CreateDirectory(strCartella)
        For i As Integer = 0 To pagine.Length - 1
            File.WriteAllBytes(strCartella & "/pagina" & i & ".bmp", pagine(i))
        Next
        Environment.SetEnvironmentVariable("TWAIN_PAGES", strCartella)
        finestra.optDaScanner.Checked = True
        opzione.Checked = True
        Premi(finestra, "btnSetScanner")
        Premi(finestra, "btnAcquisisci")
        ' The window stays disabled while it stores the scan, so messages are pumped until it is
        ' enabled again, giving up after 30 seconds.
        Dim fine As Date = Now.AddSeconds(30)
        While Not finestra.Enabled And Now < fine
            finestra.Invalidate()
            Application.DoEvents()
        End While
        Assert.True(finestra.Enabled, "la scansione non è terminata")
    End Sub

    Private Function NumeroPagine(ByVal strDB As String, ByVal lngDocumento As Long) As Integer
        ' Writes the stored blob to disk and counts its pages with qpdf --show-npages. This needs
        ' qpdf on the path and an image row for the document.
        File.WriteAllBytes(Cartella & "/memorizzato.pdf", CType(Sql(strDB, "SELECT Immagine FROM Immagini WHERE IDDocumento = " & lngDocumento).Rows(0)(0), Byte()))
        Dim psi As New ProcessStartInfo("qpdf", "--show-npages """ & Cartella & "/memorizzato.pdf""")
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        Using p As Process = Process.Start(psi)
            Return CInt(p.StandardOutput.ReadToEnd().Trim)
        End Using
    End Function

    <Fact>
    Public Sub LePagineScansionateDiventanoIlDocumentoOSiAccodano()
        If Not InProcesso() Then Exit Sub
        Dim finestra As zalmeVik.winScan = ApriNuovoDocumento()
        ' Diagonal black and white stripes, 10 pixels wide.
        Dim grigio As Func(Of Integer, Integer, Color) = Function(x, y) If((x + y) Mod 20 < 10, Color.Black, Color.White)
        ' One 24-bit page and one 1-bit page appended to a new document give a stored PDF of 2
        ' pages.
        Scansiona(finestra, finestra.optAccoda, Bmp(24, 200, 280, grigio), Bmp(1, 200, 280, grigio))
        Assert.Equal(2, NumeroPagine("Casa", 1))
        Assert.Equal(2, finestra.pdfViewer.NumberOfPages)
        Scansiona(finestra, finestra.optAccoda, Bmp(1, 200, 280, grigio))
        Assert.Equal(3, NumeroPagine("Casa", 1))
        Assert.Equal(3, finestra.pdfViewer.NumberOfPages)
    End Sub

    <Fact>
    Public Sub UnaScansioneAnnullataRimetteIlDocumentoEQuellaDopoSiAccoda()
        If Not InProcesso() Then Exit Sub
        Dim finestra As zalmeVik.winScan = ApriNuovoDocumento()
        Premi(finestra, "btnAcquisisci", CreaPdf("a", "A1", "A2"))
        ' With no pages the scan ends empty, and the loaded document must stay as it was: still
        ' shown, and TEMPIMG.PDF still with pages A1 and A2.
        Scansiona(finestra, finestra.optAccoda)
        Assert.NotEqual("", finestra.pdfViewer.PdfFileName)
        Assert.Equal({"A1", "A2"}, Pagine(Cartella & "/TEMPIMG.PDF"))
        Scansiona(finestra, finestra.optAccoda, Bmp(1, 100, 140, Function(x, y) Color.Black))
        Assert.Equal(3, NumeroPagine("Casa", 1))
        Assert.Equal(3, finestra.pdfViewer.NumberOfPages)
        ' Moves the viewer to page 2. Rescanning then replaces that page, so the count stays 3 and
        ' only A1 is left of the original text.
        Premi(finestra.pdfViewer, "btnSuccessiva")
        Scansiona(finestra, finestra.optRiacquisisci, Bmp(1, 100, 140, Function(x, y) Color.Black))
        Assert.Equal(3, NumeroPagine("Casa", 1))
        Assert.Equal({"A1"}, PagineMemorizzate("Casa", 1))
        ' Without the scanner folder a new acquisition, confirmed with Yes, gets no pages, and the
        ' window ends enabled with no file in the viewer.
        Directory.Delete(Cartella & "/scanner", True)
        finestra.optNuovo.Checked = True
        Premi(finestra, "btnAcquisisci", DialogResult.Yes)
        Assert.True(finestra.Enabled)
        Assert.Equal("", finestra.pdfViewer.PdfFileName)
    End Sub
End Class
