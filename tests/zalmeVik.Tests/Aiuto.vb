Imports Mono.Data.Sqlite

''' <summary>
''' What the tests do in the program's process: start the main window as the program does, press
''' its buttons through their handlers, answer the dialogs that open, and read the .dod files.
''' </summary>
Public Module Aiuto
    Private coda As New Queue(Of Object)
    Private errore As Exception
    Private WithEvents risponditore As Timer
    ''' <summary>
    ''' The texts of the message boxes answered so far, in order.
    ''' </summary>
    Public Messaggi As New List(Of String)

    Public ReadOnly Property Cartella As String
        Get
            Return Application.StartupPath
        End Get
    End Property

    Public ReadOnly Property Principale As zalmeVik.frmCalveTix
        Get
            Return zalmeVik.My.MyProject.Forms.frmCalveTix
        End Get
    End Property

    ''' <summary>
    ''' Empties the DB folder and the work files, then shows the main window, whose Load fills the
    ''' tree; each name given becomes a database through the Add Database button.
    ''' </summary>
    Public Function Avvia(ParamArray strDB() As String) As zalmeVik.frmCalveTix
        If Directory.Exists(Cartella & "/DB") Then Directory.Delete(Cartella & "/DB", True)
        For Each strFile As String In Directory.GetFiles(Cartella, "TEMPIMG*")
            File.Delete(strFile)
        Next
        Principale.Show()
        Application.DoEvents()
        For Each strNome As String In strDB
            Premi(Principale, "btnAggDB", Sub(f As zalmeVik.frmInsDB)
                                               f.txtNomeDB.Text = strNome
                                               Premi(f, "btnCrea")
                                           End Sub)
        Next
        Return Principale
    End Function

    ''' <summary>
    ''' Runs the Click handler of a button of the form, answering in order the dialogs it opens:
    ''' a DialogResult closes a message box, a String is the file that a file dialog picks, and an
    ''' action receives any other dialog.
    ''' </summary>
    Public Sub Premi(ByVal form As Control, ByVal strPulsante As String, ParamArray risposte() As Object)
        Esegui(Sub() GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(leggi(form, strPulsante), {EventArgs.Empty}), risposte)
    End Sub

    ''' <summary>
    ''' Runs the action, answering the dialogs it opens as Premi does.
    ''' </summary>
    Public Sub Esegui(ByVal azione As Action, ParamArray risposte() As Object)
        For Each risposta As Object In risposte
            coda.Enqueue(risposta)
        Next
        If risponditore Is Nothing Then
            risponditore = New Timer With {.Interval = 50}
            risponditore.Start()
        End If
        azione()
        Application.DoEvents()
        If errore IsNot Nothing Then
            Dim ex As Exception = errore
            errore = Nothing
            Throw ex
        End If
        Assert.True(coda.Count = 0, coda.Count & " dialoghi attesi non sono comparsi")
    End Sub

    Private Sub risponditore_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles risponditore.Tick
        If coda.Count = 0 Then Exit Sub
        Dim dialogo As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not f.GetType.Name.StartsWith("frmLoad") AndAlso Not f.GetType.Name.StartsWith("frmRipara"))
        If dialogo Is Nothing Then Exit Sub
        Dim risposta As Object = coda.Dequeue()
        If dialogo.GetType.Name = "MessageBoxForm" Then Messaggi.Add(CStr(leggi(dialogo, "msgbox_text")))
        ' The answer runs after this tick: a timer does not tick again inside its own handler.
        dialogo.BeginInvoke(New Action(Of Form, Object)(AddressOf rispondi), dialogo, risposta)
    End Sub

    ''' <summary>
    ''' A failure inside an answer closes the dialog and is thrown again by Esegui.
    ''' </summary>
    Private Sub rispondi(ByVal dialogo As Form, ByVal risposta As Object)
        Try
            rispondiA(dialogo, risposta)
        Catch ex As Exception
            If errore Is Nothing Then errore = If(TypeOf ex Is TargetInvocationException, ex.InnerException, ex)
            If Not dialogo.IsDisposed Then dialogo.Close()
        End Try
    End Sub

    Private Sub rispondiA(ByVal dialogo As Form, ByVal risposta As Object)
        If TypeOf risposta Is DialogResult Then
            dialogo.DialogResult = CType(risposta, DialogResult)
        ElseIf TypeOf risposta Is String Then
            Dim dialogoFile As Object = leggi(dialogo, "owner")
            CType(leggi(dialogoFile, "fileNameComboBox"), ComboBox).Text = CStr(risposta)
            CType(leggi(dialogoFile, "openSaveButton"), Button).PerformClick()
        Else
            CType(risposta, [Delegate]).DynamicInvoke(dialogo)
        End If
    End Sub

    ''' <summary>
    ''' A field of the object, public or not (a WithEvents one too), searched up its class hierarchy.
    ''' </summary>
    Public Function leggi(ByVal oggetto As Object, ByVal strCampo As String) As Object
        Dim tipo As Type = oggetto.GetType
        Do
            Dim campo As FieldInfo = If(tipo.GetField(strCampo, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance),
                                        tipo.GetField("_" & strCampo, BindingFlags.NonPublic Or BindingFlags.Instance))
            If campo IsNot Nothing Then Return campo.GetValue(oggetto)
            tipo = tipo.BaseType
        Loop
    End Function

    ''' <summary>
    ''' The rows of a query on the database file DB\strDB.dod, read with SQLite itself.
    ''' </summary>
    Public Function Sql(ByVal strDB As String, ByVal strQuery As String) As DataTable
        Dim tabella As New DataTable
        Using conn As New SqliteConnection("Data Source=" & Cartella & "/DB/" & strDB & ".dod"), adattatore As New SqliteDataAdapter(strQuery, conn)
            adattatore.Fill(tabella)
        End Using
        Return tabella
    End Function

    ''' <summary>
    ''' The node under the root with that text, or under it the folder with that text.
    ''' </summary>
    Public Function Nodo(ByVal strDB As String, Optional ByVal strCartella As String = Nothing) As TreeNode
        Dim nodoDB As TreeNode = Principale.albero.Nodes(0).Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = strDB)
        If strCartella Is Nothing Then Return nodoDB
        Return nodoDB.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = strCartella)
    End Function

    ''' <summary>
    ''' Selects the database node and adds a folder through the Add Folder button.
    ''' </summary>
    Public Function NuovaCartella(ByVal strDB As String, ByVal strCartella As String) As TreeNode
        Principale.albero.SelectedNode = Nodo(strDB)
        Premi(Principale, "btnAggCartella", Sub(f As zalmeVik.frmInsCartella)
                                                 f.txtNomeCartella.Text = strCartella
                                                 Premi(f, "btnCrea")
                                             End Sub)
        Return Nodo(strDB, strCartella)
    End Function

    ''' <summary>
    ''' Selects the folder and adds a document with that subject through the Add Document button.
    ''' </summary>
    Public Sub NuovoDocumento(ByVal nodoCartella As TreeNode, ByVal strOggetto As String)
        Principale.albero.SelectedNode = nodoCartella
        Premi(Principale, "btnAggDoc", Sub(f As zalmeVik.frmInsDocumento)
                                            f.txtOggetto.Text = strOggetto
                                            Premi(f, "btnSalva")
                                        End Sub)
    End Sub

    ''' <summary>
    ''' Drops the grid's row on the folder node, as the right button's drag does, and answers Yes
    ''' to the question.
    ''' </summary>
    Public Sub Trascina(ByVal intRiga As Integer, ByVal nodoDestinazione As TreeNode)
        Principale.albero.ExpandAll()
        Application.DoEvents()
        Dim punto As Point = Principale.albero.PointToScreen(New Point(nodoDestinazione.Bounds.X + 5, nodoDestinazione.Bounds.Y + 5))
        Dim dati As New DataObject(GetType(DataRowView).FullName, Griglia.DefaultView(intRiga))
        Dim trascina As MethodInfo = GetType(zalmeVik.frmCalveTix).GetMethod("albero_DragDrop", BindingFlags.NonPublic Or BindingFlags.Instance)
        Esegui(Sub() trascina.Invoke(Principale, {Principale.albero, New DragEventArgs(dati, 0, punto.X, punto.Y, DragDropEffects.Link, DragDropEffects.Link)}), DialogResult.Yes)
    End Sub

    ''' <summary>
    ''' The rows that the main grid shows.
    ''' </summary>
    Public Function Griglia() As DataTable
        Return CType(Principale.griglia.DataSource, DataSet).Tables("Tabella")
    End Function
