<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCalveTix
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCalveTix))
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.splitPannelli = New System.Windows.Forms.SplitContainer
        Me.albero = New System.Windows.Forms.TreeView
        Me.listaImmagini32 = New System.Windows.Forms.ImageList(Me.components)
        Me.pannelloAltoSx = New System.Windows.Forms.Panel
        Me.btnRicercaAlbero = New System.Windows.Forms.Button
        Me.listaImmagini16 = New System.Windows.Forms.ImageList(Me.components)
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtRicercaAlbero = New System.Windows.Forms.TextBox
        Me.btnRefresh = New System.Windows.Forms.Button
        Me.btnTogCartella = New System.Windows.Forms.Button
        Me.btnAggCartella = New System.Windows.Forms.Button
        Me.btnTogDB = New System.Windows.Forms.Button
        Me.btnAggDB = New System.Windows.Forms.Button
        Me.griglia = New System.Windows.Forms.DataGridView
        Me.pannelloAltoDx = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnEsci = New System.Windows.Forms.Button
        Me.btnRipara = New System.Windows.Forms.Button
        Me.btnRefreshGriglia = New System.Windows.Forms.Button
        Me.btnTogDoc = New System.Windows.Forms.Button
        Me.btnModDoc = New System.Windows.Forms.Button
        Me.btnAggDoc = New System.Windows.Forms.Button
        Me.btnInfo = New System.Windows.Forms.Button
        Me.toolTipBtn = New System.Windows.Forms.ToolTip(Me.components)
        Me.finestraDialogo = New System.Windows.Forms.OpenFileDialog
        Me.finestraDialogoSave = New System.Windows.Forms.SaveFileDialog
        Me.tempo = New System.Windows.Forms.Timer(Me.components)
        Me.splitPannelli.Panel1.SuspendLayout()
        Me.splitPannelli.Panel2.SuspendLayout()
        Me.splitPannelli.SuspendLayout()
        Me.pannelloAltoSx.SuspendLayout()
        CType(Me.griglia, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pannelloAltoDx.SuspendLayout()
        Me.SuspendLayout()
        '
        'splitPannelli
        '
        Me.splitPannelli.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitPannelli.Location = New System.Drawing.Point(0, 0)
        Me.splitPannelli.Name = "splitPannelli"
        '
        'splitPannelli.Panel1
        '
        Me.splitPannelli.Panel1.Controls.Add(Me.albero)
        Me.splitPannelli.Panel1.Controls.Add(Me.pannelloAltoSx)
        '
        'splitPannelli.Panel2
        '
        Me.splitPannelli.Panel2.Controls.Add(Me.griglia)
        Me.splitPannelli.Panel2.Controls.Add(Me.pannelloAltoDx)
        Me.splitPannelli.Size = New System.Drawing.Size(754, 410)
        Me.splitPannelli.SplitterDistance = 180
        Me.splitPannelli.SplitterWidth = 6
        Me.splitPannelli.TabIndex = 0
        '
        'albero
        '
        Me.albero.AllowDrop = True
        Me.albero.BackColor = System.Drawing.Color.White
        Me.albero.Dock = System.Windows.Forms.DockStyle.Fill
        Me.albero.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.albero.FullRowSelect = True
        Me.albero.ImageIndex = 0
        Me.albero.ImageList = Me.listaImmagini32
        Me.albero.Location = New System.Drawing.Point(0, 84)
        Me.albero.Name = "albero"
        Me.albero.SelectedImageIndex = 0
        Me.albero.Size = New System.Drawing.Size(180, 326)
        Me.albero.TabIndex = 1
        '
        'listaImmagini32
        '
        Me.listaImmagini32.ImageStream = CType(resources.GetObject("listaImmagini32.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.listaImmagini32.TransparentColor = System.Drawing.Color.Transparent
        Me.listaImmagini32.Images.SetKeyName(0, "dD2.jpg")
        Me.listaImmagini32.Images.SetKeyName(1, "db_add.ico")
        Me.listaImmagini32.Images.SetKeyName(2, "db_remove.ico")
        Me.listaImmagini32.Images.SetKeyName(3, "database.ico")
        Me.listaImmagini32.Images.SetKeyName(4, "fold green close.ico")
        Me.listaImmagini32.Images.SetKeyName(5, "green folder open.ico")
        Me.listaImmagini32.Images.SetKeyName(6, "refresh.ico")
        Me.listaImmagini32.Images.SetKeyName(7, "edit_add.ico")
        Me.listaImmagini32.Images.SetKeyName(8, "edit_remove.ico")
        Me.listaImmagini32.Images.SetKeyName(9, "info.ico")
        Me.listaImmagini32.Images.SetKeyName(10, "configure.ico")
        Me.listaImmagini32.Images.SetKeyName(11, "plus_symbol.png")
        Me.listaImmagini32.Images.SetKeyName(12, "tab_new.png")
        Me.listaImmagini32.Images.SetKeyName(13, "tab_remove.png")
        Me.listaImmagini32.Images.SetKeyName(14, "trashempty.png")
        Me.listaImmagini32.Images.SetKeyName(15, "tablet.png")
        Me.listaImmagini32.Images.SetKeyName(16, "kate.ico")
        Me.listaImmagini32.Images.SetKeyName(17, "PDF.png")
        Me.listaImmagini32.Images.SetKeyName(18, "Acorbat.png")
        Me.listaImmagini32.Images.SetKeyName(19, "acrobat.png")
        Me.listaImmagini32.Images.SetKeyName(20, "acroread.png")
        Me.listaImmagini32.Images.SetKeyName(21, "Adobe Reader.png")
        Me.listaImmagini32.Images.SetKeyName(22, "LaST (Cobalt) Acrobat.png")
        Me.listaImmagini32.Images.SetKeyName(23, "LaST (Cobalt) PDF File.png")
        Me.listaImmagini32.Images.SetKeyName(24, "exit.ico")
        Me.listaImmagini32.Images.SetKeyName(25, "lente.ico")
        Me.listaImmagini32.Images.SetKeyName(26, "find.png")
        '
        'pannelloAltoSx
        '
        Me.pannelloAltoSx.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pannelloAltoSx.Controls.Add(Me.btnRicercaAlbero)
        Me.pannelloAltoSx.Controls.Add(Me.Label1)
        Me.pannelloAltoSx.Controls.Add(Me.txtRicercaAlbero)
        Me.pannelloAltoSx.Controls.Add(Me.btnRefresh)
        Me.pannelloAltoSx.Controls.Add(Me.btnTogCartella)
        Me.pannelloAltoSx.Controls.Add(Me.btnAggCartella)
        Me.pannelloAltoSx.Controls.Add(Me.btnTogDB)
        Me.pannelloAltoSx.Controls.Add(Me.btnAggDB)
        Me.pannelloAltoSx.Dock = System.Windows.Forms.DockStyle.Top
        Me.pannelloAltoSx.Location = New System.Drawing.Point(0, 0)
        Me.pannelloAltoSx.Name = "pannelloAltoSx"
        Me.pannelloAltoSx.Size = New System.Drawing.Size(180, 84)
        Me.pannelloAltoSx.TabIndex = 0
        '
        'btnRicercaAlbero
        '
        Me.btnRicercaAlbero.ImageKey = "find.png"
        Me.btnRicercaAlbero.ImageList = Me.listaImmagini16
        Me.btnRicercaAlbero.Location = New System.Drawing.Point(268, 51)
        Me.btnRicercaAlbero.Name = "btnRicercaAlbero"
        Me.btnRicercaAlbero.Size = New System.Drawing.Size(25, 25)
        Me.btnRicercaAlbero.TabIndex = 7
        Me.btnRicercaAlbero.Text = "..."
        Me.toolTipBtn.SetToolTip(Me.btnRicercaAlbero, "Ricerca nell'albero")
        Me.btnRicercaAlbero.UseVisualStyleBackColor = True
        '
        'listaImmagini16
        '
        Me.listaImmagini16.ImageStream = CType(resources.GetObject("listaImmagini16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.listaImmagini16.TransparentColor = System.Drawing.Color.Transparent
        Me.listaImmagini16.Images.SetKeyName(0, "dD2.jpg")
        Me.listaImmagini16.Images.SetKeyName(1, "database.ico")
        Me.listaImmagini16.Images.SetKeyName(2, "fold green close.ico")
        Me.listaImmagini16.Images.SetKeyName(3, "green folder open.ico")
        Me.listaImmagini16.Images.SetKeyName(4, "lente.ico")
        Me.listaImmagini16.Images.SetKeyName(5, "find.png")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 59)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Ricerca nell'albero:"
        '
        'txtRicercaAlbero
        '
        Me.txtRicercaAlbero.Location = New System.Drawing.Point(112, 56)
        Me.txtRicercaAlbero.Name = "txtRicercaAlbero"
        Me.txtRicercaAlbero.Size = New System.Drawing.Size(150, 20)
        Me.txtRicercaAlbero.TabIndex = 5
        '
        'btnRefresh
        '
        Me.btnRefresh.ImageIndex = 6
        Me.btnRefresh.ImageList = Me.listaImmagini32
        Me.btnRefresh.Location = New System.Drawing.Point(215, 8)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(47, 42)
        Me.btnRefresh.TabIndex = 4
        Me.toolTipBtn.SetToolTip(Me.btnRefresh, "Rinfresca l'albero")
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'btnTogCartella
        '
        Me.btnTogCartella.ImageIndex = 8
        Me.btnTogCartella.ImageList = Me.listaImmagini32
        Me.btnTogCartella.Location = New System.Drawing.Point(164, 8)
        Me.btnTogCartella.Name = "btnTogCartella"
        Me.btnTogCartella.Size = New System.Drawing.Size(47, 42)
        Me.btnTogCartella.TabIndex = 3
        Me.toolTipBtn.SetToolTip(Me.btnTogCartella, "Elimina la Cartella selezionata")
        Me.btnTogCartella.UseVisualStyleBackColor = True
        '
        'btnAggCartella
        '
        Me.btnAggCartella.ImageIndex = 7
        Me.btnAggCartella.ImageList = Me.listaImmagini32
        Me.btnAggCartella.Location = New System.Drawing.Point(112, 8)
        Me.btnAggCartella.Name = "btnAggCartella"
        Me.btnAggCartella.Size = New System.Drawing.Size(47, 42)
        Me.btnAggCartella.TabIndex = 2
        Me.toolTipBtn.SetToolTip(Me.btnAggCartella, "Aggiungi una Cartella al Database corrente")
        Me.btnAggCartella.UseVisualStyleBackColor = True
        '
        'btnTogDB
        '
        Me.btnTogDB.ImageIndex = 2
        Me.btnTogDB.ImageList = Me.listaImmagini32
        Me.btnTogDB.Location = New System.Drawing.Point(59, 8)
        Me.btnTogDB.Name = "btnTogDB"
        Me.btnTogDB.Size = New System.Drawing.Size(47, 42)
        Me.btnTogDB.TabIndex = 1
        Me.btnTogDB.Text = "-"
        Me.toolTipBtn.SetToolTip(Me.btnTogDB, "Elimina Database in calveTix")
        Me.btnTogDB.UseVisualStyleBackColor = True
        '
        'btnAggDB
        '
        Me.btnAggDB.ImageIndex = 1
        Me.btnAggDB.ImageList = Me.listaImmagini32
        Me.btnAggDB.Location = New System.Drawing.Point(7, 8)
        Me.btnAggDB.Name = "btnAggDB"
        Me.btnAggDB.Size = New System.Drawing.Size(47, 42)
        Me.btnAggDB.TabIndex = 0
        Me.toolTipBtn.SetToolTip(Me.btnAggDB, "Aggiungi Database in calveTix")
        Me.btnAggDB.UseVisualStyleBackColor = True
        '
        'griglia
        '
        Me.griglia.AllowUserToAddRows = False
        Me.griglia.AllowUserToDeleteRows = False
        Me.griglia.AllowUserToOrderColumns = True
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.griglia.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle3
        Me.griglia.BackgroundColor = System.Drawing.Color.White
        Me.griglia.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.griglia.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Sunken
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.Blue
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.griglia.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.griglia.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.griglia.Dock = System.Windows.Forms.DockStyle.Fill
        Me.griglia.GridColor = System.Drawing.Color.Blue
        Me.griglia.Location = New System.Drawing.Point(0, 84)
        Me.griglia.MultiSelect = False
        Me.griglia.Name = "griglia"
        Me.griglia.ReadOnly = True
        Me.griglia.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Sunken
        Me.griglia.RowTemplate.DefaultCellStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.griglia.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.griglia.Size = New System.Drawing.Size(568, 326)
        Me.griglia.TabIndex = 2
        '
        'pannelloAltoDx
        '
        Me.pannelloAltoDx.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pannelloAltoDx.Controls.Add(Me.Label2)
        Me.pannelloAltoDx.Controls.Add(Me.btnEsci)
        Me.pannelloAltoDx.Controls.Add(Me.btnRipara)
        Me.pannelloAltoDx.Controls.Add(Me.btnRefreshGriglia)
        Me.pannelloAltoDx.Controls.Add(Me.btnTogDoc)
        Me.pannelloAltoDx.Controls.Add(Me.btnModDoc)
        Me.pannelloAltoDx.Controls.Add(Me.btnAggDoc)
        Me.pannelloAltoDx.Controls.Add(Me.btnInfo)
        Me.pannelloAltoDx.Dock = System.Windows.Forms.DockStyle.Top
        Me.pannelloAltoDx.Location = New System.Drawing.Point(0, 0)
        Me.pannelloAltoDx.Name = "pannelloAltoDx"
        Me.pannelloAltoDx.Size = New System.Drawing.Size(568, 84)
        Me.pannelloAltoDx.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(560, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Per spostare un documento in un'altra cartella effettuare Drag-Drop con il tasto d" & _
            "estro del mouse dalla riga alla cartella"
        '
        'btnEsci
        '
        Me.btnEsci.ImageIndex = 24
        Me.btnEsci.ImageList = Me.listaImmagini32
        Me.btnEsci.Location = New System.Drawing.Point(432, 8)
        Me.btnEsci.Name = "btnEsci"
        Me.btnEsci.Size = New System.Drawing.Size(47, 42)
        Me.btnEsci.TabIndex = 12
        Me.toolTipBtn.SetToolTip(Me.btnEsci, "Esci da calveTix Evo")
        Me.btnEsci.UseVisualStyleBackColor = True
        '
        'btnRipara
        '
        Me.btnRipara.ImageIndex = 10
        Me.btnRipara.ImageList = Me.listaImmagini32
        Me.btnRipara.Location = New System.Drawing.Point(326, 8)
        Me.btnRipara.Name = "btnRipara"
        Me.btnRipara.Size = New System.Drawing.Size(47, 42)
        Me.btnRipara.TabIndex = 11
        Me.toolTipBtn.SetToolTip(Me.btnRipara, "Utilità di riparazione dei Database")
        Me.btnRipara.UseVisualStyleBackColor = True
        '
        'btnRefreshGriglia
        '
        Me.btnRefreshGriglia.ImageIndex = 6
        Me.btnRefreshGriglia.ImageList = Me.listaImmagini32
        Me.btnRefreshGriglia.Location = New System.Drawing.Point(170, 8)
        Me.btnRefreshGriglia.Name = "btnRefreshGriglia"
        Me.btnRefreshGriglia.Size = New System.Drawing.Size(47, 42)
        Me.btnRefreshGriglia.TabIndex = 10
        Me.toolTipBtn.SetToolTip(Me.btnRefreshGriglia, "Rinfresca la Cartella dei Documenti Corrente")
        Me.btnRefreshGriglia.UseVisualStyleBackColor = True
        '
        'btnTogDoc
        '
        Me.btnTogDoc.ImageIndex = 13
        Me.btnTogDoc.ImageList = Me.listaImmagini32
        Me.btnTogDoc.Location = New System.Drawing.Point(109, 8)
        Me.btnTogDoc.Name = "btnTogDoc"
        Me.btnTogDoc.Size = New System.Drawing.Size(47, 42)
        Me.btnTogDoc.TabIndex = 9
        Me.toolTipBtn.SetToolTip(Me.btnTogDoc, "Elimina il Documento selezionato nella griglia")
        Me.btnTogDoc.UseVisualStyleBackColor = True
        '
        'btnModDoc
        '
        Me.btnModDoc.ImageIndex = 16
        Me.btnModDoc.ImageList = Me.listaImmagini32
        Me.btnModDoc.Location = New System.Drawing.Point(56, 8)
        Me.btnModDoc.Name = "btnModDoc"
        Me.btnModDoc.Size = New System.Drawing.Size(47, 42)
        Me.btnModDoc.TabIndex = 8
        Me.toolTipBtn.SetToolTip(Me.btnModDoc, "Modifica il Documento selezionato nella griglia")
        Me.btnModDoc.UseVisualStyleBackColor = True
        '
        'btnAggDoc
        '
        Me.btnAggDoc.ImageIndex = 12
        Me.btnAggDoc.ImageList = Me.listaImmagini32
        Me.btnAggDoc.Location = New System.Drawing.Point(3, 8)
        Me.btnAggDoc.Name = "btnAggDoc"
        Me.btnAggDoc.Size = New System.Drawing.Size(47, 42)
        Me.btnAggDoc.TabIndex = 7
        Me.toolTipBtn.SetToolTip(Me.btnAggDoc, "Aggiungi un Documento alla Cartella corrente")
        Me.btnAggDoc.UseVisualStyleBackColor = True
        '
        'btnInfo
        '
        Me.btnInfo.ImageIndex = 9
        Me.btnInfo.ImageList = Me.listaImmagini32
        Me.btnInfo.Location = New System.Drawing.Point(379, 8)
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.Size = New System.Drawing.Size(47, 42)
        Me.btnInfo.TabIndex = 6
        Me.toolTipBtn.SetToolTip(Me.btnInfo, "Informazioni su calveTix Evo...")
        Me.btnInfo.UseVisualStyleBackColor = True
        '
        'finestraDialogo
        '
        Me.finestraDialogo.Title = "Apri un File TIF"
        '
        'finestraDialogoSave
        '
        Me.finestraDialogoSave.Title = "Esporta in Pdf"
        '
        'tempo
        '
        Me.tempo.Interval = 1000
        '
        'frmCalveTix
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(754, 410)
        Me.Controls.Add(Me.splitPannelli)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCalveTix"
        Me.Text = "calveTix Evo - documentazione Domestica Evoluzione"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.splitPannelli.Panel1.ResumeLayout(False)
        Me.splitPannelli.Panel2.ResumeLayout(False)
        Me.splitPannelli.ResumeLayout(False)
        Me.pannelloAltoSx.ResumeLayout(False)
        Me.pannelloAltoSx.PerformLayout()
        CType(Me.griglia, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pannelloAltoDx.ResumeLayout(False)
        Me.pannelloAltoDx.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents splitPannelli As System.Windows.Forms.SplitContainer
    Friend WithEvents albero As System.Windows.Forms.TreeView
    Friend WithEvents pannelloAltoSx As System.Windows.Forms.Panel
    Friend WithEvents pannelloAltoDx As System.Windows.Forms.Panel
    Friend WithEvents btnTogDB As System.Windows.Forms.Button
    Friend WithEvents btnAggDB As System.Windows.Forms.Button
    Friend WithEvents btnTogCartella As System.Windows.Forms.Button
    Friend WithEvents btnAggCartella As System.Windows.Forms.Button
    Friend WithEvents listaImmagini32 As System.Windows.Forms.ImageList
    Friend WithEvents toolTipBtn As System.Windows.Forms.ToolTip
    Friend WithEvents listaImmagini16 As System.Windows.Forms.ImageList
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents btnInfo As System.Windows.Forms.Button
    Friend WithEvents griglia As System.Windows.Forms.DataGridView
    Friend WithEvents btnAggDoc As System.Windows.Forms.Button
    Friend WithEvents btnModDoc As System.Windows.Forms.Button
    Friend WithEvents btnTogDoc As System.Windows.Forms.Button
    Friend WithEvents btnRefreshGriglia As System.Windows.Forms.Button
    Friend WithEvents btnRipara As System.Windows.Forms.Button
    Friend WithEvents finestraDialogo As System.Windows.Forms.OpenFileDialog
    Friend WithEvents finestraDialogoSave As System.Windows.Forms.SaveFileDialog
    Friend WithEvents tempo As System.Windows.Forms.Timer
    Friend WithEvents btnEsci As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtRicercaAlbero As System.Windows.Forms.TextBox
    Friend WithEvents btnRicercaAlbero As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
