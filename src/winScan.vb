' Shows one record's document as a PDF and lets the user add pages from a TWAIN scanner or a
' chosen PDF, remove pages, export or mail it, and store it as a blob in the IMMAGINI table. The
' working copy is TEMPIMG.PDF under the startup folder: avvia fills it from the database, the
' buttons rewrite it, and salvaImg writes it back. Pages are merged by writing a list file and
' running an external assembler program. Scans arrive asynchronously: btnAcquisisci_Click moves
' the document to TEMPIMG_ADD.PDF, registers the form as a message filter and calls tw.Acquire.
' PreFilterMessage later turns the transfer into TIFF, hands it to tif2Pdf and merges it according
' to the checked option. The node selected in frmCalveTix.albero chooses the database file for
' every read and write.
Option Explicit On
Option Strict Off

Imports OleDb
Imports System.IO
Imports System.Collections
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports zalmeVik.TwainLib
Imports System.Drawing.Imaging
Imports System.Data
Imports System.Text

Public Class winScan
    Inherits System.Windows.Forms.Form
    Implements IMessageFilter

    ''' <summary>
    ''' While True, btnExit_Click, winScan_FormClosing and btnAcquisisci_Click ask whether to save,
    ''' then reset it to False whatever the answer.
    ''' </summary>
    Dim bolModificata As Boolean = False

    ''' <summary>
    ''' True while this form is registered with Application.AddMessageFilter; the add in
    ''' btnAcquisisci_Click checks it and EndingScan clears it, so the filter is never registered
    ''' twice.
    ''' </summary>
    Dim msgfilter As Boolean

    ''' <summary>
    ''' TWAIN session bound to this form's window handle; each avvia call replaces it with a new
    ''' instance.
    ''' </summary>
    Dim tw As TwainLib.Twain

    ''' <summary>
    ''' Counts completed transfers: one increment per TransferReady, however many pages came in.
    ''' </summary>
    Dim picnumber As Integer = 0

    ''' <summary>
    ''' GDI+ encoder list read once when the form is constructed; GetCodecClsid searches it by file
    ''' extension.
    ''' </summary>
    Private codecs() As ImageCodecInfo = ImageCodecInfo.GetImageEncoders

    ''' <summary>
    ''' 1-based page of the open document before which scanned pages go, taken from the viewer in
    ''' btnAcquisisci_Click when optInserisci or optRiacquisisci is checked.
    ''' </summary>
    Private intNPagForInsert As Integer
    ''' <summary>
    ''' Page count of the document as it stood before the scan; with intNPagForInsert it supplies
    ''' the page ranges for inserisciPdf and eliminaPdf in PreFilterMessage.
    ''' </summary>
    Private intTotPagForInsert As Integer

    ''' <summary>
    ''' Managed copy of the Win32 bitmap info header, filled from unmanaged memory by
    ''' Marshal.PtrToStructure in GetPixelInfo. Layout is sequential, so the field order must match
    ''' the native header; the 9 Integer and 2 Short fields make 40 bytes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=2)> _
    Class BITMAPINFOHEADER
        Public biSize As Integer   'number of bytes in this structure only
        Public biWidth As Integer
        Public biHeight As Integer '+ for bottom to top DIB, - for top to bottom
        Public biPlanes As Short
        ''' <summary>
        ''' Bits per pixel; drives both the row-size and the palette-size arithmetic in
        ''' GetPixelInfo.
        ''' </summary>
        Public biBitCount As Short
        Public biCompression As Integer
        ''' <summary>
        ''' May be 0 in a header from the scanner; GetPixelInfo then computes it.
        ''' </summary>
        Public biSizeImage As Integer
        Public biXPelsPerMeter As Integer
        Public biYPelsPerMeter As Integer
        ''' <summary>
        ''' Palette entry count; GetPixelInfo treats 0 as the full 2^biBitCount palette for 8 bits
        ''' or fewer.
        ''' </summary>
        Public biClrUsed As Integer
        Public biClrImportant As Integer
    End Class

    ''' <summary>
    ''' Last header read by GetPixelInfo, kept at form level together with the rectangle below.
    ''' </summary>
    Dim bmi As BITMAPINFOHEADER
    ''' <summary>
    ''' Image bounds taken from the header in GetPixelInfo.
    ''' </summary>
    Dim bmprect As System.Drawing.Rectangle
    Dim dibhand As IntPtr ' DIB pointer

    Dim strFileName As String
    ''' <summary>
    ''' Backing field for PaginaCorrente: the viewer's 1-based current page captured before a merge,
    ''' or 0 when no document was loaded.
    ''' </summary>
    Dim intPaginaCorrente As Integer

    ''' <summary>
    ''' Win32 GlobalLock: locks a global memory handle and returns a pointer to its first byte.
    ''' </summary>
    Friend Declare Function GlobalLock Lib "kernel32.dll" (ByVal handle As IntPtr) As IntPtr

    ''' <summary>
    ''' GDI+ flat API: builds a bitmap from a header pointer and a separate pixel-data pointer,
    ''' which is the pair GetPixelInfo works out; returns a GDI+ status, 0 meaning success.
    ''' </summary>
    Friend Declare Function GdipCreateBitmapFromGdiDib Lib "gdiplus.dll" (ByVal bminfo As IntPtr, ByVal pixdat As IntPtr, ByRef image As IntPtr) As Integer

    ''' <summary>
    ''' Declared Unicode so the file name is passed as a wide string; clsid picks the encoder, in
    ''' the form GetCodecClsid returns it.
    ''' </summary>
    Friend Declare Unicode Function GdipSaveImageToFile Lib "gdiplus.dll" (ByVal image As IntPtr, ByVal filename As String, <[In]()> ByRef clsid As Guid, ByVal encparams As IntPtr) As Integer

    ''' <summary>
    ''' Releases a native image created through GdipCreateBitmapFromGdiDib.
    ''' </summary>
    Friend Declare Function GdipDisposeImage Lib "gdiplus.dll" (ByVal image As IntPtr) As Integer

    ''' <summary>
    ''' Writes into strFileNameDest every page of strFileNameOrig except the 1-based page
    ''' intNPagina. It lists the kept ranges in listaPDF.lst, runs the external assembler with that
    ''' list as source (-s) and the destination (-d), and blocks until the program exits. Example:
    ''' page 3 of 5 lists 1-2 and 4-5; page 1 of 5 lists 2-5; page 5 of 5 lists 1-4. Callers keep
    ''' intTotPagine above 1; btnEliminaPagina_Click handles a single page by deleting the record.
    ''' </summary>
    Private Sub eliminaPdf(ByVal strFileNameOrig As String, ByVal strFileNameDest As String, ByVal intNPagina As Integer, ByVal intTotPagine As Integer)
        Dim writer As StreamWriter
        Dim proc As System.Diagnostics.Process


        ' All three merge helpers share this list file, so each call recreates it from scratch.
        If System.IO.File.Exists(Application.StartupPath & "\listaPDF.lst") Then
            System.IO.File.Delete(Application.StartupPath & "\listaPDF.lst")
        End If

        writer = System.IO.File.CreateText(Application.StartupPath & "\listaPDF.lst")

        ' The page's position selects the branch, so that no range written is empty or reversed:
        ' first page, a middle page, or the last page.
        If intNPagina = 1 Then
            writer.Write("""" & strFileNameOrig & """ 2-" & intTotPagine & vbLf)
        ElseIf intNPagina <> intTotPagine Then
            writer.Write("""" & strFileNameOrig & """ 1-" & intNPagina - 1 & vbLf)
            writer.Write("""" & strFileNameOrig & """ " & intNPagina + 1 & "-" & intTotPagine & vbLf)
        Else
            writer.Write("""" & strFileNameOrig & """ 1-" & intNPagina - 1 & vbLf)
        End If

        ' The writer is closed before the external program starts, so the list is complete on disk
        ' when it is read.
        writer.Close()

        ' The destination is deleted first, so any file found at that path after the call comes
        ' from this run.
        If System.IO.File.Exists(strFileNameDest) Then
            System.IO.File.Delete(strFileNameDest)
        End If

        proc = New System.Diagnostics.Process()
        proc.StartInfo.FileName = Application.StartupPath & "\mbtpdfasm.exe"
        ' Both paths are wrapped in quotes because the startup folder or the destination may
        ' contain spaces.
        proc.StartInfo.Arguments = "-s""" & Application.StartupPath & "\listaPDF.lst"" " & "-d""" & strFileNameDest & """"


        ' Hidden window: no console appears while pages are merged.
        proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        proc.Start()

        ' waits until process finishes
        proc.WaitForExit()
        proc.Dispose()
    End Sub


    ''' <summary>
    ''' Builds strFileNameDest from strFileNameOrig with every page of strFileNameToAdd placed
    ''' before the 1-based page intNPagina; intNPagine is the page count of strFileNameOrig. It uses
    ''' the same list-file and external-program mechanism as eliminaPdf. Example: intNPagina 3 and
    ''' intNPagine 5 list orig 1-2, add *, orig 3-5; intNPagina 1 lists add * then orig *, so the
    ''' added pages come first.
    ''' </summary>
    Private Sub inserisciPdf(ByVal strFileNameOrig As String, ByVal strFileNameToAdd As String, ByVal strFileNameDest As String, ByVal intNPagina As Integer, ByVal intNPagine As Integer)
        Dim writer As StreamWriter
        Dim proc As System.Diagnostics.Process

        If System.IO.File.Exists(Application.StartupPath & "\listaPDF.lst") Then
            System.IO.File.Delete(Application.StartupPath & "\listaPDF.lst")
        End If

        writer = System.IO.File.CreateText(Application.StartupPath & "\listaPDF.lst")

        ' Page 1 has its own branch because the general 1-(n-1) range would read 1-0.
        If intNPagina = 1 Then
            writer.Write("""" & strFileNameToAdd & """ " & "*" & vbLf)
            writer.Write("""" & strFileNameOrig & """ " & "*" & vbLf)
        Else
            writer.Write("""" & strFileNameOrig & """ 1-" & intNPagina - 1 & vbLf)
            writer.Write("""" & strFileNameToAdd & """ " & "*" & vbLf)
            writer.Write("""" & strFileNameOrig & """ " & intNPagina & "-" & intNPagine & vbLf)
        End If

        writer.Close()


        If System.IO.File.Exists(strFileNameDest) Then
            System.IO.File.Delete(strFileNameDest)
        End If

        proc = New System.Diagnostics.Process()
        proc.StartInfo.FileName = Application.StartupPath & "\mbtpdfasm.exe"
        proc.StartInfo.Arguments = "-s""" & Application.StartupPath & "\listaPDF.lst"" " & "-d""" & strFileNameDest & """"


        proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        proc.Start()

        ' waits until process finishes
        proc.WaitForExit()
        proc.Dispose()
    End Sub

    ''' <summary>
    ''' Builds strFileNameDest as all pages of strFileNameOrig followed by all pages of
    ''' strFileNameToAdd. Each whole file is listed with *, so no page counts are needed.
    ''' </summary>
    Private Sub accodaPdf(ByVal strFileNameOrig As String, ByVal strFileNameToAdd As String, ByVal strFileNameDest As String)
        Dim writer As StreamWriter
        Dim proc As System.Diagnostics.Process


        If System.IO.File.Exists(Application.StartupPath & "\listaPDF.lst") Then
            System.IO.File.Delete(Application.StartupPath & "\listaPDF.lst")
        End If

        writer = System.IO.File.CreateText(Application.StartupPath & "\listaPDF.lst")

        writer.Write("""" & strFileNameOrig & """ " & "*" & vbLf)
        writer.Write("""" & strFileNameToAdd & """ " & "*" & vbLf)

        writer.Close()


        If System.IO.File.Exists(strFileNameDest) Then
            System.IO.File.Delete(strFileNameDest)
        End If

        proc = New System.Diagnostics.Process()
        proc.StartInfo.FileName = Application.StartupPath & "\mbtpdfasm.exe"
        proc.StartInfo.Arguments = "-s""" & Application.StartupPath & "\listaPDF.lst"" " & "-d""" & strFileNameDest & """"


        proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        proc.Start()

        ' waits until process finishes
        proc.WaitForExit()
        proc.Dispose()
    End Sub

    ''' <summary>
    ''' Replaces the record's stored document with the current bytes of TEMPIMG.PDF. It deletes
    ''' every IMMAGINI row whose IDDOCUMENTO matches lblIdRec.Text, then inserts one new row holding
    ''' the whole file. With no TEMPIMG.PDF it leaves the database untouched, so a caller that
    ''' empties the document deletes the rows itself, as btnEliminaPagina_Click does.
    ''' </summary>
    Public Sub salvaImg()
        Dim objAdo As OleDbDataAdapter
        Dim objReader As FileStream
        Dim ocbCommand As OleDb.OleDbCommandBuilder
        Dim objComn As OleDbCommand
        Dim objConn As OleDbConnection

        Dim objDS As DataSet
        Dim byt() As Byte
        Dim dr As DataRow
        Dim strSqlTxt As String
        Dim nodoGriglia As TreeNode
        Dim nodoPadreGriglia As TreeNode

        If System.IO.File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
            objConn = New OleDbConnection
            objComn = New OleDbCommand
            ' The database file is DB\<parent node text>.dod under the startup folder, so a node
            ' with a parent must be selected in frmCalveTix.albero. A selected node with no parent
            ' makes the connection string line throw NullReferenceException.
            nodoGriglia = frmCalveTix.albero.SelectedNode
            nodoPadreGriglia = nodoGriglia.Parent

            objConn.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source = " & Application.StartupPath & "\DB\" & nodoPadreGriglia.Text & ".dod"
            objConn.Open()

            ' Deleting first keeps a single row per document, since the adapter below only adds
            ' rows.
            objComn.CommandText = "DELETE FROM IMMAGINI WHERE IDDOCUMENTO=?"
            objComn.Parameters.AddWithValue("?", lblIdRec.Text)
            objComn.Connection = objConn
            objComn.ExecuteNonQuery()

            strSqlTxt = "Select * from IMMAGINI "
            ' The whole file is read into memory; an empty file gives a zero-length array through
            ' ReDim byt(-1).
            objReader = New FileStream(Application.StartupPath & "\TEMPIMG.PDF", FileMode.OpenOrCreate, FileAccess.Read)
            ReDim byt(CInt(objReader.Length - 1))
            objReader.Read(byt, 0, CInt(objReader.Length))
            objReader.Close()

            ' Fill with AddWithKey brings the table's column and key schema, so NewRow has the
            ' right columns. The command builder supplies the INSERT that Update runs. Fill loads
            ' every row of IMMAGINI, not only this document's.
            objAdo = New OleDbDataAdapter(strSqlTxt, objConn)
            ocbCommand = New OleDbCommandBuilder(objAdo)
            objDS = New DataSet("IMMAGINI")

            objAdo.MissingSchemaAction = MissingSchemaAction.AddWithKey
            objAdo.Fill(objDS, "IMMAGINI")
            dr = objDS.Tables("IMMAGINI").NewRow()

            dr.Item("IDDOCUMENTO") = lblIdRec.Text
            dr.Item("IMMAGINE") = byt
            objDS.Tables("IMMAGINI").Rows.Add(dr)
            ' Only the added row is pending after Fill, so Update issues one INSERT.
            objAdo.Update(objDS, "IMMAGINI")

            If objConn IsNot Nothing Then
                If objConn.State = ConnectionState.Open Then
                    objConn.Close()
                End If
                objConn.Dispose()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Finds the GDI+ encoder whose extension list contains the file's extension: "scan.tif"
    ''' becomes "*.TIF", which is found in a list such as "*.TIF;*.TIFF". The test is a substring
    ''' match, so the first encoder in codecs order that contains the pattern wins. It returns
    ''' False, with clsid left as Guid.Empty, when the name has no extension or no encoder matches.
    ''' </summary>
    Private Function GetCodecClsid(ByVal filename As String, ByRef clsid As Guid) As Boolean

        'Reset clsid to the Empty GUID
        clsid = Guid.Empty

        'Return the Clsid of the codec associated
        'with the file's extension.
        Dim codec As ImageCodecInfo

        ' get the file extension as System.String
        Dim extension As String = Path.GetExtension(filename)

        ' bail if no extension was returned
        If String.IsNullOrEmpty(extension) Then
            Return False
        End If

        ' Upper-cased to match the upper-case "*.EXT" entries in the GDI+ encoder extension lists.
        extension = "*" & extension.ToUpper

        ' scan for an extension match
        For Each codec In codecs

            If codec.FilenameExtension.IndexOf(extension) >= 0 Then
                'Found a match, set clsid and return True
                clsid = codec.Clsid
                Return True
            End If
        Next

        'no match found
        Return False

    End Function

    ' Retrieve pixelinfo from the BITMAPINFO
    Protected Function GetPixelInfo(ByVal bmpptr As IntPtr) As IntPtr
        ' Support only for BitmapInfoHeader
        Dim colorNum As Int32
        Dim deltaToPalette As Int32

        ' Copies the header at bmpptr into the form-level bmi; the color table and pixels are
        ' taken to follow it in the same block of memory.
        bmi = New BITMAPINFOHEADER()
        Marshal.PtrToStructure(bmpptr, bmi)

        bmprect.X = CInt(bmprect.Y = 0)
        bmprect.Width = bmi.biWidth
        bmprect.Height = bmi.biHeight

        ' There can be a situation where this value is unitialized when the image comes from a scanning device.
        If bmi.biSizeImage = 0 Then
            ' DIB rows are padded to 4-byte boundaries. Adding 31 and masking with -32 rounds the
            ' row's bit width up to a multiple of 32. Example: 101 pixels at 24 bits is 2424 bits,
            ' rounded up to 2432, which is 304 bytes per row; 50 rows give 15200 bytes.
            bmi.biSizeImage = CInt(Int(((bmi.biWidth * bmi.biBitCount + 31) And -32) / 8) * bmi.biHeight)
        End If

        ' Retrieve the number of colors in the conventional color table
        colorNum = bmi.biClrUsed

        ' A zero biClrUsed means the full palette for 8 bits or fewer: 256 entries at 8 bits, 2 at
        ' 1 bit. Deeper images with biClrUsed 0 keep 0 and have no table.
        If colorNum = 0 And bmi.biBitCount <= 8 Then
            colorNum = CInt(2 ^ bmi.biBitCount)
        End If

        ' Each palette entry takes 4 bytes, so the pixels start biSize + 4 * colorNum bytes after
        ' the header. Example: a 40-byte header with 8-bit pixels gives 40 + 1024 = 1064; at 24
        ' bits the pixels start at 40.
        deltaToPalette = colorNum * 4 + bmi.biSize + bmpptr.ToInt32()

        ' Position of the array of color indexes/pixeldata
        Dim pixeldat As New IntPtr(deltaToPalette)
        Return pixeldat

    End Function
    ''' <summary>
    ''' Entry point of the form. It binds TWAIN to this window and loads the record's stored PDF
    ''' into TEMPIMG.PDF and the viewer. Then it shows this form and hides frmCalveTix. tw.Init must
    ''' run before any Acquire or Select.
    ''' </summary>
    Public Sub avvia(ByVal strIdRecProto As String)
        Dim cnn As New OleDbConnection()
        Dim nodoGriglia As TreeNode
        Dim nodoPadreGriglia As TreeNode

        ' Reading Handle creates the window handle if needed, so the TWAIN session is bound to a
        ' real window before any scan.
        tw = New TwainLib.Twain()
        tw.Init(Handle)


        ' An empty id skips the database: lblIdRec keeps its previous text and TEMPIMG.PDF is left
        ' as it is.
        If Not strIdRecProto = "" Then
            Try
                nodoGriglia = frmCalveTix.albero.SelectedNode
                nodoPadreGriglia = nodoGriglia.Parent
                lblIdRec.Text = strIdRecProto
                ' Same database file as salvaImg, named after the parent of the selected tree
                ' node.
                cnn.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source = " & Application.StartupPath & "\DB\" & nodoPadreGriglia.Text & ".dod"
                ' The same parameterised query is run twice. The adapter fills a DataSet so the
                ' row count and blob length are known, and the command's reader supplies the
                ' bytes.
                Dim oda As New OleDbDataAdapter("Select IDREC, IDDOCUMENTO, IMMAGINE From Immagini Where IDDOCUMENTO=?", cnn)
                oda.SelectCommand.Parameters.AddWithValue("?", strIdRecProto)
                Dim comConn As New OleDbCommand("Select IDREC, IDDOCUMENTO, IMMAGINE From Immagini Where IDDOCUMENTO=?", cnn)
                comConn.Parameters.AddWithValue("?", strIdRecProto)

                Dim ds As New DataSet
                Dim imgbyt() As Byte
                Dim odr As OleDbDataReader

                cnn.Open()
                Dim wr As BinaryWriter
                oda.Fill(ds, "Immagini")
                ' Only the first matching row is read; salvaImg writes one row per document.
                If ds.Tables(0).Rows.Count > 0 Then
                    If System.IO.File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                        System.IO.File.Delete(Application.StartupPath & "\TEMPIMG.PDF")
                    End If


                    ' SequentialAccess streams the blob column. GetBytes copies it into imgbyt,
                    ' which the DataSet has already sized to the stored length.
                    odr = comConn.ExecuteReader(CommandBehavior.SequentialAccess)
                    odr.Read()

                    ' OpenOrCreate on a file deleted just above, so a new file receives the bytes.
                    Dim strmFileOptions As FileStream = New FileStream(Application.StartupPath & "\TEMPIMG.PDF", FileMode.OpenOrCreate, FileAccess.Write)
                    wr = New BinaryWriter(strmFileOptions)
                    imgbyt = CType(ds.Tables("Immagini").Rows(0).Item(2), Byte())
                    odr.GetBytes(2, 0, imgbyt, 0, imgbyt.Length)
                    wr.Write(imgbyt)
                    wr.Flush()
                    wr.Close()
                    strmFileOptions.Close()
                    odr.Close()

                    If System.IO.File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                        Call caricaPdf(Application.StartupPath & "\TEMPIMG.PDF")
                    End If
                Else
                    '*** Cancello il file temporaneo se non ho immagini
                    If System.IO.File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                        System.IO.File.Delete(Application.StartupPath & "\TEMPIMG.PDF")
                    End If
                End If
                cnn.Close()

                cnn.Dispose()

            Catch excp As Exception
                ' A loading failure is only reported; the form is still shown below, possibly with
                ' an empty viewer.
                MsgBox("Errore in fase di caricamento dell'immagine dal DB!" & vbCrLf & "Descrizione Errore " & excp.Message & vbCrLf & "Contattare via e-mail l'indirizzo supporto@assistenza.example descrivendo l'errore.", MsgBoxStyle.Critical, Application.ProductName)
            End Try
        End If
        ' Runs whether or not loading succeeded: this form takes the place of frmCalveTix on
        ' screen until btnExit_Click swaps them back.
        Me.Cursor = Cursors.Default

        Me.Visible = True
        frmCalveTix.Visible = False
    End Sub



    ''' <summary>
    ''' Only the designer controls are created here; the TWAIN session is created later, in avvia.
    ''' </summary>
    Public Sub New()
        MyBase.New()


        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Sees every message in the application while the filter is registered; tw.PassMessage picks
    ''' out those that belong to the TWAIN source. Returning False lets other messages reach their
    ''' windows as usual; returning True consumes a TWAIN message.
    ''' </summary>
    Public Function PreFilterMessage(ByRef m As System.Windows.Forms.Message) As Boolean Implements System.Windows.Forms.IMessageFilter.PreFilterMessage
        Dim cmd As TwainLib.TwainCommand = tw.PassMessage(m)
        If cmd = TwainCommand.Not Then
            Return False
        End If

        Select Case cmd
            ' The source closed without a transfer. Unless optNuovo is checked,
            ' btnAcquisisci_Click moved the document to TEMPIMG_ADD.PDF before Acquire, so it is
            ' moved back and shown again.
            Case TwainCommand.CloseRequest
                ' EndingScan comes before CloseSrc: it removes the filter and re-enables the form.
                EndingScan()
                tw.CloseSrc()
                If Not optNuovo.Checked And File.Exists(Application.StartupPath & "\TEMPIMG_ADD.PDF") Then
                    File.Move(Application.StartupPath & "\TEMPIMG_ADD.PDF", Application.StartupPath & "\TEMPIMG.PDF")
                    Call caricaPdf(Application.StartupPath & "\TEMPIMG.PDF")
                End If

                System.Windows.Forms.Cursor.Current = Cursors.Default
                Application.DoEvents()
                Exit Select
            ' CloseOk ends the session without touching any file.
            Case TwainCommand.CloseOk
                EndingScan()
                tw.CloseSrc()
                System.Windows.Forms.Cursor.Current = Cursors.Default
                Application.DoEvents()
                Exit Select
            ' Device events are consumed and otherwise ignored.
            Case TwainCommand.DeviceEvent
                Exit Select
            Case TwainCommand.TransferReady
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                Application.DoEvents()
                ' Each element of the list is an image handle. The form is released and the source
                ' closed before the pages are written.
                Dim pics As ArrayList = tw.TransferPictures()
                EndingScan()
                tw.CloseSrc()
                picnumber = picnumber + 1

                ' The TIFF encoder is chosen by MIME type; the last match wins, and ie stays
                ' Nothing if GDI+ has none.
                Dim ie As ImageCodecInfo = Nothing

                Dim y As ImageCodecInfo
                For Each y In ImageCodecInfo.GetImageEncoders()
                    If y.MimeType = "image/tiff" Then
                        ie = y
                    End If
                Next y

                Dim ep As EncoderParameters
                Dim transParam As Imaging.Encoder
                ' Multi-page TIFF in GDI+: the first Save carries SaveFlag MultiFrame, each later
                ' page is added by SaveAdd with FrameDimensionPage, and a final SaveAdd with Flush
                ' closes the file. Example: 3 scanned pages give one Save, two SaveAdd calls, then
                ' the Flush.
                ep = New EncoderParameters(1)
                transParam = Imaging.Encoder.SaveFlag
                ep.Param(0) = New EncoderParameter(transParam, Imaging.EncoderValue.MultiFrame)
                Dim bmOut As Bitmap = Nothing
                Dim i As Integer
                Dim img As Image
                ' TEMPIMG.TIF is rebuilt from scratch on each transfer.
                If File.Exists(Application.StartupPath & "\TEMPIMG.TIF") Then
                    File.Delete(Application.StartupPath & "\TEMPIMG.TIF")
                End If
                For i = 0 To pics.Count - 1
                    Dim hbmp As IntPtr = pics(i)
                    ' scanToImage.ImgToBitmap turns the handle into a managed Image.
                    Dim s As New scanToImage(hbmp)
                    img = s.ImgToBitmap(hbmp)
                    Me.AutoScroll = True
                    If i = 0 Then
                        ' bmOut, the first page, holds the open TIFF. Later pages are appended
                        ' through it, so it must stay alive until the Flush below.
                        bmOut = CType(img, Bitmap)
                        bmOut.Save(Application.StartupPath & "\TEMPIMG.TIF", ie, ep)
                    Else
                        Dim frame As Image = CType(img, Bitmap)
                        ep.Param(0) = New EncoderParameter(transParam, Imaging.EncoderValue.FrameDimensionPage)
                        bmOut.SaveAdd(frame, ep)
                        ' Appended frames are disposed at once; only bmOut is kept.
                        frame.Dispose()
                    End If
                    img = Nothing
                Next i
                ' The Flush goes through bmOut, which is set from page 0, so this path expects at
                ' least one transferred image.
                ep.Param(0) = New EncoderParameter(transParam, Imaging.EncoderValue.Flush)
                bmOut.SaveAdd(ep)
                bmOut.Dispose()

                ' From here TEMPIMG.PDF holds only the newly scanned pages. The document that was
                ' open before the scan was moved to TEMPIMG_ADD.PDF by btnAcquisisci_Click. With Nuovo,
                ' or with no document open (PaginaCorrente 0), no merge follows, and the scan alone
                ' becomes the document.
                Call tif2Pdf(Application.StartupPath & "\TEMPIMG.TIF", Application.StartupPath & "\TEMPIMG.PDF")
                ' optAccoda: the old pages in TEMPIMG_ADD.PDF come first and the scan after them.
                ' TEMPIMG.PDF is itself an input here, so the result goes to TEMPIMG_NEW.PDF and
                ' then takes its name.
                If optAccoda.Checked And PaginaCorrente > 0 Then
                    If File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                        If File.Exists(Application.StartupPath & "\TEMPIMG_NEW.PDF") Then
                            File.Delete(Application.StartupPath & "\TEMPIMG_NEW.PDF")
                        End If
                        Call accodaPdf(Application.StartupPath & "\TEMPIMG_ADD.PDF", Application.StartupPath & "\TEMPIMG.PDF", Application.StartupPath & "\TEMPIMG_NEW.PDF")
                        If File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                            File.Delete(Application.StartupPath & "\TEMPIMG.PDF")
                        End If
                        ' Se esiste un file lo sostituisco
                        File.Move(Application.StartupPath & "\TEMPIMG_NEW.PDF", Application.StartupPath & "\TEMPIMG.PDF")
                    End If
                End If

                ' optInserisci: the scanned pages go before the page that was shown. Example: page
                ' 3 of 5 shown and 2 pages scanned gives old 1-2, scan, old 3-5, 7 pages in all.
                If optInserisci.Checked And PaginaCorrente > 0 Then
                    If File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                        If File.Exists(Application.StartupPath & "\TEMPIMG_NEW.PDF") Then
                            File.Delete(Application.StartupPath & "\TEMPIMG_NEW.PDF")
                        End If
                        ' intNPagForInsert and intTotPagForInsert were captured in btnAcquisisci_Click
                        ' before Acquire, while the document was still open in the viewer. This
                        ' handler runs later, after the viewer file has been closed.
                        Call inserisciPdf(Application.StartupPath & "\TEMPIMG_ADD.PDF", Application.StartupPath & "\TEMPIMG.PDF", Application.StartupPath & "\TEMPIMG_NEW.PDF", intNPagForInsert, intTotPagForInsert)
                        If File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                            File.Delete(Application.StartupPath & "\TEMPIMG.PDF")
                        End If
                        ' Se esiste un file lo sostituisco
                        File.Move(Application.StartupPath & "\TEMPIMG_NEW.PDF", Application.StartupPath & "\TEMPIMG.PDF")
                    End If
                End If

                ' optRiacquisisci: the scan is first inserted before the shown page, as with
                ' optInserisci, and then the old copy of that page, shifted by pics.Count, is
                ' removed. Example: page 3 of 5 and 2 scanned pages; after the insertion the old
                ' page 3 is page 5 of 7, and eliminaPdf keeps 1-4 and 6-7.
                If optRiacquisisci.Checked And PaginaCorrente > 0 Then
                    If File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                        If File.Exists(Application.StartupPath & "\TEMPIMG_NEW.PDF") Then
                            File.Delete(Application.StartupPath & "\TEMPIMG_NEW.PDF")
                        End If
                        Call inserisciPdf(Application.StartupPath & "\TEMPIMG_ADD.PDF", Application.StartupPath & "\TEMPIMG.PDF", Application.StartupPath & "\TEMPIMG_NEW.PDF", intNPagForInsert, intTotPagForInsert)
                        If File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                            File.Delete(Application.StartupPath & "\TEMPIMG.PDF")
                        End If
                        ' Se esiste un file lo sostituisco
                        File.Move(Application.StartupPath & "\TEMPIMG_NEW.PDF", Application.StartupPath & "\TEMPIMG.PDF")
                        ' The page scanned again now follows the new pages, and is dropped.
                        Call eliminaPdf(Application.StartupPath & "\TEMPIMG.PDF", Application.StartupPath & "\TEMPIMG_NEW.PDF", intNPagForInsert + pics.Count, intTotPagForInsert + pics.Count)
                        ' eliminaPdf wrote to TEMPIMG_NEW.PDF, so the intermediate TEMPIMG.PDF is
                        ' replaced the same way.
                        File.Delete(Application.StartupPath & "\TEMPIMG.PDF")
                        File.Move(Application.StartupPath & "\TEMPIMG_NEW.PDF", Application.StartupPath & "\TEMPIMG.PDF")
                    End If
                End If

                ' The result is written to the database at once, not only when the form is left.
                Call salvaImg()    ' anzitempo

                If File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                    ' PaginaCorrente is cleared because the captured page no longer refers to the
                    ' reloaded document.
                    PaginaCorrente = 0
                    Call caricaPdf(Application.StartupPath & "\TEMPIMG.PDF")
                End If
                Me.Cursor = Cursors.Default

                Application.DoEvents()
                Exit Select

        End Select
        ' Reached for every TWAIN command, so all of them are consumed.
        Return True
    End Function

    ''' <summary>
    ''' Undoes the registration made before tw.Acquire: it removes the filter, re-enables the form
    ''' and brings it to the front. The msgfilter check makes a repeated call do nothing.
    ''' </summary>
    Private Sub EndingScan()
        If msgfilter Then
            Application.RemoveMessageFilter(Me)
            msgfilter = False
            Me.Enabled = True
            Me.Activate()
        End If
    End Sub

    Public Property FileName() As String
        Get
            Return strFileName
        End Get
        Set(ByVal Value As String)
            strFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Set from pdfViewer.CurrentPage just before a merge and read by PreFilterMessage after the
    ''' scan; 0 means there was no document to merge with.
    ''' </summary>
    Public Property PaginaCorrente() As Integer
        Get
            Return intPaginaCorrente
        End Get
        Set(ByVal Value As Integer)
            intPaginaCorrente = Value
        End Set
    End Property


    ''' <summary>
    ''' Shows strFilePDF in the viewer after closing any file the viewer holds. An empty PdfFileName
    ''' is the viewer's no-file state, and the other handlers test for it the same way.
    ''' </summary>
    Private Sub caricaPdf(ByVal strFilePDF As String)
        If Not pdfViewer.PdfFileName = "" Then
            pdfViewer.CloseFile()
        End If
        pdfViewer.LoadFile(strFilePDF)
    End Sub

    ''' <summary>
    ''' Stores TEMPIMG.PDF in the database on close only when bolModificata was set and the user
    ''' answered Yes; in every other case it just closes the viewer file. risposta starts as the
    ''' zero value of MsgBoxResult, which is not Yes, so skipping the prompt means no save. The save
    ''' repeats salvaImg's delete-then-insert steps.
    ''' </summary>
    Private Sub winScan_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim stringaSql As String
        Dim objAdo As OleDbDataAdapter
        Dim objReader As FileStream
        Dim ocbCommand As OleDb.OleDbCommandBuilder
        Dim objConn As OleDbConnection
        Dim risposta As MsgBoxResult

        Dim objDS As DataSet
        Dim byt() As Byte
        Dim dr As DataRow
        Dim nodoGriglia As TreeNode
        Dim nodoPadreGriglia As TreeNode

        objConn = New OleDbConnection

        ' The Yes answer is acted on by the next block; here only the cursor changes.
        If bolModificata = True Then
            risposta = MsgBox("Attenzione, l'immagine è stata modificata. Vuoi salvare la modifica?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, Application.ProductName)
            If risposta = MsgBoxResult.Yes Then
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End If
            bolModificata = False
        End If


        ' Not applies to the comparison only, so this reads: a file is loaded, and the answer was
        ' Yes.
        If Not pdfViewer.PdfFileName = "" And risposta = MsgBoxResult.Yes Then
            Try
                Me.Cursor = Cursors.WaitCursor
                nodoGriglia = frmCalveTix.albero.SelectedNode
                nodoPadreGriglia = nodoGriglia.Parent
                ' Without TEMPIMG.PDF nothing is written, but the viewer file is still closed
                ' below.
                If File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                    objConn.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source = " & Application.StartupPath & "\DB\" & nodoPadreGriglia.Text & ".dod"
                    objConn.Open()

                    Dim objComn1 As New OleDbCommand()

                    objComn1.CommandText = "DELETE FROM IMMAGINI WHERE IDDOCUMENTO=?"
                    objComn1.Parameters.AddWithValue("?", lblIdRec.Text)
                    objComn1.Connection = objConn
                    objComn1.ExecuteNonQuery()

                    stringaSql = "Select * from IMMAGINI "
                    objReader = New FileStream(Application.StartupPath & "\TEMPIMG.PDF", FileMode.OpenOrCreate, FileAccess.Read)
                    ReDim byt(CInt(objReader.Length - 1))
                    objReader.Read(byt, 0, CInt(objReader.Length))
                    objReader.Close()

                    objAdo = New OleDbDataAdapter(stringaSql, objConn)
                    ocbCommand = New OleDbCommandBuilder(objAdo)
                    objDS = New DataSet("IMMAGINI")


                    objAdo.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    objAdo.Fill(objDS, "IMMAGINI")
                    dr = objDS.Tables("IMMAGINI").NewRow()

                    dr.Item("IDDOCUMENTO") = lblIdRec.Text
                    dr.Item("IMMAGINE") = byt
                    objDS.Tables("IMMAGINI").Rows.Add(dr)
                    objAdo.Update(objDS, "IMMAGINI")

                    If objConn IsNot Nothing Then
                        If objConn.State = ConnectionState.Open Then
                            objConn.Close()
                        End If
                        objConn.Dispose()
                    End If

                End If
                pdfViewer.CloseFile()

                Me.Cursor = Cursors.Default

            Catch excp As Exception
                MsgBox("Errore in fase di salvataggio dell'immagine su DB!" & vbCrLf & "Descrizione Errore " & excp.Message & vbCrLf & "Contattare via e-mail l'indirizzo supporto@assistenza.example descrivendo l'errore.", MsgBoxStyle.Critical, Application.ProductName)
            End Try
        Else
            Me.Cursor = Cursors.WaitCursor
            pdfViewer.CloseFile()
        End If
    End Sub

    ''' <summary>
    ''' Same save-on-Yes logic as winScan_FormClosing. It then hides this form instead of closing
    ''' it, shows frmCalveTix again and has it reload its grid.
    ''' </summary>
    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Dim stringaSql As String
        Dim objAdo As OleDbDataAdapter
        Dim objReader As FileStream
        Dim ocbCommand As OleDb.OleDbCommandBuilder
        Dim objConn As OleDbConnection
        Dim risposta As MsgBoxResult

        Dim objDS As DataSet
        Dim byt() As Byte
        Dim dr As DataRow
        Dim nodoGriglia As TreeNode
        Dim nodoPadreGriglia As TreeNode

        objConn = New OleDbConnection

        If bolModificata = True Then
            risposta = MsgBox("Attenzione, l'immagine è stata modificata. Vuoi salvare la modifica?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, Application.ProductName)
            If risposta = MsgBoxResult.Yes Then
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End If
            bolModificata = False
        End If


        If Not pdfViewer.PdfFileName = "" And risposta = MsgBoxResult.Yes Then
            Try
                Me.Cursor = Cursors.WaitCursor
                nodoGriglia = frmCalveTix.albero.SelectedNode
                nodoPadreGriglia = nodoGriglia.Parent
                If File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                    objConn.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source = " & Application.StartupPath & "\DB\" & nodoPadreGriglia.Text & ".dod"
                    objConn.Open()

                    Dim objComn1 As New OleDbCommand()

                    objComn1.CommandText = "DELETE FROM IMMAGINI WHERE IDDOCUMENTO=?"
                    objComn1.Parameters.AddWithValue("?", lblIdRec.Text)
                    objComn1.Connection = objConn
                    objComn1.ExecuteNonQuery()

                    stringaSql = "Select * from IMMAGINI "
                    objReader = New FileStream(Application.StartupPath & "\TEMPIMG.PDF", FileMode.OpenOrCreate, FileAccess.Read)
                    ReDim byt(CInt(objReader.Length - 1))
                    objReader.Read(byt, 0, CInt(objReader.Length))
                    objReader.Close()

                    objAdo = New OleDbDataAdapter(stringaSql, objConn)
                    ocbCommand = New OleDbCommandBuilder(objAdo)
                    objDS = New DataSet("IMMAGINI")


                    objAdo.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    objAdo.Fill(objDS, "IMMAGINI")
                    dr = objDS.Tables("IMMAGINI").NewRow()

                    dr.Item("IDDOCUMENTO") = lblIdRec.Text
                    dr.Item("IMMAGINE") = byt
                    objDS.Tables("IMMAGINI").Rows.Add(dr)
                    objAdo.Update(objDS, "IMMAGINI")

                    If objConn IsNot Nothing Then
                        If objConn.State = ConnectionState.Open Then
                            objConn.Close()
                        End If
                        objConn.Dispose()
                    End If

                End If
                pdfViewer.CloseFile()

                Me.Cursor = Cursors.Default

            Catch excp As Exception
                MsgBox("Errore in fase di salvataggio dell'immagine su DB!" & vbCrLf & "Descrizione Errore " & excp.Message & vbCrLf & "Contattare via e-mail l'indirizzo supporto@assistenza.example descrivendo l'errore.", MsgBoxStyle.Critical, Application.ProductName)
            End Try
        Else
            Me.Cursor = Cursors.WaitCursor
            pdfViewer.CloseFile()
        End If

        ' Reverses the swap done at the end of avvia.
        Me.Visible = False
        frmCalveTix.Visible = True
        frmCalveTix.reloadGriglia()
    End Sub

    Private Sub btnEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEmail.Click
        ' sendMapiMail receives the TEMPIMG.PDF path before any check; its dialog is shown only
        ' when the viewer has a file and TEMPIMG.PDF exists.
        Dim mailMessage As sendMapiMail = New sendMapiMail(Application.StartupPath & "\TEMPIMG.PDF")
        If pdfViewer.PdfFileName = "" Then
            MsgBox("Niente da Inviare!", MsgBoxStyle.Information)
        Else
            If File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                Me.Cursor = Cursors.WaitCursor
                mailMessage.ShowDialog()
                Me.Cursor = Cursors.Default
            Else
                MsgBox("Niente da Inviare!", MsgBoxStyle.Information)
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' optRiacquisisci replaces a page with a new scan, so it is offered only with the scanner;
    ''' btnSetScanner follows the same rule. optDaFile_CheckedChanged mirrors this.
    ''' </summary>
    Private Sub optDaScanner_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDaScanner.CheckedChanged
        If optDaScanner.Checked = True Then
            btnSetScanner.Enabled = True
            optInserisci.Enabled = True
            optNuovo.Enabled = True
            optRiacquisisci.Enabled = True
            optAccoda.Enabled = True
        Else
            btnSetScanner.Enabled = False
            optInserisci.Enabled = True
            optNuovo.Enabled = True
            optRiacquisisci.Enabled = False
            optAccoda.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Adds pages from a PDF file or from the scanner, depending on the source option and on which
    ''' of optNuovo, optAccoda, optInserisci or optRiacquisisci is checked. The file path finishes
    ''' here with merge, save and reload. The scanner path only prepares: it captures page numbers,
    ''' moves the document to TEMPIMG_ADD.PDF, registers the message filter and calls tw.Acquire,
    ''' and PreFilterMessage does the rest when the transfer arrives.
    ''' </summary>
    Private Sub btnAcquisisci_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAcquisisci.Click
        Dim objConn As OleDbConnection
        Dim objComn As OleDbCommand
        Dim risposta As MsgBoxResult
        Dim nodoGriglia As TreeNode
        Dim nodoPadreGriglia As TreeNode

        objConn = New OleDbConnection
        objComn = New OleDbCommand
        ' frmCalveTix.albero must have a selected node, because its Parent is read before any
        ' branch.
        nodoGriglia = frmCalveTix.albero.SelectedNode
        nodoPadreGriglia = nodoGriglia.Parent
        If bolModificata = True Then
            risposta = MsgBox("Attenzione, l'immagine è stata modificata. Vuoi salvare la modifica?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, Application.ProductName)
            If risposta = MsgBoxResult.Yes Then
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End If
            bolModificata = False
        End If
        ' With Nuovo and a Yes, the stored rows are deleted right here, before the file dialog or
        ' the scan. A No leaves everything as it was.
        If optNuovo.Checked = True And Not pdfViewer.PdfFileName = "" Then
            risposta = MsgBox("Attenzione si è scelto di acquisire un 'Nuovo' documento e quindi verrà perso il documento corrente. Vuoi continuare?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, Application.ProductName)
            If risposta = MsgBoxResult.No Then
                Exit Sub
            Else
                pdfViewer.CloseFile()
                objConn.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source = " & Application.StartupPath & "\DB\" & nodoPadreGriglia.Text & ".dod"
                objConn.Open()
                objComn.CommandText = "DELETE FROM IMMAGINI WHERE IDDOCUMENTO=?"
                objComn.Parameters.AddWithValue("?", lblIdRec.Text)
                objComn.Connection = objConn
                objComn.ExecuteNonQuery()
                objConn.Close()
            End If
        End If

        If optDaFile.Checked = True Then
            finestraDialogo.Title = "Apri un File PDF"
            finestraDialogo.Filter = "Documento PDF (*.pdf)|*.pdf"
            If finestraDialogo.ShowDialog() = DialogResult.OK Then
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                System.Windows.Forms.Application.DoEvents()
                ' PaginaCorrente is the viewer's current page, or 0 when nothing is loaded: then the
                ' chosen file becomes the document, as with Nuovo.
                If Not pdfViewer.PdfFileName = "" Then
                    PaginaCorrente = pdfViewer.CurrentPage
                Else
                    PaginaCorrente = 0
                End If

                ' Replace: the chosen file is copied over TEMPIMG.PDF, with the viewer closed
                ' first so it no longer shows the file being replaced.
                If optNuovo.Checked = True Or PaginaCorrente = 0 Then

                    If Not pdfViewer.PdfFileName = "" Then
                        pdfViewer.CloseFile()
                    End If

                    If File.Exists(Application.StartupPath & "\TEMPIMG.TIF") Then
                        File.Delete(Application.StartupPath & "\TEMPIMG.TIF")
                    End If

                    If File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                        File.Delete(Application.StartupPath & "\TEMPIMG.PDF")
                    End If
                    ' copio il file scelto
                    File.Copy(finestraDialogo.FileName, Application.StartupPath & "\TEMPIMG.PDF", True)
                End If

                ' optAccoda from a file: the current pages, then all pages of the chosen file, are
                ' assembled into TEMPIMG_ADD.PDF, which then takes the name TEMPIMG.PDF.
                If optAccoda.Checked = True And PaginaCorrente > 0 Then
                    If Not pdfViewer.PdfFileName = "" Then
                        pdfViewer.CloseFile()
                    End If

                    If File.Exists(Application.StartupPath & "\TEMPIMG_ADD.PDF") Then
                        File.Delete(Application.StartupPath & "\TEMPIMG_ADD.PDF")
                    End If
                    Call accodaPdf(Application.StartupPath & "\TEMPIMG.PDF", finestraDialogo.FileName, Application.StartupPath & "\TEMPIMG_ADD.PDF")
                    If File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                        File.Delete(Application.StartupPath & "\TEMPIMG.PDF")
                    End If
                    ' Se esiste un file lo sostituisco
                    File.Move(Application.StartupPath & "\TEMPIMG_ADD.PDF", Application.StartupPath & "\TEMPIMG.PDF")
                End If
                ' optInserisci from a file: the page count is read while the document is still
                ' loaded, and the chosen pages go before page PaginaCorrente. Example: page 2 of 4
                ' shown gives 1-1, the chosen file, then 2-4.
                If optInserisci.Checked = True And PaginaCorrente > 0 Then
                    intTotPagForInsert = pdfViewer.NumberOfPages
                    If Not pdfViewer.PdfFileName = "" Then
                        pdfViewer.CloseFile()
                    End If

                    If File.Exists(Application.StartupPath & "\TEMPIMG_ADD.PDF") Then
                        File.Delete(Application.StartupPath & "\TEMPIMG_ADD.PDF")
                    End If
                    Call inserisciPdf(Application.StartupPath & "\TEMPIMG.PDF", finestraDialogo.FileName, Application.StartupPath & "\TEMPIMG_ADD.PDF", PaginaCorrente, intTotPagForInsert)
                    If File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                        File.Delete(Application.StartupPath & "\TEMPIMG.PDF")
                    End If
                    ' Se esiste un file lo sostituisco
                    File.Move(Application.StartupPath & "\TEMPIMG_ADD.PDF", Application.StartupPath & "\TEMPIMG.PDF")
                End If

                ' The merged document is written to the database at once.
                Call salvaImg()    ' anzitempo

                If File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                    Call caricaPdf(Application.StartupPath & "\TEMPIMG.PDF")
                End If
                System.Windows.Forms.Cursor.Current = Cursors.Default
                System.Windows.Forms.Application.DoEvents()
            End If
        Else
            ' Scanner path: the page is captured now, because the viewer file is closed before
            ' Acquire.
            If Not pdfViewer.PdfFileName = "" Then
                PaginaCorrente = pdfViewer.CurrentPage
            Else
                PaginaCorrente = 0
            End If
            ' creo immagine temporanea di back se accodo o inserisco
            ' Accoda oppure accodaProtocollo
            If optAccoda.Checked = True Then

                ' optAccoda: the whole document is set aside in TEMPIMG_ADD.PDF, and
                ' PreFilterMessage appends the scan to it.
                If Not pdfViewer.PdfFileName = "" Then
                    pdfViewer.CloseFile()
                End If

                If File.Exists(Application.StartupPath & "\TEMPIMG_ADD.PDF") Then
                    File.Delete(Application.StartupPath & "\TEMPIMG_ADD.PDF")
                End If

                If File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                    File.Move(Application.StartupPath & "\TEMPIMG.PDF", Application.StartupPath & "\TEMPIMG_ADD.PDF")
                End If

            End If
            ' optInserisci and optRiacquisisci set the document aside in the same way and also
            ' record where the scan goes and how many pages there were.
            If optInserisci.Checked = True Then
                intTotPagForInsert = pdfViewer.NumberOfPages
                If Not pdfViewer.PdfFileName = "" Then
                    pdfViewer.CloseFile()
                End If

                If File.Exists(Application.StartupPath & "\TEMPIMG_ADD.PDF") Then
                    File.Delete(Application.StartupPath & "\TEMPIMG_ADD.PDF")
                End If

                If File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                    File.Move(Application.StartupPath & "\TEMPIMG.PDF", Application.StartupPath & "\TEMPIMG_ADD.PDF")
                End If
                intNPagForInsert = PaginaCorrente

            End If
            If optRiacquisisci.Checked = True Then
                intTotPagForInsert = pdfViewer.NumberOfPages
                If Not pdfViewer.PdfFileName = "" Then
                    pdfViewer.CloseFile()
                End If

                If File.Exists(Application.StartupPath & "\TEMPIMG_ADD.PDF") Then
                    File.Delete(Application.StartupPath & "\TEMPIMG_ADD.PDF")
                End If

                If File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                    File.Move(Application.StartupPath & "\TEMPIMG.PDF", Application.StartupPath & "\TEMPIMG_ADD.PDF")
                End If
                intNPagForInsert = PaginaCorrente
            End If
            ' Disabling the form keeps the user from starting another action while the source is
            ' open; EndingScan re-enables it.
            If Not msgfilter Then
                Me.Enabled = False
                msgfilter = True
                Application.AddMessageFilter(Me)
            End If

            ' Returns before scanning finishes; the results arrive as TWAIN messages through
            ' PreFilterMessage.
            tw.Acquire()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Opens the TWAIN source selection through tw, which avvia must have created.
    ''' </summary>
    Private Sub btnSetScanner_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetScanner.Click
        tw.Select()
    End Sub

    ''' <summary>
    ''' Writes strFileNameDest as a multi-page TIFF holding every frame of strFileNameOrig except
    ''' the 0-based frame intNPagina. Example: 3 frames and intNPagina 1 write frames 0 and 2. The
    ''' first kept frame is saved with MultiFrame, the rest are appended, and a Flush closes the
    ''' file. A missing source writes nothing.
    ''' </summary>
    Private Sub eliminaPagina(ByVal strFileNameOrig As String, ByVal strFileNameDest As String, ByVal intNPagina As Integer)
        Dim objImage As System.Drawing.Image
        Dim objFrame As System.Drawing.Bitmap
        Dim codecInfo As System.Drawing.Imaging.ImageCodecInfo = Nothing
        Dim encoderParameters As System.Drawing.Imaging.EncoderParameters
        Dim transParam As Imaging.Encoder
        Dim mybitMap As System.Drawing.Bitmap = Nothing
        encoderParameters = New EncoderParameters(1)
        transParam = Imaging.Encoder.SaveFlag
        Dim bolPrimaSalvata As Boolean = False

        ' The last encoder with MIME type image/tiff is used.
        For Each y As ImageCodecInfo In ImageCodecInfo.GetImageEncoders()
            If y.MimeType = "image/tiff" Then
                codecInfo = y
            End If
        Next
        encoderParameters.Param(0) = New EncoderParameter(transParam, Imaging.EncoderValue.MultiFrame)


        If System.IO.File.Exists(strFileNameOrig) Then
            Dim fvFile As System.IO.Stream
            Dim buffer() As Byte
            Dim ms As System.IO.MemoryStream

            ' The file is read fully into a MemoryStream and closed, so the image decodes from
            ' memory and the source file is not held open while the destination is written.
            fvFile = System.IO.File.Open(strFileNameOrig, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Try
                ReDim buffer(CInt(fvFile.Length) - 1)
                fvFile.Read(buffer, 0, buffer.Length)
                ms = New IO.MemoryStream(buffer)
                objImage = System.Drawing.Image.FromStream(ms)
            Finally
                fvFile.Close()
            End Try
            fvFile.Dispose()


            For counter1 As Integer = 0 To objImage.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page) - 1
                If Not counter1 = intNPagina Then

                    objImage.SelectActiveFrame(System.Drawing.Imaging.FrameDimension.Page, counter1)

                    If bolPrimaSalvata Then
                        ' Both casts give back objImage itself, with its active frame moved by
                        ' SelectActiveFrame; from the first Save on, mybitMap holds the open TIFF.
                        objFrame = CType(objImage, Bitmap)
                        encoderParameters.Param(0) = New EncoderParameter(transParam, Imaging.EncoderValue.FrameDimensionPage)
                        mybitMap.SaveAdd(objFrame, encoderParameters)
                    Else
                        mybitMap = CType(objImage, Bitmap)
                        mybitMap.Save(strFileNameDest, codecInfo, encoderParameters)
                        bolPrimaSalvata = True
                    End If
                End If
            Next

            encoderParameters.Param(0) = New EncoderParameter(transParam, Imaging.EncoderValue.Flush)

            mybitMap.SaveAdd(encoderParameters)

            mybitMap.Dispose()
            objImage.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Counts the page frames of an image file, decoding from an in-memory copy; returns 0 when the
    ''' file does not exist.
    ''' </summary>
    Private Function getNumPagine(ByVal strFileName As String) As Integer
        Dim objImage As System.Drawing.Image
        Dim intNumPagine As Integer = 0

        If System.IO.File.Exists(strFileName) Then
            Dim fvFile As System.IO.Stream
            Dim buffer() As Byte
            Dim ms As System.IO.MemoryStream

            fvFile = System.IO.File.Open(strFileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Try
                ReDim buffer(CInt(fvFile.Length) - 1)
                fvFile.Read(buffer, 0, buffer.Length)
                ms = New IO.MemoryStream(buffer)
                objImage = System.Drawing.Image.FromStream(ms)
            Finally
                fvFile.Close()
            End Try
            fvFile.Dispose()

            intNumPagine = objImage.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page)
            objImage.Dispose()
        End If
        Return intNumPagine

    End Function

    ''' <summary>
    ''' optRiacquisisci is disabled for files, so if it is checked it is switched to optAccoda
    ''' first, leaving a usable choice selected.
    ''' </summary>
    Private Sub optDaFile_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDaFile.CheckedChanged
        If optDaFile.Checked = True Then
            If optRiacquisisci.Checked = True Then
                optAccoda.Checked = True
            End If
            btnSetScanner.Enabled = False
            optInserisci.Enabled = True
            optNuovo.Enabled = True
            optRiacquisisci.Enabled = False
            optAccoda.Enabled = True
        Else
            btnSetScanner.Enabled = True
            optInserisci.Enabled = True
            optNuovo.Enabled = True
            optRiacquisisci.Enabled = True
            optAccoda.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Writes strFileNameDest as a multi-page TIFF in which the 0-based frame intNPagina of
    ''' strFileNameOrig is replaced by every frame of strFileNameToAdd. Example: original frames o0
    ''' o1 o2 and added frames a0 a1; intNPagina 1 gives o0 a0 a1 o2, and intNPagina 0 gives a0 a1
    ''' o1 o2. With no original file the result is the added frames alone. An intNPagina at or past
    ''' the frame count leaves the added file out.
    ''' </summary>
    Private Sub riacquisisciImmagine(ByVal strFileNameOrig As String, ByVal strFileNameToAdd As String, ByVal strFileNameDest As String, ByVal intNPagina As Integer)
        Dim objImage As System.Drawing.Image
        Dim objImage2 As System.Drawing.Image
        Dim objFrame As System.Drawing.Bitmap
        Dim codecInfo As System.Drawing.Imaging.ImageCodecInfo = Nothing
        Dim encoderParameters As System.Drawing.Imaging.EncoderParameters
        Dim transParam As Imaging.Encoder
        Dim mybitMap As System.Drawing.Bitmap = Nothing
        encoderParameters = New EncoderParameters(1)
        transParam = Imaging.Encoder.SaveFlag

        For Each y As ImageCodecInfo In ImageCodecInfo.GetImageEncoders()
            If y.MimeType = "image/tiff" Then
                codecInfo = y
            End If
        Next
        encoderParameters.Param(0) = New EncoderParameter(transParam, Imaging.EncoderValue.MultiFrame)

        If System.IO.File.Exists(strFileNameOrig) Then
            Dim fvFile As System.IO.Stream
            Dim buffer() As Byte
            Dim ms As System.IO.MemoryStream

            fvFile = System.IO.File.Open(strFileNameOrig, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Try
                ReDim buffer(CInt(fvFile.Length) - 1)
                fvFile.Read(buffer, 0, buffer.Length)
                ms = New IO.MemoryStream(buffer)
                objImage = System.Drawing.Image.FromStream(ms)
            Finally
                fvFile.Close()
            End Try
            fvFile.Dispose()

            For counter1 As Integer = 0 To objImage.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page) - 1
                ' Whichever page is written first opens the file: the first added frame when
                ' intNPagina is 0, otherwise frame 0 of the original, written below.
                If counter1 = intNPagina Then
                    ' Inserisco il nuovo file
                    ' apro il file
                    Dim fvFile2 As System.IO.Stream
                    Dim buffer2() As Byte
                    Dim ms2 As System.IO.MemoryStream

                    fvFile2 = System.IO.File.Open(strFileNameToAdd, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                    Try
                        ReDim buffer2(CInt(fvFile2.Length) - 1)
                        fvFile2.Read(buffer2, 0, buffer2.Length)
                        ms2 = New IO.MemoryStream(buffer2)
                        objImage2 = System.Drawing.Image.FromStream(ms2)
                    Finally
                        fvFile2.Close()
                    End Try
                    fvFile2.Dispose()

                    For counter2 As Integer = 0 To objImage2.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page) - 1
                        objImage2.SelectActiveFrame(System.Drawing.Imaging.FrameDimension.Page, counter2)

                        If intNPagina = 0 And counter2 = 0 Then
                            mybitMap = CType(objImage2, Bitmap)
                            mybitMap.Save(strFileNameDest, codecInfo, encoderParameters)
                        Else
                            objFrame = CType(objImage2, Bitmap)
                            encoderParameters.Param(0) = New EncoderParameter(transParam, Imaging.EncoderValue.FrameDimensionPage)
                            mybitMap.SaveAdd(objFrame, encoderParameters)
                        End If
                    Next
                End If

                If Not counter1 = intNPagina Then
                    ' ricopio il file senza la pagina
                    objImage.SelectActiveFrame(System.Drawing.Imaging.FrameDimension.Page, counter1)

                    If counter1 = 0 And Not intNPagina = 0 Then
                        mybitMap = CType(objImage, Bitmap)
                        mybitMap.Save(strFileNameDest, codecInfo, encoderParameters)
                    Else
                        objFrame = CType(objImage, Bitmap)
                        encoderParameters.Param(0) = New EncoderParameter(transParam, Imaging.EncoderValue.FrameDimensionPage)
                        mybitMap.SaveAdd(objFrame, encoderParameters)
                    End If
                End If
            Next
        Else
            ' No original: the added file's frames become the whole document.
            Dim fvFile2 As System.IO.Stream
            Dim buffer2() As Byte
            Dim ms2 As System.IO.MemoryStream

            fvFile2 = System.IO.File.Open(strFileNameToAdd, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Try
                ReDim buffer2(CInt(fvFile2.Length) - 1)
                fvFile2.Read(buffer2, 0, buffer2.Length)
                ms2 = New IO.MemoryStream(buffer2)
                objImage = System.Drawing.Image.FromStream(ms2)
            Finally
                fvFile2.Close()
            End Try
            fvFile2.Dispose()

            For counter1 As Integer = 0 To objImage.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page) - 1
                objImage.SelectActiveFrame(System.Drawing.Imaging.FrameDimension.Page, counter1)

                ' Exists is false on this branch, so frame 0 opens the file.
                If counter1 = 0 And Not System.IO.File.Exists(strFileNameOrig) Then
                    mybitMap = CType(objImage, Bitmap)
                    mybitMap.Save(strFileNameDest, codecInfo, encoderParameters)
                Else
                    objFrame = CType(objImage, Bitmap)
                    encoderParameters.Param(0) = New EncoderParameter(transParam, Imaging.EncoderValue.FrameDimensionPage)
                    mybitMap.SaveAdd(objFrame, encoderParameters)
                End If
            Next
        End If

        encoderParameters.Param(0) = New EncoderParameter(transParam, Imaging.EncoderValue.Flush)

        mybitMap.SaveAdd(encoderParameters)

        mybitMap.Dispose()
        objImage.Dispose()
    End Sub


    ''' <summary>
    ''' The file chosen, its overwrite confirmed in the dialog, receives the document's PDF; a
    ''' cancelled dialog writes nothing.
    ''' </summary>
    Private Sub btnPdf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPdf.Click
        If System.IO.File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
            finestraDialogoSave.Title = "Esporta il File PDF"
            finestraDialogoSave.Filter = "Documento PDF (*.pdf)|*.pdf"
            If finestraDialogoSave.ShowDialog() = DialogResult.OK Then
                Call File.Copy(Application.StartupPath & "\TEMPIMG.PDF", finestraDialogoSave.FileName, True)
            End If
        Else
            MsgBox("Niente da esportare!", MsgBoxStyle.Information, Application.ProductName)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Removes the page shown from the document after confirmation. If the document has only one
    ''' page, all of it goes: TEMPIMG.PDF and the record's IMMAGINI rows are deleted and the viewer
    ''' stays empty. Otherwise eliminaPdf drops the page, salvaImg stores the result and the viewer
    ''' reloads it.
    ''' </summary>
    Private Sub btnEliminaPagina_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminaPagina.Click
        Dim objConn As OleDbConnection
        Dim objComn As OleDbCommand
        Dim risposta As MsgBoxResult
        Dim intPagina As Integer
        Dim intPagine As Integer
        Dim nodoGriglia As TreeNode
        Dim nodoPadreGriglia As TreeNode

        objConn = New OleDbConnection
        objComn = New OleDbCommand
        ' A selected node is needed even before the empty-viewer check, since its Parent is read
        ' here.
        nodoGriglia = frmCalveTix.albero.SelectedNode
        nodoPadreGriglia = nodoGriglia.Parent

        If pdfViewer.PdfFileName = "" Then
            MsgBox("Niente da eliminare!", MsgBoxStyle.Information, Application.ProductName)
            Exit Sub
        End If

        risposta = MsgBox("Confermi l'elinamzione della pagina N° " & pdfViewer.CurrentPage & " dal documento?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, Application.ProductName)
        If risposta = MsgBoxResult.Yes Then
            Me.Cursor = Cursors.WaitCursor
            System.Windows.Forms.Application.DoEvents()
            ' The page shown and the page count are read while the file is still open.
            intPagina = pdfViewer.CurrentPage
            intPagine = pdfViewer.NumberOfPages
            pdfViewer.CloseFile()
            ' salvaImg does nothing without TEMPIMG.PDF, so it cannot clear the stored document;
            ' the rows are deleted here directly.
            If intPagine = 1 Then
                ' Devo eliminare il record
                If System.IO.File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                    System.IO.File.Delete(Application.StartupPath & "\TEMPIMG.PDF")
                End If
                objConn.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source = " & Application.StartupPath & "\DB\" & nodoPadreGriglia.Text & ".dod"
                objConn.Open()
                objComn.CommandText = "DELETE FROM IMMAGINI WHERE IDDOCUMENTO=?"
                objComn.Parameters.AddWithValue("?", lblIdRec.Text)
                objComn.Connection = objConn
                objComn.ExecuteNonQuery()
                objConn.Close()
            Else
                Me.Cursor = Cursors.WaitCursor
                System.Windows.Forms.Application.DoEvents()
                pdfViewer.CloseFile()
                If System.IO.File.Exists(Application.StartupPath & "\TEMPIMG_NEW.PDF") Then
                    System.IO.File.Delete(Application.StartupPath & "\TEMPIMG_NEW.PDF")
                End If
                If System.IO.File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                    ' The page shown is the 1-based page to drop.
                    Call eliminaPdf(Application.StartupPath & "\TEMPIMG.PDF", Application.StartupPath & "\TEMPIMG_NEW.PDF", intPagina, intPagine)
                    If File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                        File.Delete(Application.StartupPath & "\TEMPIMG.PDF")
                    End If
                    ' Se esiste un file lo sostituisco
                    File.Move(Application.StartupPath & "\TEMPIMG_NEW.PDF", Application.StartupPath & "\TEMPIMG.PDF")
                    Call salvaImg()

                    If File.Exists(Application.StartupPath & "\TEMPIMG.PDF") Then
                        ' PaginaCorrente is cleared, as after a scan, because the document has
                        ' changed.
                        PaginaCorrente = 0
                        Call caricaPdf(Application.StartupPath & "\TEMPIMG.PDF")
                    End If
                End If
            End If
            Me.Cursor = Cursors.Default
            System.Windows.Forms.Application.DoEvents()

        End If


    End Sub

End Class
