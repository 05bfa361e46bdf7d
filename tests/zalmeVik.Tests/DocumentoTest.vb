''' <summary>
''' Adding and editing a document with frmInsDocumento and its date pickers.
''' </summary>
Public Class DocumentoTest
    ''' <summary>
    ''' Types the text into the picker's box and leaves it, as the user does.
    ''' </summary>
    Private Sub Digita(ByVal data As zalmeVik.BetterDateTimePicker, ByVal strTesto As String)
        ' Writes the text straight into the picker's inner box.
        data.txtDate.Text = strTesto
        ' OnLeave is protected, so it is called through reflection to raise Leave on the inner
        ' box, the point at which the picker reads what was typed.
        GetType(Control).GetMethod("OnLeave", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(data.txtDate, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub AggiungeUnDocumentoConTuttiICampiPoiLoModifica()
        If Not InProcesso() Then Exit Sub
        Avvia("Casa")
        Dim nodoBollette As TreeNode = NuovaCartella("Casa", "Bollette")
        Principale.albero.SelectedNode = nodoBollette
        Premi(Principale, "btnAggDoc", Sub(f As zalmeVik.frmInsDocumento)
                                            ' The dates are typed as dd/MM/yyyy, the same layout
                                            ' used by the Format calls below.
                                            Digita(f.dtpDataArrivo, "03/02/2024")
                                            Digita(f.dtpDataOriginale, "28/01/2024")
                                            f.txtProtocolloOriginale.Text = "P-17"
                                            f.txtMittente.Text = "Enel"
                                            f.txtOggetto.Text = "Luce gennaio"
                                            f.txtAnnotazioni.Text = "pagata"
                                            f.txtLocazione.Text = "scaffale 2"
                                            Premi(f, "btnSalva")
                                        End Sub)
        Dim riga As DataRow = Griglia.Rows(0)
        Assert.Equal({"03/02/2024", "28/01/2024", "P-17", "Enel", "Luce gennaio", "pagata", "scaffale 2"},
                     {Format(riga("DataArrivo"), "dd/MM/yyyy"), Format(riga("DataOriginale"), "dd/MM/yyyy"), riga("ProtocolloOriginale"), riga("Mittente"), riga("Oggetto"), riga("Annotazioni"), riga("Locazione")})
        ' The document belongs to folder 1, Bollette.
        Assert.Equal(1L, Sql("Casa", "SELECT IDCartella FROM Documenti").Rows(0)(0))

        Principale.griglia.Rows(0).Selected = True
        Premi(Principale, "btnModDoc", Sub(f As zalmeVik.frmInsDocumento)
                                            ' The edit form opens already filled with the stored
                                            ' values, including the dates shown in the pickers'
                                            ' boxes.
                                            Assert.Equal({"03/02/2024", "28/01/2024", "Enel", "scaffale 2"}, {f.dtpDataArrivo.txtDate.Text, f.dtpDataOriginale.txtDate.Text, f.txtMittente.Text, f.txtLocazione.Text})
                                            Digita(f.dtpDataOriginale, "29/01/2024")
                                            f.txtOggetto.Text = "Luce febbraio"
                                            Premi(f, "btnSalva")
                                        End Sub)
        riga = Griglia.Rows(0)
        Assert.Equal({"03/02/2024", "29/01/2024", "Luce febbraio", "Enel"}, {Format(riga("DataArrivo"), "dd/MM/yyyy"), Format(riga("DataOriginale"), "dd/MM/yyyy"), riga("Oggetto"), riga("Mittente")})
        ' Editing changes the existing row instead of adding one.
        Assert.Equal(1, Sql("Casa", "SELECT * FROM Documenti").Rows.Count)

        Principale.griglia.Rows(0).Selected = True
        ' griglia_DoubleClick is not public, so it is taken by reflection; the double-click opens
        ' the same document form for the selected row.
        Dim doppioClic As MethodInfo = GetType(zalmeVik.frmCalveTix).GetMethod("griglia_DoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance)
        Esegui(Sub() doppioClic.Invoke(Principale, {Principale.griglia, EventArgs.Empty}),
               Sub(f As zalmeVik.frmInsDocumento)
                   f.txtAnnotazioni.Text = "pagata il 5"
                   Premi(f, "btnSalva")
               End Sub)
        Assert.Equal("pagata il 5", Griglia.Rows(0)("Annotazioni"))
    End Sub

    <Fact>
    Public Sub UnaDataVuotaESalvataComeNullUnaNonValidaNonESalvata()
        If Not InProcesso() Then Exit Sub
        Avvia("Casa")
        Principale.albero.SelectedNode = NuovaCartella("Casa", "Bollette")
        Premi(Principale, "btnAggDoc", Sub(f As zalmeVik.frmInsDocumento)
                                            ' An empty picker shows only the mask's separators.
                                            Assert.Equal("  /  /", f.dtpDataArrivo.txtDate.Text)
                                            ' 31/02/2024 does not exist. The picker marks it
                                            ' invalid with red text, and saving shows "Specificare
                                            ' una data valida!", answered with OK.
                                            Digita(f.dtpDataArrivo, "31/02/2024")
                                            Assert.False(f.dtpDataArrivo.isValid)
                                            Assert.Equal(Color.Red, f.dtpDataArrivo.txtDate.ForeColor)
                                            Premi(f, "btnSalva", DialogResult.OK)
                                            Digita(f.dtpDataArrivo, Format(Today, "dd/MM/yyyy"))
                                            Assert.True(f.dtpDataArrivo.isValid)
                                            ' 29/02/2024 is valid because 2024 is a leap year.
                                            Digita(f.dtpDataArrivo, "29/02/2024")
                                            Assert.True(f.dtpDataArrivo.isValid)
                                            Digita(f.dtpDataArrivo, "  /  /")
                                            ' Blanking the box back to its mask gives DBNull as
                                            ' the value.
                                            Assert.Equal(DBNull.Value, f.dtpDataArrivo.Value)
                                            f.txtOggetto.Text = "Senza date"
                                            Premi(f, "btnSalva")
                                        End Sub)
        Assert.Equal({"Specificare una data valida!"}, Messaggi)
        Dim riga As DataRow = Sql("Casa", "SELECT DataArrivo, DataOriginale, Oggetto FROM Documenti").Rows(0)
        ' The cleared date and the untouched DataOriginale are both stored as NULL.
        Assert.Equal({DBNull.Value, DBNull.Value, CObj("Senza date")}, riga.ItemArray)
    End Sub

    <Fact>
    Public Sub LaCasellaDellaDataTieneSoloCifreNellaMaschera()
        If Not InProcesso() Then Exit Sub
        ' In "##s##s####" each # takes a digit and s shows as "/"; an empty box fills the digit
        ' places with spaces.
        Dim casella As New zalmeVik.BetterEditBox With {.Mask = "##s##s####"}
        Assert.Equal("  /  /", casella.Text)
        casella.Text = "5/3/2024 10:00"
        ' Non-digits are dropped and the digits 5320241000 fill the 8 places in order: 53/20/2410,
        ' and the last two zeros are discarded.
        Assert.Equal("53/20/2410", casella.Text)
        casella.Text = ""
        ' 'a' and '-' are ignored, and the digits 03022024 fill the places with the separators
        ' added automatically.
        For Each c As Char In "0a3-022024"
            GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(casella, {New KeyPressEventArgs(c)})
        Next
        Assert.Equal("03/02/2024", casella.Text)
        GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(casella, {New KeyPressEventArgs(ControlChars.Back)})
        ' Backspace removes the last digit together with the separator handling: 03/02/202.
        Assert.Equal("03/02/202", casella.Text)
        casella.Mask = "####s##s##"
        ' The 7 remaining digits are laid out again in the new mask: 0302/20/2.
        Assert.Equal("0302/20/2", casella.Text)
    End Sub
End Class
