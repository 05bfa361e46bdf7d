''' <summary>
''' Shows a PDF page by page. LoadFile has Ghostscript (StartupPath\gswin32c.exe, the program
''' modTif2Pdf calls too) draw every page into the TEMPVIEW folder; the user turns the pages with
''' the buttons. CloseFile keeps NumberOfPages and CurrentPage of the file it closed.
''' </summary>
Public Class UserControlPDFViewer
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Non-empty while a file is open. CurrentPage tests it to decide whether to clamp the page and
    ''' draw it.
    ''' </summary>
    Private strPdfFileName As String = ""
    Private strFileName As String = ""
    Private intCurrentPage As Integer = 0
    Private intNumberOfPages As Integer = 0
    ''' <summary>
    ''' 0 fits the page to the width; any other value is a percent.
    ''' </summary>
    Private intCurrentZoom As Integer = 0
    Private pannelloPagina As New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True, .BackColor = Color.Gray}
    Private immaginePagina As New PictureBox With {.SizeMode = PictureBoxSizeMode.Zoom, .BackColor = Color.White, .Visible = False}
    Private pannelloComandi As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 30}
    Private WithEvents btnPrima As New Button With {.Text = "|<", .Width = 35}
    Private WithEvents btnPrecedente As New Button With {.Text = "<", .Width = 35}
    Private WithEvents btnSuccessiva As New Button With {.Text = ">", .Width = 35}
    Private WithEvents btnUltima As New Button With {.Text = ">|", .Width = 35}
    Private WithEvents btnZoomPiu As New Button With {.Text = "+", .Width = 35}
    Private WithEvents btnZoomMeno As New Button With {.Text = "-", .Width = 35}
    Private lblPagina As New Label With {.AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}

    Public Sub New()
        pannelloComandi.Controls.AddRange(New Control() {btnPrima, btnPrecedente, lblPagina, btnSuccessiva, btnUltima, btnZoomMeno, btnZoomPiu})
        pannelloPagina.Controls.Add(immaginePagina)
        ' The Fill panel is added before the Top strip because docking lays out controls from the
        ' back of the z-order. The strip takes its 30 pixels first, and the page panel fills what
        ' is left instead of lying under it.
        Me.Controls.Add(pannelloPagina)
        Me.Controls.Add(pannelloComandi)
    End Sub

    Public Property PdfFileName() As String
        Get
            Return strPdfFileName
        End Get
        Set(ByVal Value As String)
            strPdfFileName = Value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return strFileName
        End Get
        Set(ByVal Value As String)
            strFileName = Value
        End Set
    End Property

    Public Property NumberOfPages() As Integer
        Get
            Return intNumberOfPages
        End Get
        Set(ByVal Value As Integer)
            intNumberOfPages = Value
        End Set
    End Property

    ''' <summary>
    ''' 1-based while a file is open; a page outside the file is brought to the nearest one.
    ''' </summary>
    Public Property CurrentPage() As Integer
        Get
            Return intCurrentPage
        End Get
        Set(ByVal Value As Integer)
            intCurrentPage = Value
            If strPdfFileName <> "" Then
                ' Clamps the value into 1..NumberOfPages: with 5 pages, 7 gives 5 and 0 gives 1.
                ' With 0 pages the result is still 1, no p1.png is found, and the label reads
                ' "Pagina 1 di 0". With no file open the value is stored unchecked.
                intCurrentPage = Math.Max(1, Math.Min(Value, intNumberOfPages))
                mostraPagina()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Percent of the page's drawn size; 0 fits the page to the width of the control.
    ''' </summary>
    Public Property CurrentZoom() As Integer
        Get
            Return intCurrentZoom
        End Get
        Set(ByVal Value As Integer)
            ' Negative values become 0, the fit-to-width mode.
            intCurrentZoom = Math.Max(0, Value)
            adattaPagina()
        End Set
    End Property

    Private ReadOnly Property cartellaPagine() As String
        Get
            Return Application.StartupPath & "\TEMPVIEW"
        End Get
    End Property

    Public Sub LoadFile(ByVal strFile As String)
        Dim objProc As New System.Diagnostics.Process
        ' Emptying the folder first keeps the pages of the previous file out of the count below.
        If IO.Directory.Exists(cartellaPagine) Then IO.Directory.Delete(cartellaPagine, True)
        IO.Directory.CreateDirectory(cartellaPagine)
        objProc.StartInfo.FileName = Application.StartupPath & "\gswin32c.exe"
        ' png16m at 96 dpi writes one PNG per page, numbered from 1 by %d (p1.png, p2.png, …),
        ' which are the names mostraPagina builds. Both paths are quoted so that spaces survive.
        objProc.StartInfo.Arguments = "-dNOPAUSE -dBATCH -dSAFER -sDEVICE=png16m -r96 -sOutputFile=""" & cartellaPagine & "\p%d.png"" """ & strFile & """"
        objProc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        objProc.Start()
        ' Blocks until Ghostscript ends. If no PNG was written, NumberOfPages becomes 0.
        objProc.WaitForExit()
        objProc.Dispose()
        intNumberOfPages = IO.Directory.GetFiles(cartellaPagine, "p*.png").Length
        strFileName = strFile
        strPdfFileName = strFile
        ' Setting the property rather than the field clamps the page and draws it.
        CurrentPage = 1
    End Sub

    Public Sub CloseFile()
        strPdfFileName = ""
        ' Disposes the image but leaves the PNG files, the page count and the current page in
        ' place.
        If immaginePagina.Image IsNot Nothing Then immaginePagina.Image.Dispose()
        immaginePagina.Image = Nothing
        immaginePagina.Visible = False
        lblPagina.Text = ""
    End Sub

    Private Sub mostraPagina()
        Dim strPagina As String = cartellaPagine & "\p" & intCurrentPage & ".png"
        If immaginePagina.Image IsNot Nothing Then immaginePagina.Image.Dispose()
        immaginePagina.Image = Nothing
        If IO.File.Exists(strPagina) Then
            ' The bytes are read into memory so the image does not hold the PNG file open, which
            ' lets the next LoadFile delete the folder. The stream is not disposed because the
            ' image keeps reading from it.
            immaginePagina.Image = Image.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(strPagina)))
        End If
        immaginePagina.Visible = immaginePagina.Image IsNot Nothing
        lblPagina.Text = "Pagina " & intCurrentPage & " di " & intNumberOfPages
        adattaPagina()
    End Sub

    Private Sub adattaPagina()
        If immaginePagina.Image Is Nothing Then Exit Sub
        Dim dblScala As Double = intCurrentZoom / 100
        If intCurrentZoom = 0 Then
            ' Fit mode leaves 20 pixels of the panel's width free. On an 816-pixel panel, an
            ' 816-pixel page gets a scale of 796/816, about 0.975. Max(1, …) keeps the scale
            ' positive when the panel is narrower than 21 pixels.
            dblScala = Math.Max(1, pannelloPagina.ClientSize.Width - 20) / immaginePagina.Image.Width
        End If
        immaginePagina.Size = New Size(CInt(immaginePagina.Image.Width * dblScala), CInt(immaginePagina.Image.Height * dblScala))
    End Sub

    Private Sub btnPrima_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrima.Click
        CurrentPage = 1
    End Sub

    Private Sub btnPrecedente_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrecedente.Click
        CurrentPage = intCurrentPage - 1
    End Sub

    Private Sub btnSuccessiva_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSuccessiva.Click
        CurrentPage = intCurrentPage + 1
    End Sub

    Private Sub btnUltima_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUltima.Click
        CurrentPage = intNumberOfPages
    End Sub

    Private Sub btnZoomPiu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnZoomPiu.Click
        ' From fit mode both buttons start at 100, so + gives 125 and − gives 75. − never goes
        ' below 25.
        CurrentZoom = If(intCurrentZoom = 0, 100, intCurrentZoom) + 25
    End Sub

    Private Sub btnZoomMeno_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnZoomMeno.Click
        CurrentZoom = Math.Max(25, If(intCurrentZoom = 0, 100, intCurrentZoom) - 25)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        ' Only fit mode depends on the panel's width, but every resize recomputes the size.
        adattaPagina()
    End Sub
End Class
