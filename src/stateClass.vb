' Holds one private function that returns the current date and time, implicitly converted to a
' String.
Imports ADODB

Public Class stateClass
	Private Function emptyMethod() As String
		Return Now
	End Function

End Class
