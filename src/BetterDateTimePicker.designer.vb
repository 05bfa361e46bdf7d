<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BetterDateTimePicker
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents txtDate As BetterEditBox
    Friend WithEvents dtpDate As System.Windows.Forms.DateTimePicker

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtDate = New zalmeVik.BetterEditBox
        Me.dtpDate = New System.Windows.Forms.DateTimePicker
        Me.SuspendLayout()
        '
        'txtDate
        '
        Me.txtDate.ForeColor = System.Drawing.SystemColors.WindowText

        Me.txtDate.Location = New System.Drawing.Point(1, 2)
        Me.txtDate.Name = "txtDate"
        Me.txtDate.Size = New System.Drawing.Size(100, 20)
        Me.txtDate.TabIndex = 0

        '
        'dtpDate
        '
        Me.dtpDate.Location = New System.Drawing.Point(96, 2)
        Me.dtpDate.Name = "dtpDate"
        Me.dtpDate.Size = New System.Drawing.Size(20, 20)
        Me.dtpDate.TabIndex = 1
        Me.dtpDate.TabStop = False
        Me.dtpDate.Value = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day, 0, 0, 0, 0)
        '
        'BetterDateTimePicker
        '
        Me.Controls.Add(Me.dtpDate)
        Me.Controls.Add(Me.txtDate)
        Me.Name = "BetterDateTimePicker"
        Me.Size = New System.Drawing.Size(120, 24)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
