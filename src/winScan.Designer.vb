<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class winScan
    Inherits System.Windows.Forms.Form

    'Richiesto da Progettazione Windows Form
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata mediante Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(winScan))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.btnEliminaPagina = New System.Windows.Forms.Button
        Me.btnPdf = New System.Windows.Forms.Button
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.lblIdRec = New System.Windows.Forms.Label
        Me.lblTipoProto = New System.Windows.Forms.Label
        Me.btnAcquisisci = New System.Windows.Forms.Button
        Me.listaImmagini = New System.Windows.Forms.ImageList(Me.components)
        Me.btnSetScanner = New System.Windows.Forms.Button
        Me.optDaScanner = New System.Windows.Forms.RadioButton
        Me.optDaFile = New System.Windows.Forms.RadioButton
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.optNuovo = New System.Windows.Forms.RadioButton
        Me.optRiacquisisci = New System.Windows.Forms.RadioButton
        Me.optAccoda = New System.Windows.Forms.RadioButton
        Me.optInserisci = New System.Windows.Forms.RadioButton
        Me.btnEmail = New System.Windows.Forms.Button
        Me.btnExit = New System.Windows.Forms.Button
        Me.listaImmagini2 = New System.Windows.Forms.ImageList(Me.components)
        Me.finestraDialogo = New System.Windows.Forms.OpenFileDialog
        Me.tipTool = New System.Windows.Forms.ToolTip(Me.components)
        Me.finestraDialogoSave = New System.Windows.Forms.SaveFileDialog
        Me.pdfViewer = New zalmeVik.UserControlPDFViewer
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox6)
        Me.GroupBox1.Controls.Add(Me.GroupBox4)
        Me.GroupBox1.Controls.Add(Me.btnEmail)
        Me.GroupBox1.Controls.Add(Me.btnExit)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(131, 727)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.btnEliminaPagina)
        Me.GroupBox6.Controls.Add(Me.btnPdf)
        Me.GroupBox6.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox6.Location = New System.Drawing.Point(3, 587)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(125, 137)
        Me.GroupBox6.TabIndex = 8
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Utilità"
        '
        'btnEliminaPagina
        '
        Me.btnEliminaPagina.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEliminaPagina.ImageKey = "Untitled (66).ico"
        Me.btnEliminaPagina.ImageList = Me.listaImmagini
        Me.btnEliminaPagina.Location = New System.Drawing.Point(6, 30)
        Me.btnEliminaPagina.Name = "btnEliminaPagina"
        Me.btnEliminaPagina.Size = New System.Drawing.Size(100, 46)
        Me.btnEliminaPagina.TabIndex = 8
        Me.btnEliminaPagina.Text = "Eli&mina Pag."
        Me.btnEliminaPagina.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.tipTool.SetToolTip(Me.btnEliminaPagina, "Elimina la pagina corrente")
        Me.btnEliminaPagina.UseVisualStyleBackColor = True
        '
        'btnPdf
        '
        Me.btnPdf.Image = My.Resources.Resources.pdf
        Me.btnPdf.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPdf.Location = New System.Drawing.Point(7, 82)
        Me.btnPdf.Name = "btnPdf"
        Me.btnPdf.Size = New System.Drawing.Size(100, 46)
        Me.btnPdf.TabIndex = 7
        Me.btnPdf.Text = "Esporta &Pdf"
        Me.btnPdf.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.tipTool.SetToolTip(Me.btnPdf, "Esporta l'immagine corrente in un fil Pdf")
        Me.btnPdf.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.lblIdRec)
        Me.GroupBox4.Controls.Add(Me.lblTipoProto)
        Me.GroupBox4.Controls.Add(Me.btnAcquisisci)
        Me.GroupBox4.Controls.Add(Me.btnSetScanner)
        Me.GroupBox4.Controls.Add(Me.optDaScanner)
        Me.GroupBox4.Controls.Add(Me.optDaFile)
        Me.GroupBox4.Controls.Add(Me.GroupBox5)
        Me.GroupBox4.Location = New System.Drawing.Point(10, 17)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(119, 294)
        Me.GroupBox4.TabIndex = 3
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Acquisisci"
        '
        'lblIdRec
        '
        Me.lblIdRec.AutoSize = True
        Me.lblIdRec.Location = New System.Drawing.Point(98, 40)
        Me.lblIdRec.Name = "lblIdRec"
        Me.lblIdRec.Size = New System.Drawing.Size(0, 13)
        Me.lblIdRec.TabIndex = 6
        Me.lblIdRec.Visible = False
        '
        'lblTipoProto
        '
        Me.lblTipoProto.AutoSize = True
        Me.lblTipoProto.Location = New System.Drawing.Point(84, 19)
        Me.lblTipoProto.Name = "lblTipoProto"
        Me.lblTipoProto.Size = New System.Drawing.Size(0, 13)
        Me.lblTipoProto.TabIndex = 5
        Me.lblTipoProto.Visible = False
        '
        'btnAcquisisci
        '
        Me.btnAcquisisci.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAcquisisci.ImageIndex = 74
        Me.btnAcquisisci.ImageList = Me.listaImmagini
        Me.btnAcquisisci.Location = New System.Drawing.Point(9, 241)
        Me.btnAcquisisci.Name = "btnAcquisisci"
        Me.btnAcquisisci.Size = New System.Drawing.Size(100, 46)
        Me.btnAcquisisci.TabIndex = 4
        Me.btnAcquisisci.Text = "&Acqusisci"
        Me.btnAcquisisci.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.tipTool.SetToolTip(Me.btnAcquisisci, "Acquisisci il documento")
        Me.btnAcquisisci.UseVisualStyleBackColor = True
        '
        'listaImmagini
        '
        Me.listaImmagini.ImageStream = CType(resources.GetObject("listaImmagini.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.listaImmagini.TransparentColor = System.Drawing.Color.Transparent
        Me.listaImmagini.Images.SetKeyName(0, "")
        Me.listaImmagini.Images.SetKeyName(1, "")
        Me.listaImmagini.Images.SetKeyName(2, "")
        Me.listaImmagini.Images.SetKeyName(3, "")
        Me.listaImmagini.Images.SetKeyName(4, "")
        Me.listaImmagini.Images.SetKeyName(5, "")
        Me.listaImmagini.Images.SetKeyName(6, "")
        Me.listaImmagini.Images.SetKeyName(7, "")
        Me.listaImmagini.Images.SetKeyName(8, "")
        Me.listaImmagini.Images.SetKeyName(9, "")
        Me.listaImmagini.Images.SetKeyName(10, "")
        Me.listaImmagini.Images.SetKeyName(11, "")
        Me.listaImmagini.Images.SetKeyName(12, "")
        Me.listaImmagini.Images.SetKeyName(13, "")
        Me.listaImmagini.Images.SetKeyName(14, "")
        Me.listaImmagini.Images.SetKeyName(15, "")
        Me.listaImmagini.Images.SetKeyName(16, "")
        Me.listaImmagini.Images.SetKeyName(17, "")
        Me.listaImmagini.Images.SetKeyName(18, "")
        Me.listaImmagini.Images.SetKeyName(19, "")
        Me.listaImmagini.Images.SetKeyName(20, "")
        Me.listaImmagini.Images.SetKeyName(21, "")
        Me.listaImmagini.Images.SetKeyName(22, "")
        Me.listaImmagini.Images.SetKeyName(23, "")
        Me.listaImmagini.Images.SetKeyName(24, "")
        Me.listaImmagini.Images.SetKeyName(25, "")
        Me.listaImmagini.Images.SetKeyName(26, "")
        Me.listaImmagini.Images.SetKeyName(27, "")
        Me.listaImmagini.Images.SetKeyName(28, "")
        Me.listaImmagini.Images.SetKeyName(29, "")
        Me.listaImmagini.Images.SetKeyName(30, "")
        Me.listaImmagini.Images.SetKeyName(31, "")
        Me.listaImmagini.Images.SetKeyName(32, "")
        Me.listaImmagini.Images.SetKeyName(33, "")
        Me.listaImmagini.Images.SetKeyName(34, "")
        Me.listaImmagini.Images.SetKeyName(35, "")
        Me.listaImmagini.Images.SetKeyName(36, "")
        Me.listaImmagini.Images.SetKeyName(37, "")
        Me.listaImmagini.Images.SetKeyName(38, "")
        Me.listaImmagini.Images.SetKeyName(39, "")
        Me.listaImmagini.Images.SetKeyName(40, "")
        Me.listaImmagini.Images.SetKeyName(41, "")
        Me.listaImmagini.Images.SetKeyName(42, "")
        Me.listaImmagini.Images.SetKeyName(43, "")
        Me.listaImmagini.Images.SetKeyName(44, "")
        Me.listaImmagini.Images.SetKeyName(45, "")
        Me.listaImmagini.Images.SetKeyName(46, "")
        Me.listaImmagini.Images.SetKeyName(47, "")
        Me.listaImmagini.Images.SetKeyName(48, "")
        Me.listaImmagini.Images.SetKeyName(49, "")
        Me.listaImmagini.Images.SetKeyName(50, "")
        Me.listaImmagini.Images.SetKeyName(51, "")
        Me.listaImmagini.Images.SetKeyName(52, "")
        Me.listaImmagini.Images.SetKeyName(53, "")
        Me.listaImmagini.Images.SetKeyName(54, "")
        Me.listaImmagini.Images.SetKeyName(55, "")
        Me.listaImmagini.Images.SetKeyName(56, "")
        Me.listaImmagini.Images.SetKeyName(57, "")
        Me.listaImmagini.Images.SetKeyName(58, "")
        Me.listaImmagini.Images.SetKeyName(59, "")
        Me.listaImmagini.Images.SetKeyName(60, "")
        Me.listaImmagini.Images.SetKeyName(61, "")
        Me.listaImmagini.Images.SetKeyName(62, "")
        Me.listaImmagini.Images.SetKeyName(63, "")
        Me.listaImmagini.Images.SetKeyName(64, "")
        Me.listaImmagini.Images.SetKeyName(65, "")
        Me.listaImmagini.Images.SetKeyName(66, "")
        Me.listaImmagini.Images.SetKeyName(67, "")
        Me.listaImmagini.Images.SetKeyName(68, "")
        Me.listaImmagini.Images.SetKeyName(69, "")
        Me.listaImmagini.Images.SetKeyName(70, "")
        Me.listaImmagini.Images.SetKeyName(71, "")
        Me.listaImmagini.Images.SetKeyName(72, "")
        Me.listaImmagini.Images.SetKeyName(73, "Untitled (66).ico")
        Me.listaImmagini.Images.SetKeyName(74, "AlienAqua scanner 2.ico")
        '
        'btnSetScanner
        '
        Me.btnSetScanner.Enabled = False
        Me.btnSetScanner.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSetScanner.ImageIndex = 64
        Me.btnSetScanner.ImageList = Me.listaImmagini
        Me.btnSetScanner.Location = New System.Drawing.Point(9, 75)
        Me.btnSetScanner.Name = "btnSetScanner"
        Me.btnSetScanner.Size = New System.Drawing.Size(100, 40)
        Me.btnSetScanner.TabIndex = 3
        Me.btnSetScanner.Text = "&Seleziona Scanner"
        Me.btnSetScanner.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.tipTool.SetToolTip(Me.btnSetScanner, "Seleziona uno Scanner ")
        Me.btnSetScanner.UseVisualStyleBackColor = True
        '
        'optDaScanner
        '
        Me.optDaScanner.AutoSize = True
        Me.optDaScanner.Location = New System.Drawing.Point(9, 52)
        Me.optDaScanner.Name = "optDaScanner"
        Me.optDaScanner.Size = New System.Drawing.Size(82, 17)
        Me.optDaScanner.TabIndex = 2
        Me.optDaScanner.Text = "Da Scanner"
        Me.tipTool.SetToolTip(Me.optDaScanner, "Acquisisci un documento da Scanner")
        Me.optDaScanner.UseVisualStyleBackColor = True
        '
        'optDaFile
        '
        Me.optDaFile.AutoSize = True
        Me.optDaFile.Checked = True
        Me.optDaFile.Location = New System.Drawing.Point(9, 29)
        Me.optDaFile.Name = "optDaFile"
        Me.optDaFile.Size = New System.Drawing.Size(58, 17)
        Me.optDaFile.TabIndex = 1
        Me.optDaFile.TabStop = True
        Me.optDaFile.Text = "Da File"
        Me.tipTool.SetToolTip(Me.optDaFile, "Acquisisci un documento da File")
        Me.optDaFile.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.optNuovo)
        Me.GroupBox5.Controls.Add(Me.optRiacquisisci)
        Me.GroupBox5.Controls.Add(Me.optAccoda)
        Me.GroupBox5.Controls.Add(Me.optInserisci)
        Me.GroupBox5.Location = New System.Drawing.Point(9, 121)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(100, 114)
        Me.GroupBox5.TabIndex = 0
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Parametri"
        '
        'optNuovo
        '
        Me.optNuovo.AutoSize = True
        Me.optNuovo.Checked = True
        Me.optNuovo.Location = New System.Drawing.Point(12, 85)
        Me.optNuovo.Name = "optNuovo"
        Me.optNuovo.Size = New System.Drawing.Size(57, 17)
        Me.optNuovo.TabIndex = 3
        Me.optNuovo.TabStop = True
        Me.optNuovo.Text = "Nuovo"
        Me.tipTool.SetToolTip(Me.optNuovo, "Acquisisci un nuovo documento")
        Me.optNuovo.UseVisualStyleBackColor = True
        '
        'optRiacquisisci
        '
        Me.optRiacquisisci.AutoSize = True
        Me.optRiacquisisci.Location = New System.Drawing.Point(12, 62)
        Me.optRiacquisisci.Name = "optRiacquisisci"
        Me.optRiacquisisci.Size = New System.Drawing.Size(81, 17)
        Me.optRiacquisisci.TabIndex = 2
        Me.optRiacquisisci.Text = "Riacquisisci"
        Me.tipTool.SetToolTip(Me.optRiacquisisci, "Riacquisisci la pagina corrente")
        Me.optRiacquisisci.UseVisualStyleBackColor = True
        '
        'optAccoda
        '
        Me.optAccoda.AutoSize = True
        Me.optAccoda.Location = New System.Drawing.Point(12, 39)
        Me.optAccoda.Name = "optAccoda"
        Me.optAccoda.Size = New System.Drawing.Size(62, 17)
        Me.optAccoda.TabIndex = 1
        Me.optAccoda.Text = "Accoda"
        Me.tipTool.SetToolTip(Me.optAccoda, "Accoda tutte le pagine del documento in fondo")
        Me.optAccoda.UseVisualStyleBackColor = True
        '
        'optInserisci
        '
        Me.optInserisci.AutoSize = True
        Me.optInserisci.Location = New System.Drawing.Point(12, 16)
        Me.optInserisci.Name = "optInserisci"
        Me.optInserisci.Size = New System.Drawing.Size(63, 17)
        Me.optInserisci.TabIndex = 0
        Me.optInserisci.Text = "Inserisci"
        Me.tipTool.SetToolTip(Me.optInserisci, "Inserisci le pagine acquisite dopo la pagina corrente")
        Me.optInserisci.UseVisualStyleBackColor = True
        '
        'btnEmail
        '
        Me.btnEmail.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEmail.ImageIndex = 21
        Me.btnEmail.ImageList = Me.listaImmagini
        Me.btnEmail.Location = New System.Drawing.Point(19, 317)
        Me.btnEmail.Name = "btnEmail"
        Me.btnEmail.Size = New System.Drawing.Size(100, 46)
        Me.btnEmail.TabIndex = 3
        Me.btnEmail.Text = "&E-Mail"
        Me.btnEmail.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.tipTool.SetToolTip(Me.btnEmail, "Invia per E-Mail il documento corrente")
        Me.btnEmail.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExit.ImageIndex = 62
        Me.btnExit.ImageList = Me.listaImmagini
        Me.btnExit.Location = New System.Drawing.Point(19, 369)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(100, 46)
        Me.btnExit.TabIndex = 5
        Me.btnExit.Text = "&Uscita"
        Me.btnExit.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.tipTool.SetToolTip(Me.btnExit, "Esce dalla gestione dei documenti e memorizza")
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'listaImmagini2
        '
        Me.listaImmagini2.ImageStream = CType(resources.GetObject("listaImmagini2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.listaImmagini2.TransparentColor = System.Drawing.Color.Transparent
        Me.listaImmagini2.Images.SetKeyName(0, "3floppy_unmount.ico")
        Me.listaImmagini2.Images.SetKeyName(1, "7.ico")
        Me.listaImmagini2.Images.SetKeyName(2, "Access43535.ico")
        Me.listaImmagini2.Images.SetKeyName(3, "book.ico")
        Me.listaImmagini2.Images.SetKeyName(4, "BOOKS6.ICO")
        Me.listaImmagini2.Images.SetKeyName(5, "button_cancel.ico")
        Me.listaImmagini2.Images.SetKeyName(6, "button_ok.ico")
        Me.listaImmagini2.Images.SetKeyName(7, "CAD3.ICO")
        Me.listaImmagini2.Images.SetKeyName(8, "calc.ico")
        Me.listaImmagini2.Images.SetKeyName(9, "CALC3.ICO")
        Me.listaImmagini2.Images.SetKeyName(10, "Calendar.ico")
        Me.listaImmagini2.Images.SetKeyName(11, "CALENDR1.ICO")
        Me.listaImmagini2.Images.SetKeyName(12, "Clipboard.ico")
        Me.listaImmagini2.Images.SetKeyName(13, "Clock.ico")
        Me.listaImmagini2.Images.SetKeyName(14, "Community Help.ico")
        Me.listaImmagini2.Images.SetKeyName(15, "configure.ico")
        Me.listaImmagini2.Images.SetKeyName(16, "control panel.ico")
        Me.listaImmagini2.Images.SetKeyName(17, "Corel Designer Icon.ico")
        Me.listaImmagini2.Images.SetKeyName(18, "decrypted.ico")
        Me.listaImmagini2.Images.SetKeyName(19, "easymoblog.ico")
        Me.listaImmagini2.Images.SetKeyName(20, "edit.ico")
        Me.listaImmagini2.Images.SetKeyName(21, "E-mail.ico")
        Me.listaImmagini2.Images.SetKeyName(22, "Entire Network.ico")
        Me.listaImmagini2.Images.SetKeyName(23, "exit.ico")
        Me.listaImmagini2.Images.SetKeyName(24, "find.ico")
        Me.listaImmagini2.Images.SetKeyName(25, "floopy.ico")
        Me.listaImmagini2.Images.SetKeyName(26, "Floppy.ico")
        Me.listaImmagini2.Images.SetKeyName(27, "Floppy 2.ico")
        Me.listaImmagini2.Images.SetKeyName(28, "Floppy 5.ico")
        Me.listaImmagini2.Images.SetKeyName(29, "Floppy_Drive.ico")
        Me.listaImmagini2.Images.SetKeyName(30, "KEY.ICO")
        Me.listaImmagini2.Images.SetKeyName(31, "Lock.ico")
        Me.listaImmagini2.Images.SetKeyName(32, "password.ico")
        Me.listaImmagini2.Images.SetKeyName(33, "PCLIP1.ICO")
        Me.listaImmagini2.Images.SetKeyName(34, "PENCIL1.ICO")
        Me.listaImmagini2.Images.SetKeyName(35, "PENCIL7.ICO")
        Me.listaImmagini2.Images.SetKeyName(36, "PRINT3.ICO")
        Me.listaImmagini2.Images.SetKeyName(37, "PRINT4.ICO")
        Me.listaImmagini2.Images.SetKeyName(38, "PRINT5.ICO")
        Me.listaImmagini2.Images.SetKeyName(39, "PRINT7.ICO")
        Me.listaImmagini2.Images.SetKeyName(40, "Print8.ico")
        Me.listaImmagini2.Images.SetKeyName(41, "printer1.ico")
        Me.listaImmagini2.Images.SetKeyName(42, "printer 2.ico")
        Me.listaImmagini2.Images.SetKeyName(43, "Printer 3.ico")
        Me.listaImmagini2.Images.SetKeyName(44, "quick_restart.ico")
        Me.listaImmagini2.Images.SetKeyName(45, "Search.ico")
        Me.listaImmagini2.Images.SetKeyName(46, "shovel.ico")
        Me.listaImmagini2.Images.SetKeyName(47, "Telescope.ico")
        Me.listaImmagini2.Images.SetKeyName(48, "the advance.ico")
        Me.listaImmagini2.Images.SetKeyName(49, "toilet paper.ico")
        Me.listaImmagini2.Images.SetKeyName(50, "TRASH2.ICO")
        Me.listaImmagini2.Images.SetKeyName(51, "Untitled (24).ico")
        Me.listaImmagini2.Images.SetKeyName(52, "Untitled (35).ico")
        Me.listaImmagini2.Images.SetKeyName(53, "Untitled (53).ico")
        Me.listaImmagini2.Images.SetKeyName(54, "Untitled (72).ico")
        Me.listaImmagini2.Images.SetKeyName(55, "vcalendar.ico")
        Me.listaImmagini2.Images.SetKeyName(56, "worker.ico")
        Me.listaImmagini2.Images.SetKeyName(57, "WRITE1.ICO")
        Me.listaImmagini2.Images.SetKeyName(58, "2leftarrow.ico")
        Me.listaImmagini2.Images.SetKeyName(59, "2rightarrow.ico")
        Me.listaImmagini2.Images.SetKeyName(60, "edit_add.ico")
        Me.listaImmagini2.Images.SetKeyName(61, "edit_remove.ico")
        Me.listaImmagini2.Images.SetKeyName(62, "Exit2.ico")
        Me.listaImmagini2.Images.SetKeyName(63, "scanner.ico")
        Me.listaImmagini2.Images.SetKeyName(64, "Cardgame.ico")
        Me.listaImmagini2.Images.SetKeyName(65, "Search2.ico")
        Me.listaImmagini2.Images.SetKeyName(66, "Adobe Reader.png")
        Me.listaImmagini2.Images.SetKeyName(67, "acrobat.png")
        Me.listaImmagini2.Images.SetKeyName(68, "acroread.png")
        '
        'finestraDialogo
        '
        Me.finestraDialogo.Title = "Apri un File TIF"
        '
        'finestraDialogoSave
        '
        Me.finestraDialogoSave.Title = "Esporta in Pdf"
        '
        'pdfViewer
        '
        Me.pdfViewer.CurrentPage = 0
        Me.pdfViewer.CurrentZoom = 0
        Me.pdfViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pdfViewer.FileName = Nothing
        Me.pdfViewer.Location = New System.Drawing.Point(131, 0)
        Me.pdfViewer.Name = "pdfViewer"
        Me.pdfViewer.NumberOfPages = 0
        Me.pdfViewer.PdfFileName = Nothing
        Me.pdfViewer.Size = New System.Drawing.Size(586, 727)
        Me.pdfViewer.TabIndex = 1
        '
        'winScan
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(717, 727)
        Me.ControlBox = False
        Me.Controls.Add(Me.pdfViewer)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "winScan"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Trattamento Documenti"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents btnEmail As System.Windows.Forms.Button
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents optAccoda As System.Windows.Forms.RadioButton
    Friend WithEvents optInserisci As System.Windows.Forms.RadioButton
    Friend WithEvents optNuovo As System.Windows.Forms.RadioButton
    Friend WithEvents optRiacquisisci As System.Windows.Forms.RadioButton
    Friend WithEvents optDaScanner As System.Windows.Forms.RadioButton
    Friend WithEvents optDaFile As System.Windows.Forms.RadioButton
    Friend WithEvents btnAcquisisci As System.Windows.Forms.Button
    Friend WithEvents btnSetScanner As System.Windows.Forms.Button
    Friend WithEvents finestraDialogo As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblTipoProto As System.Windows.Forms.Label
    Friend WithEvents lblIdRec As System.Windows.Forms.Label
    Friend WithEvents listaImmagini As System.Windows.Forms.ImageList
    Friend WithEvents listaImmagini2 As System.Windows.Forms.ImageList
    Friend WithEvents tipTool As System.Windows.Forms.ToolTip
    Friend WithEvents finestraDialogoSave As System.Windows.Forms.SaveFileDialog
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents btnPdf As System.Windows.Forms.Button
    Friend WithEvents pdfViewer As zalmeVik.UserControlPDFViewer
    Friend WithEvents btnEliminaPagina As System.Windows.Forms.Button
End Class
