''' <summary>
''' Text box of BetterDateTimePicker that keeps its text in the shape of Mask: # takes a digit and
''' s shows the date separator, so "##s##s####" reads "25/12/2024". Unfilled places are blanks
''' and trailing blanks are not part of Text: an empty DMY box reads "  /  /".
''' </summary>
Public Class BetterEditBox
    Inherits System.Windows.Forms.TextBox

    Private strMask As String = ""

    Public Property Mask() As String
        Get
            Return strMask
        End Get
        Set(ByVal Value As String)
            Dim strTesto As String = Me.Text
            strMask = Value
            Me.Text = strTesto
        End Set
    End Property

    ''' <summary>
    ''' The digits of the value fill the # places in order; anything past them is dropped.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text.TrimEnd()
        End Get
        Set(ByVal Value As String)
            If strMask = "" Then
                MyBase.Text = Value
                Exit Property
            End If
            Dim strCifre As String = ""
            For Each c As Char In If(Value, "")
                If Char.IsDigit(c) Then strCifre &= c
            Next
            Dim sbTesto As New System.Text.StringBuilder(modello())
            For i As Integer = 0 To strMask.Length - 1
                If strMask(i) = "#"c AndAlso strCifre <> "" Then
                    sbTesto(i) = strCifre(0)
                    strCifre = strCifre.Substring(1)
                End If
            Next
            MyBase.Text = sbTesto.ToString
        End Set
    End Property

    Private Function modello() As String
        Return strMask.Replace("#"c, " "c).Replace("s", Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator)
    End Function

    ''' <summary>
    ''' A digit goes into the next # place from the caret and Backspace blanks the one before it;
    ''' every other key is refused.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If strMask = "" Then
            MyBase.OnKeyPress(e)
            Exit Sub
        End If
        e.Handled = True
        Dim sbTesto As New System.Text.StringBuilder(MyBase.Text.PadRight(strMask.Length))
        Dim intPos As Integer = Me.SelectionStart
        If Char.IsDigit(e.KeyChar) Then
            While intPos < strMask.Length AndAlso strMask(intPos) <> "#"c
                intPos += 1
            End While
            If intPos >= strMask.Length Then Exit Sub
            sbTesto(intPos) = e.KeyChar
            intPos += 1
        ElseIf e.KeyChar = ControlChars.Back Then
            Do
                intPos -= 1
            Loop While intPos >= 0 AndAlso strMask(intPos) <> "#"c
            If intPos < 0 Then Exit Sub
            sbTesto(intPos) = " "c
        Else
            Exit Sub
        End If
        MyBase.Text = sbTesto.ToString
        Me.SelectionStart = intPos
    End Sub
End Class
