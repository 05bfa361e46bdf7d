''' <summary>
''' Holds summary fields of one mail message: id, date, from, subject, unread flag and atts.
''' </summary>
Public Class MailEnvelop
	Public id As String
	Public [date] As Date
	Public from As String
	Public subject As String
	Public unread As Boolean
	Public atts As Integer
End Class