End Module

''' <summary>
''' PDF files for the document window's tests, made and read with Ghostscript.
''' </summary>
Public Module Pdf
    ''' <summary>
    ''' A PDF in the program's folder with one page for each text given, that text on it.
    ''' </summary>
    Public Function CreaPdf(ByVal strNome As String, ParamArray strPagine() As String) As String
        Dim strFile As String = Cartella & "/" & strNome & ".pdf"
        Dim sbPs As New System.Text.StringBuilder
        For Each strPagina As String In strPagine
            sbPs.Append("/Helvetica findfont 60 scalefont setfont 100 400 moveto (" & strPagina & ") show showpage ")
        Next
        Gs("-sDEVICE=pdfwrite -sOutputFile=""" & strFile & """ -c """ & sbPs.ToString & """")
        Return strFile
    End Function

    ''' <summary>
    ''' The texts of the pages of a PDF file, in page order.
    ''' </summary>
    Public Function Pagine(ByVal strFile As String) As String()
        Return Gs("-sDEVICE=txtwrite -sOutputFile=- """ & strFile & """").Split({" "c, ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>
    ''' The texts of the pages of the PDF stored for a document in DB\strDB.dod; none without one.
    ''' </summary>
    Public Function PagineMemorizzate(ByVal strDB As String, ByVal lngDocumento As Long) As String()
        Dim righe As DataTable = Sql(strDB, "SELECT Immagine FROM Immagini WHERE IDDocumento = " & lngDocumento)
        If righe.Rows.Count = 0 Then Return {}
        Assert.Equal(1, righe.Rows.Count)
        File.WriteAllBytes(Cartella & "/memorizzato.pdf", CType(righe.Rows(0)(0), Byte()))
        Return Pagine(Cartella & "/memorizzato.pdf")
    End Function

    Private Function Gs(ByVal strArgomenti As String) As String
        Dim psi As New ProcessStartInfo("gs", "-q -dNOPAUSE -dBATCH -dSAFER " & strArgomenti)
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        Using p As Process = Process.Start(psi)
            Dim strUscita As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return strUscita
        End Using
    End Function

    ''' <summary>
    ''' A new database Casa with the folder Bollette and its document Luce, whose window is opened.
    ''' </summary>
    Public Function ApriNuovoDocumento() As zalmeVik.winScan
        Avvia("Casa")
        Dim nodoBollette As TreeNode = NuovaCartella("Casa", "Bollette")
        NuovoDocumento(nodoBollette, "Luce")
        Principale.albero.SelectedNode = nodoBollette
        Return ApriDocumento(0)
    End Function

    ''' <summary>
    ''' Opens the document window of the grid's row with the row's button, as the user does.
    ''' </summary>
    Public Function ApriDocumento(ByVal intRiga As Integer) As zalmeVik.winScan
        Principale.griglia.Rows(intRiga).Selected = True
        GetType(zalmeVik.frmCalveTix).GetMethod("griglia_CellContentClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Principale, {Principale.griglia, New DataGridViewCellEventArgs(9, intRiga)})
        Application.DoEvents()
        Return Principale.xWinForm
    End Function
End Module
