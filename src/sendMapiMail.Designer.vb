<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sendMapiMail
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(sendMapiMail))
        Me.pannelloTesta = New System.Windows.Forms.Panel
        Me.lblAllegato = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtOggetto = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtBC = New System.Windows.Forms.TextBox
        Me.txtCC = New System.Windows.Forms.TextBox
        Me.txtA = New System.Windows.Forms.TextBox
        Me.btnBC = New System.Windows.Forms.Button
        Me.btnCC = New System.Windows.Forms.Button
        Me.btnA = New System.Windows.Forms.Button
        Me.pannelloFondo = New System.Windows.Forms.Panel
        Me.btnInvia = New System.Windows.Forms.Button
        Me.listaImmagini = New System.Windows.Forms.ImageList(Me.components)
        Me.txtTesto = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.pannelloTesta.SuspendLayout()
        Me.pannelloFondo.SuspendLayout()
        Me.SuspendLayout()
        '
        'pannelloTesta
        '
        Me.pannelloTesta.Controls.Add(Me.lblAllegato)
        Me.pannelloTesta.Controls.Add(Me.Label3)
        Me.pannelloTesta.Controls.Add(Me.txtOggetto)
        Me.pannelloTesta.Controls.Add(Me.Label1)
        Me.pannelloTesta.Controls.Add(Me.txtBC)
        Me.pannelloTesta.Controls.Add(Me.txtCC)
        Me.pannelloTesta.Controls.Add(Me.txtA)
        Me.pannelloTesta.Controls.Add(Me.btnBC)
        Me.pannelloTesta.Controls.Add(Me.btnCC)
        Me.pannelloTesta.Controls.Add(Me.btnA)
        Me.pannelloTesta.Dock = System.Windows.Forms.DockStyle.Top
        Me.pannelloTesta.Location = New System.Drawing.Point(0, 0)
        Me.pannelloTesta.Name = "pannelloTesta"
        Me.pannelloTesta.Size = New System.Drawing.Size(591, 170)
        Me.pannelloTesta.TabIndex = 0
        '
        'lblAllegato
        '
        Me.lblAllegato.AutoSize = True
        Me.lblAllegato.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAllegato.Location = New System.Drawing.Point(85, 151)
        Me.lblAllegato.Name = "lblAllegato"
        Me.lblAllegato.Size = New System.Drawing.Size(0, 16)
        Me.lblAllegato.TabIndex = 9
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 151)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(61, 16)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Allegato:"
        '
        'txtOggetto
        '
        Me.txtOggetto.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOggetto.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOggetto.Location = New System.Drawing.Point(86, 113)
        Me.txtOggetto.MaxLength = 255
        Me.txtOggetto.Name = "txtOggetto"
        Me.txtOggetto.Size = New System.Drawing.Size(493, 22)
        Me.txtOggetto.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 119)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 16)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Oggetto:"
        '
        'txtBC
        '
        Me.txtBC.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBC.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBC.Location = New System.Drawing.Point(86, 81)
        Me.txtBC.Name = "txtBC"
        Me.txtBC.Size = New System.Drawing.Size(493, 22)
        Me.txtBC.TabIndex = 5
        '
        'txtCC
        '
        Me.txtCC.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCC.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCC.Location = New System.Drawing.Point(86, 46)
        Me.txtCC.Name = "txtCC"
        Me.txtCC.Size = New System.Drawing.Size(493, 22)
        Me.txtCC.TabIndex = 4
        '
        'txtA
        '
        Me.txtA.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtA.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtA.Location = New System.Drawing.Point(86, 11)
        Me.txtA.Name = "txtA"
        Me.txtA.Size = New System.Drawing.Size(493, 22)
        Me.txtA.TabIndex = 3
        '
        'btnBC
        '
        Me.btnBC.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBC.Location = New System.Drawing.Point(11, 78)
        Me.btnBC.Name = "btnBC"
        Me.btnBC.Size = New System.Drawing.Size(69, 29)
        Me.btnBC.TabIndex = 2
        Me.btnBC.Text = "BCC:"
        Me.btnBC.UseVisualStyleBackColor = True
        '
        'btnCC
        '
        Me.btnCC.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCC.Location = New System.Drawing.Point(11, 43)
        Me.btnCC.Name = "btnCC"
        Me.btnCC.Size = New System.Drawing.Size(69, 29)
        Me.btnCC.TabIndex = 1
        Me.btnCC.Text = "CC:"
        Me.btnCC.UseVisualStyleBackColor = True
        '
        'btnA
        '
        Me.btnA.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnA.Location = New System.Drawing.Point(11, 8)
        Me.btnA.Name = "btnA"
        Me.btnA.Size = New System.Drawing.Size(69, 29)
        Me.btnA.TabIndex = 0
        Me.btnA.Text = "A:"
        Me.btnA.UseVisualStyleBackColor = True
        '
        'pannelloFondo
        '
        Me.pannelloFondo.Controls.Add(Me.btnInvia)
        Me.pannelloFondo.Controls.Add(Me.txtTesto)
        Me.pannelloFondo.Controls.Add(Me.Label2)
        Me.pannelloFondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pannelloFondo.Location = New System.Drawing.Point(0, 170)
        Me.pannelloFondo.Name = "pannelloFondo"
        Me.pannelloFondo.Size = New System.Drawing.Size(591, 188)
        Me.pannelloFondo.TabIndex = 1
        '
        'btnInvia
        '
        Me.btnInvia.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnInvia.ImageIndex = 21
        Me.btnInvia.ImageList = Me.listaImmagini
        Me.btnInvia.Location = New System.Drawing.Point(12, 111)
        Me.btnInvia.Name = "btnInvia"
        Me.btnInvia.Size = New System.Drawing.Size(67, 59)
        Me.btnInvia.TabIndex = 9
        Me.btnInvia.Text = "&Invia"
        Me.btnInvia.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnInvia.UseVisualStyleBackColor = True
        '
        'listaImmagini
        '
        Me.listaImmagini.ImageStream = CType(resources.GetObject("listaImmagini.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.listaImmagini.TransparentColor = System.Drawing.Color.Transparent
        Me.listaImmagini.Images.SetKeyName(0, "3floppy_unmount.ico")
        Me.listaImmagini.Images.SetKeyName(1, "7.ico")
        Me.listaImmagini.Images.SetKeyName(2, "Access43535.ico")
        Me.listaImmagini.Images.SetKeyName(3, "book.ico")
        Me.listaImmagini.Images.SetKeyName(4, "BOOKS6.ICO")
        Me.listaImmagini.Images.SetKeyName(5, "button_cancel.ico")
        Me.listaImmagini.Images.SetKeyName(6, "button_ok.ico")
        Me.listaImmagini.Images.SetKeyName(7, "CAD3.ICO")
        Me.listaImmagini.Images.SetKeyName(8, "calc.ico")
        Me.listaImmagini.Images.SetKeyName(9, "CALC3.ICO")
        Me.listaImmagini.Images.SetKeyName(10, "Calendar.ico")
        Me.listaImmagini.Images.SetKeyName(11, "CALENDR1.ICO")
        Me.listaImmagini.Images.SetKeyName(12, "Clipboard.ico")
        Me.listaImmagini.Images.SetKeyName(13, "Clock.ico")
        Me.listaImmagini.Images.SetKeyName(14, "Community Help.ico")
        Me.listaImmagini.Images.SetKeyName(15, "configure.ico")
        Me.listaImmagini.Images.SetKeyName(16, "control panel.ico")
        Me.listaImmagini.Images.SetKeyName(17, "Corel Designer Icon.ico")
        Me.listaImmagini.Images.SetKeyName(18, "decrypted.ico")
        Me.listaImmagini.Images.SetKeyName(19, "easymoblog.ico")
        Me.listaImmagini.Images.SetKeyName(20, "edit.ico")
        Me.listaImmagini.Images.SetKeyName(21, "E-mail.ico")
        Me.listaImmagini.Images.SetKeyName(22, "Entire Network.ico")
        Me.listaImmagini.Images.SetKeyName(23, "exit.ico")
        Me.listaImmagini.Images.SetKeyName(24, "find.ico")
        Me.listaImmagini.Images.SetKeyName(25, "floopy.ico")
        Me.listaImmagini.Images.SetKeyName(26, "Floppy.ico")
        Me.listaImmagini.Images.SetKeyName(27, "Floppy 2.ico")
        Me.listaImmagini.Images.SetKeyName(28, "Floppy 5.ico")
        Me.listaImmagini.Images.SetKeyName(29, "Floppy_Drive.ico")
        Me.listaImmagini.Images.SetKeyName(30, "KEY.ICO")
        Me.listaImmagini.Images.SetKeyName(31, "Lock.ico")
        Me.listaImmagini.Images.SetKeyName(32, "password.ico")
        Me.listaImmagini.Images.SetKeyName(33, "PCLIP1.ICO")
        Me.listaImmagini.Images.SetKeyName(34, "PENCIL1.ICO")
        Me.listaImmagini.Images.SetKeyName(35, "PENCIL7.ICO")
        Me.listaImmagini.Images.SetKeyName(36, "PRINT3.ICO")
        Me.listaImmagini.Images.SetKeyName(37, "PRINT4.ICO")
        Me.listaImmagini.Images.SetKeyName(38, "PRINT5.ICO")
        Me.listaImmagini.Images.SetKeyName(39, "PRINT7.ICO")
        Me.listaImmagini.Images.SetKeyName(40, "Print8.ico")
        Me.listaImmagini.Images.SetKeyName(41, "printer1.ico")
        Me.listaImmagini.Images.SetKeyName(42, "printer 2.ico")
        Me.listaImmagini.Images.SetKeyName(43, "Printer 3.ico")
        Me.listaImmagini.Images.SetKeyName(44, "quick_restart.ico")
        Me.listaImmagini.Images.SetKeyName(45, "Search.ico")
        Me.listaImmagini.Images.SetKeyName(46, "shovel.ico")
        Me.listaImmagini.Images.SetKeyName(47, "Telescope.ico")
        Me.listaImmagini.Images.SetKeyName(48, "the advance.ico")
        Me.listaImmagini.Images.SetKeyName(49, "toilet paper.ico")
        Me.listaImmagini.Images.SetKeyName(50, "TRASH2.ICO")
        Me.listaImmagini.Images.SetKeyName(51, "Untitled (24).ico")
        Me.listaImmagini.Images.SetKeyName(52, "Untitled (35).ico")
        Me.listaImmagini.Images.SetKeyName(53, "Untitled (53).ico")
        Me.listaImmagini.Images.SetKeyName(54, "Untitled (72).ico")
        Me.listaImmagini.Images.SetKeyName(55, "vcalendar.ico")
        Me.listaImmagini.Images.SetKeyName(56, "worker.ico")
        Me.listaImmagini.Images.SetKeyName(57, "WRITE1.ICO")
        Me.listaImmagini.Images.SetKeyName(58, "2leftarrow.ico")
        Me.listaImmagini.Images.SetKeyName(59, "2rightarrow.ico")
        Me.listaImmagini.Images.SetKeyName(60, "edit_add.ico")
        Me.listaImmagini.Images.SetKeyName(61, "edit_remove.ico")
        Me.listaImmagini.Images.SetKeyName(62, "Exit2.ico")
        Me.listaImmagini.Images.SetKeyName(63, "scanner.ico")
        Me.listaImmagini.Images.SetKeyName(64, "Cardgame.ico")
        Me.listaImmagini.Images.SetKeyName(65, "Search2.ico")
        '
        'txtTesto
        '
        Me.txtTesto.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTesto.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTesto.Location = New System.Drawing.Point(88, 12)
        Me.txtTesto.Multiline = True
        Me.txtTesto.Name = "txtTesto"
        Me.txtTesto.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtTesto.Size = New System.Drawing.Size(491, 159)
        Me.txtTesto.TabIndex = 8
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(46, 16)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Testo:"
        '
        'sendMapiMail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(591, 358)
        Me.Controls.Add(Me.pannelloFondo)
        Me.Controls.Add(Me.pannelloTesta)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "sendMapiMail"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Invia E-Mail"
        Me.pannelloTesta.ResumeLayout(False)
        Me.pannelloTesta.PerformLayout()
        Me.pannelloFondo.ResumeLayout(False)
        Me.pannelloFondo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pannelloTesta As System.Windows.Forms.Panel
    Friend WithEvents pannelloFondo As System.Windows.Forms.Panel
    Friend WithEvents btnA As System.Windows.Forms.Button
    Friend WithEvents btnBC As System.Windows.Forms.Button
    Friend WithEvents btnCC As System.Windows.Forms.Button
    Friend WithEvents txtBC As System.Windows.Forms.TextBox
    Friend WithEvents txtCC As System.Windows.Forms.TextBox
    Friend WithEvents txtA As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtOggetto As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtTesto As System.Windows.Forms.TextBox
    Friend WithEvents btnInvia As System.Windows.Forms.Button
    Friend WithEvents lblAllegato As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents listaImmagini As System.Windows.Forms.ImageList
End Class
