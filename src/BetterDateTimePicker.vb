''' <summary>
''' A user control that pairs a masked text box (txtDate) with a DateTimePicker (dtpDate), so a date
''' can be typed or picked and can also be left empty as DBNull. DateFormat sets both the text mask
''' and the picker's custom format, both on each set and again at Load. Typed text is committed when
''' the text box loses focus, and picked dates are committed on close-up or on a change in the
''' picker's text. Both paths write objValue, which Value, SQLValue, Day, Month and Year read. The
''' picker's ValueChanged and CloseUp events are raised again to the host.
''' </summary>
Public Class BetterDateTimePicker

    Public Event ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event CloseUp(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Enum DateFormatTypes
        DMY = 0
        MDY = 1
        YMD = 2
    End Enum

#Region "Properties"
    ''' <summary>
    ''' Holds either DBNull or a date. The Value setter stores it as a string, while the picker
    ''' handlers store a Date; readers go through CDate or IsDBNull, so both forms work.
    ''' </summary>
    Private objValue As Object = Convert.DBNull
    Private innerDateFormat As Short
    Private boptional As Boolean = False
    Private bAllowNull As Boolean = True
    Private ValidInput As Boolean = True

    Public ReadOnly Property isValid() As Boolean
        Get
            isValid = ValidInput
        End Get
    End Property

    Public Property AllowNull() As Boolean
        Get
            AllowNull = bAllowNull
        End Get
        Set(ByVal Value As Boolean)
            bAllowNull = Value
            ' IIf evaluates both branches, so today's text is formatted even when nulls are
            ' allowed. Turning AllowNull off fills the text with today but leaves objValue
            ' unchanged.
            txtDate.Text = IIf(bAllowNull, "", getDTPFormatedValue(CStr(Date.Today)))
            If bAllowNull Then
                Me.Value = Convert.DBNull
            End If
        End Set
    End Property

    Public Property Checked() As Boolean
        Set(ByVal Value As Boolean)
            boptional = Value
        End Set
        Get
            Checked = boptional
        End Get
    End Property

    Public Property DateFormat() As DateFormatTypes
        Set(ByVal Value As DateFormatTypes)

            innerDateFormat = Value

            Select Case Value
                Case DateFormatTypes.DMY
                    txtDate.Mask = "##s##s####"
                    dtpDate.CustomFormat = "dd/MM/yyyy"

                Case DateFormatTypes.MDY
                    txtDate.Mask = "##s##s####"
                    dtpDate.CustomFormat = "MM/dd/yyyy"

                Case DateFormatTypes.YMD
                    txtDate.Mask = "####s##s##"
                    dtpDate.CustomFormat = "yyyy/MM/dd"

            End Select

        End Set
        Get
            DateFormat = innerDateFormat
        End Get
    End Property

    Public ReadOnly Property Day() As Short
        Get
            ' Returns 0 when empty; otherwise it reads the picker rather than objValue, so it
            ' relies on the two being kept in step by the handlers below.
            Day = IIf(IsDBNull(objValue), 0, dtpDate.Value.Day)
        End Get
    End Property

    Public ReadOnly Property Month() As Short
        Get
            Month = IIf(IsDBNull(objValue), 0, dtpDate.Value.Month)
        End Get
    End Property

    Public ReadOnly Property Year() As Short
        Get
            Year = IIf(IsDBNull(objValue), 0, dtpDate.Value.Year)
        End Get
    End Property

    Public Property Value() As Object
        Get
            ' The Select has no Case Else, so a stored format outside 0 to 2 makes the getter
            ' return Nothing.
            Value = Nothing

            If Not IsDBNull(objValue) Then
                Select Case innerDateFormat
                    Case DateFormatTypes.DMY
                        Value = Format(CDate(objValue), "dd/MM/yyyy")
                    Case DateFormatTypes.MDY
                        Value = Format(CDate(objValue), "MM/dd/yyyy")
                    Case DateFormatTypes.YMD
                        Value = Format(CDate(objValue), "yyyy/MM/dd")
                End Select
            Else
                Value = Convert.DBNull
            End If
        End Get
        Set(ByVal Value As Object)
            ' Clearing works through the Catch: DBNull.ToString gives an empty string, CDate
            ' throws on it, and the stored value falls back to DBNull with an empty text box.
            Try
                objValue = Value.ToString
                dtpDate.Value = CDate(objValue)
                txtDate.Text = getDTPFormatedValue(objValue)
            Catch mierr As Exception
                objValue = Convert.DBNull
                txtDate.Text = ""
            End Try
        End Set
    End Property

    Public ReadOnly Property SQLValue() As Object
        Get
            If IsDBNull(objValue) Then
                SQLValue = Convert.DBNull
            Else
                ' Always year/month/day whatever DateFormat is, giving one fixed layout for
                ' database use.
                SQLValue = Format(CDate(objValue), "yyyy/MM/dd")
            End If
        End Get
    End Property

#End Region

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        ' 22 pixels are left for the picker's drop-down button, which sits right after the text
        ' box; the height is capped at 25.
        txtDate.Width = Me.Width - 22
        dtpDate.Left = txtDate.Width

        If Me.Height > 25 Then Me.Height = 25
        MyBase.OnResize(e)
    End Sub

    ''' <summary>
    ''' Pads a single-digit day or month with a zero so the text fills the 10-character mask. An
    ''' 8-character "d/m/yyyy" becomes "0d/m/yyyy" and then "0d/0m/yyyy", and a 9-character one pads
    ''' whichever of the first two parts has one digit. Length 10 passes unchanged, and anything
    ''' longer yields an empty string.
    ''' </summary>
    Private Function getDTPFormatedValue(ByVal val As String) As String
        getDTPFormatedValue = ""
        If val.Length = 10 Then
            getDTPFormatedValue = val
        ElseIf val.Length < 9 Then
            getDTPFormatedValue = val.Insert(0, "0").Insert(3, "0")
        ElseIf val.Length < 10 Then
            If val.Split("/"c)(0).Length = 1 Then
                getDTPFormatedValue = val.Insert(0, "0")
            ElseIf val.Split("/"c)(1).Length = 1 Then
                getDTPFormatedValue = val.Insert(3, "0")
            End If
        End If

    End Function

    Private Sub BetterDateTimePicker_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Select Case innerDateFormat
            Case DateFormatTypes.DMY
                txtDate.Mask = "##s##s####"
                dtpDate.CustomFormat = "dd/MM/yyyy"

            Case DateFormatTypes.MDY
                txtDate.Mask = "##s##s####"
                dtpDate.CustomFormat = "MM/dd/yyyy"

            Case DateFormatTypes.YMD
                txtDate.Mask = "####s##s##"
                dtpDate.CustomFormat = "yyyy/MM/dd"
        End Select

        dtpDate.Format = DateTimePickerFormat.Custom
        dtpDate.DropDownAlign = LeftRightAlignment.Right

        ' Only when nulls are not allowed does the control start out showing today's date.
        If Not bAllowNull Then
            dtpDate.Value = Date.Today.Date
            txtDate.Text = getDTPFormatedValue(CStr(dtpDate.Value))
        End If

    End Sub

    Private Sub txtDate_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDate.Leave
        Try
            ' A True Checked skips parsing and leaves the stored value as it was; the blank-mask
            ' text clears it.
            If txtDate.Text <> "  /  /" And Checked = False Then
                ' If CDate fails, the Catch marks the text red and the input invalid, and objValue
                ' keeps its previous value.
                dtpDate.Value = CDate(txtDate.Text)
                objValue = dtpDate.Value
            ElseIf txtDate.Text = "  /  /" Then
                clear()
            End If
            txtDate.ForeColor = Color.Black
            ValidInput = True
        Catch mierr As Exception
            txtDate.ForeColor = Color.Red
            ValidInput = False
        End Try
    End Sub

    Private Sub dtpDate_CloseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpDate.CloseUp
        ' The picked date is stored before CloseUp is raised, so handlers of that event already
        ' see the new Value.
        txtDate.Text = getDTPFormatedValue(CStr(dtpDate.Value))
        objValue = dtpDate.Value

        RaiseEvent CloseUp(sender, e)

    End Sub

    Private Sub dtpDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpDate.TextChanged
        Try
            ' When the Value setter's assignment to dtpDate.Value changes the picker's text, this
            ' handler runs and replaces objValue with the Date before the setter writes the text
            ' box.
            txtDate.Text = getDTPFormatedValue(CStr(dtpDate.Value))
            objValue = dtpDate.Value
            txtDate.ForeColor = Color.Black
            ValidInput = True

        Catch mierr As Exception
            ' Errors are shown to the user instead of being propagated, with the control's Text as
            ' the title.
            MsgBox(mierr.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try

    End Sub

    Private Sub dtpDate_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpDate.ValueChanged
        RaiseEvent ValueChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Without nulls allowed, this resets to today through the Value setter, which also fills the
    ''' text. Either way, the input is marked valid and black.
    ''' </summary>
    Public Sub clear()
        If bAllowNull Then
            txtDate.Text = ""
            Value = Convert.DBNull
            ValidInput = True
        Else
            Value = Date.Today
            ValidInput = True
        End If
        txtDate.ForeColor = Color.Black
    End Sub

    Private Sub txtDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDate.TextChanged
    End Sub
End Class
