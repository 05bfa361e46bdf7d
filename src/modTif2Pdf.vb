''' <summary>
''' Converts a TIFF file to PDF through two hidden helper programs in the startup folder. First
''' tiff2ps.exe writes a PostScript file next to the target PDF, then gswin32c.exe turns that
''' PostScript into the PDF. Each process is awaited before the next one starts, because the second
''' step reads the first step's output.
''' </summary>
Module modTif2Pdf
    Public Sub tif2Pdf(ByVal strFileTif As String, ByVal strFilePdf As String)
        Dim exeFileName As String = ""
        Dim objProc As System.Diagnostics.Process
        ' DoEvents lets the wait cursor appear before the blocking process waits.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If System.IO.File.Exists(Application.StartupPath & "\TEMPIMG.PDF") = True Then
            System.IO.File.Delete(Application.StartupPath & "\TEMPIMG.PDF")
        End If

        If System.IO.File.Exists(Application.StartupPath & "\TEMPIMG.PS") = True Then
            System.IO.File.Delete(Application.StartupPath & "\TEMPIMG.PS")
        End If

        exeFileName = Application.StartupPath & "\tiff2ps.exe"
        objProc = New System.Diagnostics.Process
        objProc.StartInfo.FileName = exeFileName
        ' The PostScript path drops the last four characters of strFilePdf, so "C:\out\a.pdf"
        ' gives "C:\out\a.PS", and the Ghostscript step derives the same path. A name shorter than
        ' four characters makes Left throw.
        objProc.StartInfo.Arguments = "-a -c -h11.77 -w8.26 " & """" & strFileTif & """" & " -O" & """" & Left(strFilePdf, Len(strFilePdf) - 4) & ".PS" & """"
        objProc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        objProc.Start()

        objProc.WaitForExit()
        objProc.Dispose()

        exeFileName = Application.StartupPath & "\gswin32c.exe"
        objProc = New System.Diagnostics.Process
        objProc.StartInfo.FileName = exeFileName
        objProc.StartInfo.Arguments = "-dNOPAUSE -sDEVICE=pdfwrite -sOutputFile=" & """" & strFilePdf & """" & " -dBATCH " & """" & Left(strFilePdf, Len(strFilePdf) - 4) & ".PS" & """"
        objProc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        objProc.Start()

        objProc.WaitForExit()
        objProc.Dispose()

        Cursor.Current = Cursors.Default
        Application.DoEvents()

    End Sub

End Module
