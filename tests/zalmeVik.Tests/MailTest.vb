''' <summary>
''' Mailing the open document through Simple MAPI and the mail stand-in.
''' </summary>
Public Class MailTest
    ''' <summary>
    ''' A document window with a PDF loaded, an address book and an empty outbox.
    ''' </summary>
    Private Function Prepara() As zalmeVik.winScan
        File.WriteAllLines(Cartella & "/rubrica.txt", {"Mario Rossi <mario@example.org>", "Anna Bianchi <anna@example.org>", "Ufficio Tasse <tasse@example.org>"})
        ' The outbox is recreated empty so that the later GetFiles(...).Single and Assert.Empty
        ' count only the messages of the running test.
        If Directory.Exists(Cartella & "/uscita") Then Directory.Delete(Cartella & "/uscita", True)
        Directory.CreateDirectory(Cartella & "/uscita")
        Environment.SetEnvironmentVariable("MAPI_ADDRESSBOOK", Cartella & "/rubrica.txt")
        Environment.SetEnvironmentVariable("MAPI_OUTBOX", Cartella & "/uscita")
        Dim finestra As zalmeVik.winScan = ApriNuovoDocumento()
        ' Gives the document a two-page PDF to attach, and Cartella/TEMPIMG.PDF is the file the
        ' attachment is later compared with byte for byte.
        Premi(finestra, "btnAcquisisci", CreaPdf("a", "A1", "A2"))
        Return finestra
    End Function

    <Fact>
    Public Sub InviaIlDocumentoAiDestinatariSceltiConOggettoTestoEAllegato()
        ' In the test host InProcesso reruns this test in a mono process of its own and returns
        ' False, so the body runs only in that child process.
        If Not InProcesso() Then Exit Sub
        Dim finestra As zalmeVik.winScan = Prepara()
        Premi(finestra, "btnEmail", Sub(f As zalmeVik.sendMapiMail)
                                         Premi(f, "btnA")
                                         Premi(f, "btnCC")
                                         Premi(f, "btnBC")
                                         ' Each address-book button fills its field with a name
                                         ' only, one entry each in rubrica.txt order, while the
                                         ' addresses appear only in the saved message.
                                         Assert.Equal({"Mario Rossi", "Anna Bianchi", "Ufficio Tasse"}, {f.txtA.Text, f.txtCC.Text, f.txtBC.Text})
                                         f.txtOggetto.Text = "Bolletta luce"
                                         f.txtTesto.Text = "In allegato la bolletta."
                                         Premi(f, "btnInvia", DialogResult.OK)
                                     End Sub)
        Assert.StartsWith("Spedizione effettuata con successo!", Messaggi.Single)
        Dim strMessaggio As String = File.ReadAllText(Directory.GetFiles(Cartella & "/uscita", "*.eml").Single)
        Assert.Contains("To: ""Mario Rossi"" <mario@example.org>" & vbCrLf, strMessaggio)
        Assert.Contains("Cc: ""Anna Bianchi"" <anna@example.org>" & vbCrLf, strMessaggio)
        Assert.Contains("Bcc: ""Ufficio Tasse"" <tasse@example.org>" & vbCrLf, strMessaggio)
        Assert.Contains("Subject: Bolletta luce" & vbCrLf, strMessaggio)
        Assert.Contains("In allegato la bolletta.", strMessaggio)
        ' Skips past the 22 characters of filename="TEMPIMG.PDF" (8 + '=' + 2 quotes + 11), so the
        ' string starts at the attachment's headers and base64 body.
        Dim strAllegato As String = strMessaggio.Substring(strMessaggio.IndexOf("filename=""TEMPIMG.PDF""") + 22)
        ' The body ends at the next MIME boundary, which begins with --=_parte, and the base64
        ' line breaks are removed before decoding.
        strAllegato = strAllegato.Substring(0, strAllegato.IndexOf("--=_parte")).Replace(vbCrLf, "")
        Assert.Equal(File.ReadAllBytes(Cartella & "/TEMPIMG.PDF"), Convert.FromBase64String(strAllegato))
    End Sub

    <Fact>
    Public Sub SenzaDestinatarioOggettoODestinatarioNotoNonInvia()
        If Not InProcesso() Then Exit Sub
        Dim finestra As zalmeVik.winScan = Prepara()
        Premi(finestra, "btnEmail", Sub(f As zalmeVik.sendMapiMail)
                                         ' Each send lacks one condition fewer than the one
                                         ' before: first no recipient, then no subject, then a
                                         ' name missing from rubrica.txt. They give one message
                                         ' each, in that order, and no .eml file is written.
                                         Premi(f, "btnInvia", DialogResult.OK)
                                         f.txtA.Text = "Luigi Verdi"
                                         Premi(f, "btnInvia", DialogResult.OK)
                                         f.txtOggetto.Text = "Bolletta"
                                         Premi(f, "btnInvia", DialogResult.OK)
                                     End Sub)
        Assert.Equal({"Selezionare un Destinatario!", "Inserire l'oggetto!", "Spedizione della mail fallita! Destinatario sconosciuto"}, Messaggi)
        Assert.Empty(Directory.GetFiles(Cartella & "/uscita"))
    End Sub
End Class
