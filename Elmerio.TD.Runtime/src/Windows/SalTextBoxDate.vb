' Converts between the text shown in a date field and DateTime or SalDate values. Value parses
' Text through ParseDate, using the field's picture and the format provider for its Country, and
' writes through FormatData. NullableValue instead builds a SalDate from Text and maps empty text
' to SalDate.Null. ParseDate tries the culture parser first, and only if that fails does it read
' the text position by position against the picture. The lookup-interface methods all go through
' NullableValue.
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
''' <summary>
''' A user control for SAL dates.
''' </summary>
Public Class SalTextBoxDate
    Inherits SalTextBox
    Implements Elmerio.TD.Runtime.SalSystem.IVarLookupFieldDate

#Region "Properties"

    Public Shared Function ParseDate(strVal As String, strPicture As String, formatProvider As IFormatProvider, timeStyle As Globalization.DateTimeStyles) As DateTime
        Try
            ' Empty text, and Nothing, which VB treats as equal to String.Empty, is thrown here so
            ' that it lands in the catch below. With a picture it then fails the length check and
            ' gives DateTime.MinValue.
            If strVal = String.Empty Then
                Throw New ApplicationException("Date is NULL")
            End If

            ' NoCurrentDateDefault, as passed by Value, leaves a time-only string on 0001-01-01
            ' instead of today's date.
            Dim dt As DateTime = DateTime.Parse(strVal, formatProvider, timeStyle)

            ' In SAL Dates are never months without days, always return year 1899 if year = 1 (would throw anyway)
            If dt.Year = 1 Then
                ' For example "14:30" parses to 0001-01-01 14:30 and becomes 1899-01-01 14:30,
                ' keeping month, day and time.
                dt = New DateTime(1899, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second, dt.Millisecond)
            End If

            Return dt
        Catch ex As Exception
            ' The fallback runs only when there is a picture. Without one, the warning at the end
            ' is logged and the function returns the default DateTime, because no Return is
            ' reached.
            If Not String.IsNullOrEmpty(strPicture) Then
                Dim formatChars As Char() = strPicture.ToCharArray()
                Dim buf As String = strVal
                Dim posBuf As Integer = 0
                Dim posFmt As Integer = 0
                Dim year As Integer = 0

                Dim day As Integer = 0
                Dim month As Integer = 0
                Dim hour As Integer = 0
                Dim minute As Integer = 0
                Dim second As Integer = 0

                ' Day and month names are matched against the current culture, not against the
                ' formatProvider passed in.
                Dim ti As Globalization.DateTimeFormatInfo = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat

                Dim fc As Char
                Dim val As Integer
                Dim intpart As String
                While posFmt < formatChars.Length
                    fc = formatChars(posFmt)
                    Dim fcNext As Integer = posFmt + 1
                    ' -1 marks a run that did not parse as an integer, which sends day and month
                    ' runs to the name lookups.
                    val = -1
                    While fcNext < formatChars.Length AndAlso formatChars(fcNext) = fc
                        fcNext += 1
                    End While

                    ' Each run of one picture character takes as many input characters at the same
                    ' offset, so the input must line up with the picture exactly. For example,
                    ' picture "hh:nn" on "09:45" gives hour 9 and minute 45, and the colon matches
                    ' no case. Input shorter than the picture logs a warning and gives
                    ' DateTime.MinValue.
                    If fcNext > buf.Length Then
                        SalTrace.WriteLine("SalTextBoxDate", "Value,Get", ex.Message, TraceLevel.Warning)
                        Return DateTime.MinValue
                    End If
                    intpart = buf.Substring(posFmt, fcNext - posFmt)

                    Try
                        val = Integer.Parse(intpart)
                    Catch exInt As Exception

                    End Try

                    posFmt = fcNext

                    ' Characters other than d, m, y, h, n and s, such as separators, consume their
                    ' input and set nothing; m means month and n means minute. For example
                    ' "dd.mm.yyyy" on "05.03.2024" gives day 5, month 3 and year 2024.
                    Select Case formatChars(fcNext - 1)
                        Case "d"c, "D"c
                            If val = -1 Then
                                Dim dayIntVal As Integer = SearchDateTimeArray(ti.DayNames, intpart)

                                If dayIntVal = -1 Then
                                    dayIntVal = SearchDateTimeArray(ti.AbbreviatedDayNames, intpart)
                                End If

                                If dayIntVal <> -1 Then
                                    ' Names are compared exactly, case included, and the day
                                    ' becomes the name's index in the week plus one.
                                    day = dayIntVal + 1
                                End If
                            Else
                                day = val
                            End If
                            Exit Select
                        Case "m"c, "M"c
                            If val = -1 Then
                                Dim monthIntVal As Integer = SearchDateTimeArray(ti.MonthNames, intpart)

                                If monthIntVal = -1 Then
                                    monthIntVal = SearchDateTimeArray(ti.AbbreviatedMonthNames, intpart)
                                End If

                                If monthIntVal <> -1 Then
                                    month = monthIntVal + 1
                                End If
                            Else
                                month = val
                            End If
                            Exit Select
                        Case "y"c, "Y"c
                            ' The year is taken as written, so a two-digit run such as "24" gives
                            ' year 24.
                            If val <> -1 Then year = val
                            Exit Select
                        Case "h"c, "H"c
                            If val <> -1 Then hour = val
                            Exit Select
                        Case "n"c, "N"c
                            If val <> -1 Then minute = val
                            Exit Select
                        Case "s"c, "S"c
                            If val <> -1 Then second = val
                            Exit Select
                    End Select
                End While

                Try
                    ' Any year, month or day left at zero makes this constructor throw. The
                    ' failure is logged here and again below, and the default DateTime is
                    ' returned.
                    Return New DateTime(year, month, day, hour, minute, second)
                Catch exDate As Exception
                    SalTrace.WriteLine("SalTextBoxDate", "Value,Get", ex.Message, TraceLevel.Warning)
                End Try
            End If
            SalTrace.WriteLine("SalTextBoxDate", "Value,Get", ex.Message, TraceLevel.Warning)
        End Try
    End Function

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property Value() As DateTime
        Get
            Return ParseDate(Text, m_strPicture, SalFormat.GetFormatProvider(Country), Globalization.DateTimeStyles.NoCurrentDateDefault)
        End Get
        Set(ByVal value As DateTime)
            FormatData(value)
        End Set
    End Property

    ''' <summary>
    ''' Linear exact-match search that returns the first matching index, or -1 when no entry equals
    ''' the key.
    ''' </summary>
    Private Shared Function SearchDateTimeArray(arr As [String](), key As [String]) As Integer
        Dim i As Integer
        For i = 0 To arr.Length - 1
            If arr(i) = key Then
                Return i
            End If
        Next
        Return -1
    End Function

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property NullableValue() As SalSystem.SalDate
        Get
            If Text = String.Empty Then
                Return SalDate.Null
            ElseIf Format = SalFormat.Format.FMT_Picture Then
                ' Picture-formatted fields also pass ExtendedFormat to SalDate; other formats pass
                ' the text alone.
                Return New SalDate(Text, ExtendedFormat)
            End If
            Return New SalDate(Text)
        End Get
        Set(ByVal value As SalSystem.SalDate)
            ' Null clears the text, which the getter reads back as SalDate.Null.
            If value.IsNull Then
                Text = String.Empty
            Else
                FormatData(value.Value)
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property DataType() As Long
        Get
            Return SalWindows.DT_DateTime
        End Get
    End Property

#End Region

#Region "Operations"

    Public Function GetObjectValue() As Object Implements IVarLookupFieldValue.GetObjectValue
        Try
            Return NullableValue
        Catch ex As Exception
            SalTrace.WriteLine("SalTextBoxDate", "GetObjectValue", ex.Message, TraceLevel.Warning)
            Return Nothing
        End Try
    End Function

    Public Sub SetObjectValue(ByVal oValue As Object) Implements IVarLookupFieldValue.SetObjectValue
        Try
            ' If wrapping oValue in a SalDate throws, nothing is assigned. Errors are logged at
            ' Error level rather than rethrown.
            NullableValue = New SalSystem.SalDate(oValue)
        Catch ex As System.Exception
            SalTrace.WriteLine("SalTextBoxDate", "SetObjectValue", ex.Message, TraceLevel.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Unlike GetObjectValue, this method lets exceptions from building the SalDate reach the
    ''' caller.
    ''' </summary>
    Public Function GetValue() As SalDate Implements SalSystem.IVarLookupFieldDate.GetValue
        Return NullableValue
    End Function
    Public Sub SetValue(ByVal value As SalDate) Implements SalSystem.IVarLookupFieldDate.SetValue
        NullableValue = value
    End Sub

#End Region

End Class
End Namespace
