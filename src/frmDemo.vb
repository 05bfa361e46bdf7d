''' <summary>
''' Notice of the demo edition, shown when one of its limits is reached; the caller then ends.
''' frmKeyHW shows its own text in the same box.
''' </summary>
Public Class frmDemo
    Inherits System.Windows.Forms.Form

    Protected lblAvviso As New Label

    Public Sub New()
        Dim btnOk As New Button
        Me.Text = Application.ProductName
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ClientSize = New Size(400, 130)
        lblAvviso.Text = "Versione DEMO: è stato raggiunto il numero massimo di Database, Cartelle o Documenti consentito." & vbNewLine & _
                         "Il programma verrà chiuso."
        lblAvviso.SetBounds(12, 12, 376, 70)
        btnOk.Text = "&OK"
        btnOk.SetBounds(163, 92, 75, 25)
        btnOk.DialogResult = Windows.Forms.DialogResult.OK
        Me.AcceptButton = btnOk
        Me.Controls.Add(lblAvviso)
        Me.Controls.Add(btnOk)
    End Sub
End Class
