''' <summary>
''' Holds one attachment's position, file path and name as public fields.
''' </summary>
Public Class MailAttach
	Public position As Integer
	Public path As String
	Public name As String
End Class
