''' <summary>
''' Adds a document to the folder selected in frmCalveTix.albero (strIdRec "") or edits the
''' document whose IDRec is strIdRec. The database is the parent node of the selected folder.
''' </summary>
Public Class frmInsDocumento
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' "" means a new document; otherwise it is the IDRec of the row to edit, which is converted
    ''' with CLng both on load and on save.
    ''' </summary>
    Private strIdRec As String
    Friend WithEvents dtpDataArrivo As New BetterDateTimePicker
    Friend WithEvents dtpDataOriginale As New BetterDateTimePicker
    Friend WithEvents txtProtocolloOriginale As New TextBox With {.MaxLength = 20}
    Friend WithEvents txtMittente As New TextBox With {.MaxLength = 50}
    Friend WithEvents txtOggetto As New TextBox With {.MaxLength = 50}
    Friend WithEvents txtAnnotazioni As New TextBox With {.MaxLength = 255, .Multiline = True}
    Friend WithEvents txtLocazione As New TextBox With {.MaxLength = 50}
    Friend WithEvents btnSalva As New Button With {.Text = "&Salva"}
    Friend WithEvents btnAnnulla As New Button With {.Text = "&Annulla", .DialogResult = Windows.Forms.DialogResult.Cancel}

    Public Sub New(ByVal strIdRec As String)
        Dim intRiga As Integer = 0
        Me.strIdRec = strIdRec
        Me.Text = If(strIdRec = "", "Inserimento Nuovo Documento", "Modifica Documento")
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.ClientSize = New Size(440, 300)
        ' Each pair becomes one row, 30 pixels below the previous one. The label sits 3 pixels
        ' lower than its control so the text lines up. The seventh row (Note) starts at y 192, so
        ' with Height 60 it ends at 252, above the buttons at 265.
        For Each campo As KeyValuePair(Of String, Control) In New KeyValuePair(Of String, Control)() { _
                New KeyValuePair(Of String, Control)("Data Arrivo:", dtpDataArrivo), _
                New KeyValuePair(Of String, Control)("Data Originale:", dtpDataOriginale), _
                New KeyValuePair(Of String, Control)("Protocollo Orig.:", txtProtocolloOriginale), _
                New KeyValuePair(Of String, Control)("Mittente:", txtMittente), _
                New KeyValuePair(Of String, Control)("Oggetto:", txtOggetto), _
                New KeyValuePair(Of String, Control)("Locazione:", txtLocazione), _
                New KeyValuePair(Of String, Control)("Note:", txtAnnotazioni)}
            Me.Controls.Add(New Label With {.Text = campo.Key, .Location = New Point(12, 15 + intRiga * 30), .AutoSize = True})
            campo.Value.Location = New Point(120, 12 + intRiga * 30)
            ' Date pickers are 120 pixels wide and text boxes 305.
            campo.Value.Width = If(TypeOf campo.Value Is BetterDateTimePicker, 120, 305)
            Me.Controls.Add(campo.Value)
            intRiga += 1
        Next
        txtAnnotazioni.Height = 60
        btnSalva.SetBounds(140, 265, 75, 23)
        btnAnnulla.SetBounds(225, 265, 75, 23)
        Me.Controls.Add(btnSalva)
        Me.Controls.Add(btnAnnulla)
        Me.AcceptButton = btnSalva
        Me.CancelButton = btnAnnulla
    End Sub

    Private Function apriDB() As OleDb.OleDbConnection
        Dim connDB As New OleDb.OleDbConnection
        ' The .dod file is named after the text of the selected node's parent and sits in the DB
        ' folder under the program. A selected node without a parent throws here, inside the
        ' callers' Try.
        connDB.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source = " & _
              Application.StartupPath & "\DB\" & frmCalveTix.albero.SelectedNode.Parent.Text & ".dod"
        connDB.Open()
        Return connDB
    End Function

    Private Sub frmInsDocumento_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A new document keeps the empty fields.
        If strIdRec = "" Then Exit Sub
        Try
            Dim connDB As OleDb.OleDbConnection = apriDB()
            Dim cmdDB As New OleDb.OleDbCommand("SELECT DataArrivo, DataOriginale, ProtocolloOriginale, Mittente, Oggetto, Annotazioni, Locazione FROM Documenti WHERE IDRec = ?", connDB)
            ' OleDb matches ? placeholders by position, so the parameter name is only a label.
            cmdDB.Parameters.AddWithValue("@IDRec", CLng(strIdRec))
            Dim rDB As OleDb.OleDbDataReader = cmdDB.ExecuteReader
            If rDB.Read() Then
                ' Dates reach the pickers as dd/MM/yyyy text. A Null date leaves the picker as it
                ' is.
                If Not IsDBNull(rDB(0)) Then dtpDataArrivo.Value = Format(CDate(rDB(0)), "dd/MM/yyyy")
                If Not IsDBNull(rDB(1)) Then dtpDataOriginale.Value = Format(CDate(rDB(1)), "dd/MM/yyyy")
                ' ToString turns a Null text into "".
                txtProtocolloOriginale.Text = rDB(2).ToString
                txtMittente.Text = rDB(3).ToString
                txtOggetto.Text = rDB(4).ToString
                txtAnnotazioni.Text = rDB(5).ToString
                txtLocazione.Text = rDB(6).ToString
            End If
            rDB.Close()
            connDB.Close()
        Catch er As Exception
            MsgBox("Errore in fase di lettura del documento dal DB!" & vbNewLine & "Descrizione Errore " & er.Message & vbNewLine & "Contattare via e-mail l'indirizzo bug@assistenza.example descrivendo l'errore.", MsgBoxStyle.Critical, Application.ProductName)
        End Try
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAnnulla.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' An empty date is stored as Null; a date the picker marks as not valid stops the save.
    ''' </summary>
    Private Sub btnSalva_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSalva.Click
        Dim tnNodoSel As TreeNode = frmCalveTix.albero.SelectedNode
        ' Or evaluates both checks. Either invalid picker stops the save before any connection is
        ' opened.
        If Not dtpDataArrivo.isValid Or Not dtpDataOriginale.isValid Then
            MsgBox("Specificare una data valida!", MsgBoxStyle.Information, Application.ProductName)
            Exit Sub
        End If
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim connDB As OleDb.OleDbConnection = apriDB()
            Dim cmdDB As New OleDb.OleDbCommand
            cmdDB.Connection = connDB
            If strIdRec = "" Then
                cmdDB.CommandText = "INSERT INTO Documenti (DataArrivo, DataOriginale, ProtocolloOriginale, Mittente, Oggetto, Annotazioni, Locazione, IDCartella) VALUES (?, ?, ?, ?, ?, ?, ?, ?)"
            Else
                cmdDB.CommandText = "UPDATE Documenti SET DataArrivo = ?, DataOriginale = ?, ProtocolloOriginale = ?, Mittente = ?, Oggetto = ?, Annotazioni = ?, Locazione = ? WHERE IDRec = ?"
            End If
            ' A picker whose Value is DBNull stores Null; any other value is converted with CDate.
            cmdDB.Parameters.AddWithValue("@DataArrivo", If(IsDBNull(dtpDataArrivo.Value), DBNull.Value, CDate(dtpDataArrivo.Value)))
            cmdDB.Parameters.AddWithValue("@DataOriginale", If(IsDBNull(dtpDataOriginale.Value), DBNull.Value, CDate(dtpDataOriginale.Value)))
            cmdDB.Parameters.AddWithValue("@ProtocolloOriginale", txtProtocolloOriginale.Text)
            cmdDB.Parameters.AddWithValue("@Mittente", txtMittente.Text)
            cmdDB.Parameters.AddWithValue("@Oggetto", txtOggetto.Text)
            cmdDB.Parameters.AddWithValue("@Annotazioni", txtAnnotazioni.Text)
            cmdDB.Parameters.AddWithValue("@Locazione", txtLocazione.Text)
            ' This is the eighth placeholder. On insert it is IDCartella, taken from the folder
            ' node's Tag without its first character, so a tag "X42" gives 42. On update it is the
            ' IDRec of the WHERE clause. The parameters must stay in the order of the ? marks in
            ' both statements.
            cmdDB.Parameters.AddWithValue("@ID", CLng(If(strIdRec = "", tnNodoSel.Tag.ToString.Substring(1), strIdRec)))
            cmdDB.ExecuteNonQuery()
            connDB.Close()
            Me.Cursor = Cursors.Default
            If strIdRec = "" Then
                ' The grid of the main window shows the new row at once.
                frmCalveTix.strDBGriglia = tnNodoSel.Parent.Text
                frmCalveTix.strCartellaGriglia = tnNodoSel.Tag.ToString.Substring(1)
                frmCalveTix.reloadGriglia()
            End If
            Me.Close()
        Catch er As Exception
            ' The cursor is restored on both paths. After a failure the form stays open, so the
            ' user can save again or cancel.
            Me.Cursor = Cursors.Default
            MsgBox("Errore in fase di salvataggio del documento nel DB!" & vbNewLine & "Descrizione Errore " & er.Message & vbNewLine & "Contattare via e-mail l'indirizzo bug@assistenza.example descrivendo l'errore.", MsgBoxStyle.Critical, Application.ProductName)
        End Try
    End Sub
End Class
