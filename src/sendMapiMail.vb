''' <summary>
''' Composes and sends one mail through a single Mapi instance held by the form. Each of the three
''' picker buttons calls SingleAddress with a field tag (Nothing, "CC" or "BCC"). It copies only the
''' chosen display name into the matching text box and discards the address. Sending needs a
''' recipient and a subject. It then adds the To, CC and BCC recipients and the optional attachment
''' passed to the constructor before calling Send. Afterwards the form resets the Mapi object and
''' closes, whatever the outcome.
''' </summary>
Public Class sendMapiMail

    ''' <summary>
    ''' Recipients and the attachment build up on this shared instance between AddRecip/Attach and
    ''' Send.
    ''' </summary>
    Private ma As New Mapi

    Private Sub btnA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnA.Click
        Dim strDisplayName As String = ""
        Dim strAddress As String = ""


        If ma.SingleAddress(Nothing, strDisplayName, strAddress) Then
            txtA.Text = strDisplayName
        End If
    End Sub

    Private Sub btnCC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCC.Click
        Dim strDisplayName As String = ""
        Dim strAddress As String = ""


        If ma.SingleAddress("CC", strDisplayName, strAddress) Then
            txtCC.Text = strDisplayName
        End If
    End Sub

    Private Sub btnBC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBC.Click
        Dim strDisplayName As String = ""
        Dim strAddress As String = ""


        If ma.SingleAddress("BCC", strDisplayName, strAddress) Then
            txtBC.Text = strDisplayName
        End If
    End Sub

    Private Sub btnInvia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInvia.Click

        If txtA.Text Is Nothing OrElse txtA.Text.Length = 0 Then
            MsgBox("Selezionare un Destinatario!")
            Return
        End If

        If txtOggetto.Text Is Nothing OrElse txtOggetto.Text.Length = 0 Then
            MsgBox("Inserire l'oggetto!")
            Return
        End If

        Me.Cursor = Cursors.WaitCursor

        ' The two flags pick the field: (False, False) is the main recipient, (True, False) is CC
        ' and (False, True) is BCC. The text box holds a display name, and the address argument is
        ' Nothing.
        ma.AddRecip(txtA.Text, Nothing, False, False)

        If txtCC.Text IsNot Nothing AndAlso txtCC.Text.Length > 0 Then
            ma.AddRecip(txtCC.Text, Nothing, True, False)
        End If

        If txtBC.Text IsNot Nothing AndAlso txtBC.Text.Length > 0 Then
            ma.AddRecip(txtBC.Text, Nothing, False, True)
        End If

        ' An empty path, as set by the constructor, means the mail goes without an attachment.
        If lblAllegato.Text <> "" Then ma.Attach(lblAllegato.Text)


        If Not ma.Send(txtOggetto.Text, txtTesto.Text) Then
            MessageBox.Show(Me, "Spedizione della mail fallita! " & ma.sError(), _
                "Send Mail", MessageBoxButtons.OK, _
                MessageBoxIcon.Error)
            ma.Reset()
        Else
            MessageBox.Show(Me, "Spedizione effettuata con successo! " & ma.sError(), _
                "Send Mail", MessageBoxButtons.OK, _
                MessageBoxIcon.Information)

        End If

        Me.Cursor = Cursors.Default


        ma.Reset()
        ' The form closes after success and failure alike, so a failed send cannot be retried
        ' here.
        Me.Close()

    End Sub

    Public Sub New(ByVal strAllegato As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The caller supplies the attachment path, and btnInvia_Click later reads it back from
        ' this label.
        Me.lblAllegato.Text = strAllegato

    End Sub

    Private Sub sendMapiMail_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.Cursor = Cursors.Default
    End Sub

End Class
