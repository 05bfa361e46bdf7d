' Turns a scanned Windows device-independent bitmap held in a global memory handle into a GDI+
' Image, and stores an image file as a new row in a Jet database. ImgToBitmap locks the handle and
' calls GetPixelInfo, which copies the header into the shared bmi and bmprect fields and returns
' the address of the pixel rows. ImgToBitmap then copies those rows into a Bitmap and frees the
' handle. fromImg2DB is independent: it reads a file whole and appends it through a data adapter.
Imports System
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public Class scanToImage
    ''' <summary>
    ''' Filled by GetPixelInfo, so ImgToBitmap may read it only after that call.
    ''' </summary>
    Private bmi As winScan.BITMAPINFOHEADER

    ''' <summary>
    ''' Height keeps the sign of biHeight, so its absolute value is taken wherever a row count is
    ''' needed.
    ''' </summary>
    Private bmprect As Rectangle
    Private dibhand As IntPtr
    Private bmpptr As IntPtr
    Private pixptr As IntPtr
    Private bmpptr2 As IntPtr
    Private pixptr2 As IntPtr

    <DllImport("gdi32.dll")> Friend Shared Function SetDIBitsToDevice(hdc As IntPtr, xdst As Integer, ydst As Integer, width As Integer, height As Integer, xsrc As Integer, ysrc As Integer, start As Integer, lines As Integer, _
    bitsptr As IntPtr, bmiptr As IntPtr, color As Integer) As Integer
    End Function

    <DllImport("kernel32.dll")> Friend Shared Function GlobalLock(handle As IntPtr) As IntPtr
    End Function

    <DllImport("kernel32.dll")> Friend Shared Function GlobalFree(handle As IntPtr) As IntPtr
    End Function


    Public Sub New(ByVal hbmp As IntPtr)
        dibhand = hbmp
    End Sub

    ''' <summary>
    ''' Builds an Image from a DIB handle of a scan (1, 8, 24 or 32 bits a pixel) and frees the
    ''' handle. A positive biHeight stores the rows bottom-up; the Image is upright.
    ''' </summary>
    Public Function ImgToBitmap(ByVal hbmp As IntPtr) As Image
        Dim formato As PixelFormat
        Dim bmp As Bitmap
        Dim dati As BitmapData
        Dim intAltezza As Integer
        Dim intStride As Integer
        Dim riga() As Byte

        bmpptr = GlobalLock(hbmp)
        pixptr = GetPixelInfo(bmpptr)
        intAltezza = Math.Abs(bmprect.Height)
        ' Rows are padded to 4 bytes: width 101 at 24 bits gives 2424 bits, plus 31 is 2455,
        ' masked down to 2432, which is 304 bytes.
        intStride = (((bmi.biWidth * bmi.biBitCount) + 31) And Not 31) \ 8
        Select Case bmi.biBitCount
            Case 1
                formato = PixelFormat.Format1bppIndexed
            Case 8
                formato = PixelFormat.Format8bppIndexed
            Case 32
                formato = PixelFormat.Format32bppRgb
            Case Else
                ' Any depth other than 1, 8 or 32 is handled as 24-bit rows.
                formato = PixelFormat.Format24bppRgb
        End Select
        bmp = New Bitmap(bmprect.Width, intAltezza, formato)

        ' The colour table stands between the header and the pixels, 4 bytes (blue, green, red)
        ' an entry.
        If bmi.biBitCount <= 8 Then
            Dim pal As ColorPalette = bmp.Palette
            For i As Integer = 0 To pal.Entries.Length - 1
                ' FromArgb on the raw entry takes the reserved fourth byte as alpha, so alpha is
                ' reset to 255 to keep every palette colour opaque.
                pal.Entries(i) = Color.FromArgb(255, Color.FromArgb(Marshal.ReadInt32(New IntPtr(bmpptr.ToInt64() + bmi.biSize + i * 4))))
            Next
            bmp.Palette = pal
        End If

        dati = bmp.LockBits(New Rectangle(0, 0, bmprect.Width, intAltezza), ImageLockMode.WriteOnly, formato)
        ReDim riga(intStride - 1)
        For i As Integer = 0 To intAltezza - 1
            ' With a positive biHeight the source is bottom-up, so for a height of 3, output row 0
            ' reads source row 2; a negative height is read top-down.
            Marshal.Copy(New IntPtr(pixptr.ToInt64() + CLng(If(bmi.biHeight > 0, intAltezza - 1 - i, i)) * intStride), riga, 0, intStride)
            ' Only the smaller of the two strides is copied, so a wider DIB row never overruns the
            ' Bitmap row.
            Marshal.Copy(riga, 0, New IntPtr(dati.Scan0.ToInt64() + CLng(i) * dati.Stride), Math.Min(intStride, dati.Stride))
        Next
        bmp.UnlockBits(dati)
        ' The Bitmap holds its own copy of the pixels, so the handle is not used after this.
        GlobalFree(hbmp)
        Return bmp
    End Function

    ' ----- Trace Support -----
    Declare Sub OutputDebugString Lib "kernel32.dll" (ByVal outstr As String)


    Protected Function GetPixelInfo(bmpptr As IntPtr) As IntPtr
        Dim numels As Integer

        bmi = New winScan.BITMAPINFOHEADER()
        Marshal.PtrToStructure(bmpptr, bmi)

        ' Figure Rectangle
        bmprect.X = 0
        bmprect.Y = 0
        bmprect.Width = bmi.biWidth
        bmprect.Height = bmi.biHeight

        ' Figure the Image size (if not already specified!!!)
        ' Image Size must be Multiple of 4 for Uncompressed DIB's!!
        If bmi.biSizeImage = 0 Then
            bmi.biSizeImage = ((((bmi.biWidth * bmi.biBitCount) + 31) And Not 31) \ 8) * bmi.biHeight
        End If

        ' Figure out the Number of ColorTable entries, and skip them
        numels = bmi.biClrUsed
        ' With biClrUsed 0, an 8-bit image has 256 entries (1024 bytes) to skip, while 24- and
        ' 32-bit images have none.
        If numels = 0 And bmi.biBitCount <= 8 Then
            numels = Int(2 ^ bmi.biBitCount)
        End If

        ' find pointer to Pixel data!
        Return New IntPtr((numels * 4) + bmi.biSize + bmpptr.ToInt64())
    End Function

    Sub fromImg2DB(strPathFileTif As String, strDb As String, strChiaveDoc As String)
        Dim bytImages() As Byte
        Dim stream As FileStream
        Dim SQL As String
        Dim dbConn As OleDb.OleDbConnection
        Dim dbCmd As OleDb.OleDbCommandBuilder
        Dim dbAdapter As OleDb.OleDbDataAdapter
        Dim dsDatiImm As DataSet
        Dim rowImm As DataRow
        stream = New FileStream(strPathFileTif, FileMode.OpenOrCreate, FileAccess.Read)
        ReDim bytImages(0 To stream.Length - 1)
        stream.Read(bytImages, 0, Convert.ToInt32(stream.Length))
        stream.Close()

        SQL = "SELECT * FROM Immagini Where IdDocumento=?"
        dbConn = New OleDb.OleDbConnection
        dbConn.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;" & _
             "Data Source = " & System.Windows.Forms.Application.StartupPath & "\DB\" & strDb & ".dod"
        If Not dbConn.State = ConnectionState.Open Then dbConn.Open()

        dbAdapter = New OleDb.OleDbDataAdapter(SQL, dbConn)
        ' OleDb binds by position to the ?, so the parameter name is ignored; numeric keys are
        ' bound as Double.
        dbAdapter.SelectCommand.Parameters.AddWithValue("@IdDocumento", If(IsNumeric(strChiaveDoc), CObj(CDbl(strChiaveDoc)), CObj(strChiaveDoc)))
        dbCmd = New OleDb.OleDbCommandBuilder(dbAdapter)

        dsDatiImm = New DataSet("Immagini")

        ' Loading the primary key lets the command builder generate the INSERT that Update runs.
        dbAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey

        dbAdapter.Fill(dsDatiImm, "Immagini")

        rowImm = dsDatiImm.Tables("Immagini").NewRow()


        rowImm("iddocumento") = strChiaveDoc
        rowImm("Immagine") = bytImages
        dsDatiImm.Tables("Immagini").Rows.Add(rowImm)

        ' Only the added row is new, so Update inserts just that row.
        dbAdapter.Update(dsDatiImm, "Immagini")

        If dbConn IsNot Nothing Then

            If dbConn.State = ConnectionState.Open Then dbConn.Close()
            dbConn.Dispose()

        End If


    End Sub

End Class
