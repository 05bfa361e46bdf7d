''' <summary>
''' Splash screen shown by MyApplication while the main window loads.
''' </summary>
Public Class frmCopertina
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The splash is borderless, centred and left out of the taskbar. The title comes from the
    ''' assembly's product name. The second label joins the assembly description with "Versione" and
    ''' the version number.
    ''' </summary>
    Public Sub New()
        Dim lblTitolo As New Label
        Dim lblVersione As New Label
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ShowInTaskbar = False
        Me.ClientSize = New Size(420, 160)
        Me.BackColor = Color.White
        lblTitolo.Text = My.Application.Info.ProductName
        lblTitolo.Font = New Font("Arial", 20.0!, FontStyle.Bold)
        lblTitolo.ForeColor = Color.Blue
        lblTitolo.SetBounds(0, 30, 420, 50)
        lblTitolo.TextAlign = ContentAlignment.MiddleCenter
        lblVersione.Text = My.Application.Info.Description & vbNewLine & "Versione " & My.Application.Info.Version.ToString
        lblVersione.SetBounds(0, 90, 420, 50)
        lblVersione.TextAlign = ContentAlignment.MiddleCenter
        Me.Controls.Add(lblTitolo)
        Me.Controls.Add(lblVersione)
    End Sub
End Class
