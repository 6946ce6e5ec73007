Imports System.Globalization
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows

''' <summary>
''' A SAL control whose face is a WPF control that it holds as its content (the derived class sets
''' Content): the window, label and message members come from SalWPFHost. Base of the calendars
''' (SalCalendar, SalDatePicker), whose ISalCalendar members forward to the Delegate functions
''' below, and of the other controls the compiler names that have no control class of their own.
''' </summary>
Public MustInherit Class SalManagedControl
    Inherits SalWPFHost

    ''' <summary>
    ''' One special-date rule. FindSpecial identifies a rule by RuleType, Day, Weekday and Sequence
    ''' together. ForeColor and BackColor are payload that DelegateSpecialDate overwrites in place.
    ''' </summary>
    Private Class SpecialRule
        Public RuleType As Long
        Public Day As SalDate
        Public Weekday As Long
        Public Sequence As Long
        Public ForeColor As Long
        Public BackColor As Long
    End Class

    ''' <summary>
    ''' This starts as Null. It is written only through UpdateDateDisplayed and read back by
    ''' DelegateSalGetDateTime.
    ''' </summary>
    Private m_dateDisplayed As SalDate = SalDate.Null
    ''' <summary>
    ''' This follows every non-null displayed date. DelegateSetFocusDate can also set it on its own,
    ''' Null included.
    ''' </summary>
    Private m_focusDate As SalDate = SalDate.Null
    ''' <summary>
    ''' The list holds dates with the time stripped by .Value.Date. A date at 14:30 and the same
    ''' date at 09:00 therefore count as one selection.
    ''' </summary>
    Private ReadOnly m_selected As New List(Of Date)
    Private ReadOnly m_specials As New List(Of SpecialRule)
    ''' <summary>
    ''' Maps a colour role to its colour. A role that was never set reads as 0, because a failed
    ''' TryGetValue leaves the default value.
    ''' </summary>
    Private ReadOnly m_colors As New Dictionary(Of Long, Long)
    Private m_editable As Boolean = True
    Private m_picture As String = ""
    Private m_style As Long
    ''' <summary>
    ''' The .NET DayOfWeek values run from Sunday 0 to Saturday 6. Adding 1 maps them onto
    ''' DAY_Sunday (1) to DAY_Saturday (7), the range that DelegateWeekStartSet checks.
    ''' </summary>
    Private m_weekStart As Long = CLng(CultureInfo.CurrentCulture.DateTimeFormat.FirstDayOfWeek) + 1
    ''' <summary>
    ''' This stays Nothing until DelegateSetMonthText stores the caller's array reference. Later
    ''' changes the caller makes to that array show through here.
    ''' </summary>
    Private m_monthNames() As String
    Private m_weekDayNames() As String

    ''' <summary>
    ''' Receives the coerced DateDisplayed value of the derived control.
    ''' </summary>
    Protected Overridable Sub UpdateDateDisplayed(value As SalDate)
        ' The value arrives already coerced by the derived control. Derived classes override this
        ' method to see each change.
        m_dateDisplayed = value
        ' A Null display leaves the previous focus date in place, so clearing the display does not
        ' lose the focus.
        If Not value.IsNull Then m_focusDate = value
    End Sub

    Protected Function DelegateClearSelections() As Boolean
        m_selected.Clear()
        Return True
    End Function

    Protected Function DelegateClearSpecials() As Boolean
        m_specials.Clear()
        Return True
    End Function

    Protected Function DelegateGetColor(nColorRole As Long) As Long
        Dim color As Long
        ' The Boolean result of TryGetValue is ignored. A missing role leaves color at 0.
        m_colors.TryGetValue(nColorRole, color)
        Return color
    End Function

    ''' <summary>
    ''' Returns the colour the role had before.
    ''' </summary>
    Protected Function DelegateSetColor(colorRole As Long, newColor As Long) As Long
        ' The old colour is read before writing, so the caller gets the previous colour. On the
        ' first set of a role this is 0.
        Dim oldColor As Long = DelegateGetColor(colorRole)
        m_colors(colorRole) = newColor
        Return oldColor
    End Function

    Protected Function DelegateGetEditable() As Boolean
        Return m_editable
    End Function

    Protected Function DelegateSetEditable(editable As Boolean) As Boolean
        m_editable = editable
        Return True
    End Function

    Protected Function DelegateGetFocusDate(ByRef dtFocus As SalDate) As Boolean
        dtFocus = m_focusDate
        ' dtFocus is always written. The result is False only when that written value is Null.
        Return Not m_focusDate.IsNull
    End Function

    Protected Function DelegateSetFocusDate(newFocus As SalDate) As Boolean
        m_focusDate = newFocus
        Return True
    End Function

    Protected Function DelegateGetPicture(ByRef picture As String, maxLength As Long) As Boolean
        ' A maxLength of 0 or less means no limit. For example, a 10-character picture
        ' "dd.MM.yyyy" with maxLength 5 returns "dd.MM".
        picture = If(maxLength > 0 AndAlso m_picture.Length > maxLength, m_picture.Substring(0, CInt(maxLength)), m_picture)
        Return True
    End Function

    Protected Function DelegateSetPicture(picture As String) As Boolean
        ' Nothing is stored as an empty string, so the Length check in DelegateGetPicture never
        ' meets a null.
        m_picture = If(picture, "")
        Return True
    End Function

    Protected Function DelegateGetStyle() As Long
        Return m_style
    End Function

    Protected Function DelegateSetStyle(style As Long, setOn As Boolean) As Long
        ' This returns the new style, unlike DelegateSetColor, which returns the old value. For
        ' example, style 5 (binary 101) with 2 set on gives 7, and 7 with 4 set off gives 3.
        m_style = If(setOn, m_style Or style, m_style And Not style)
        Return m_style
    End Function

    Protected Function DelegateGetSelectedDates(ByRef selDates As SalDateArray) As Long
        ' A VB lambda cannot capture a ByRef parameter, so the array is copied into a local first.
        ' The writes go through that local.
        Dim dates As SalDateArray = selDates
        Return SelectedInto(Sub(i, day) dates(i) = day)
    End Function

    Protected Function DelegateGetSelectedDates(ByRef selDates As SalArray(Of SalDate)) As Long
        Dim dates As SalArray(Of SalDate) = selDates
        Return SelectedInto(Sub(i, day) dates(i) = day)
    End Function

    Private Function SelectedInto(ByVal setDate As Action(Of Integer, SalDate)) As Long
        ' Dates are reported in the order they were first selected.
        For i As Integer = 0 To m_selected.Count - 1
            setDate(i, New SalDate(m_selected(i)))
        Next
        Return m_selected.Count
    End Function

    Protected Function DelegateIsSelectedDate(dtSearch As SalDate) As Boolean
        ' A Null search is never selected. Only the date part is compared.
        Return Not dtSearch.IsNull AndAlso m_selected.Contains(dtSearch.Value.Date)
    End Function

    ''' <summary>
    ''' Without CAL_MultiSelect a selection replaces the one before.
    ''' </summary>
    Protected Function DelegateSelectDate(dtSearch As SalDate, bSelect As Boolean) As Boolean
        ' A Null date changes nothing and reports False.
        If dtSearch.IsNull Then Return False
        Dim day As Date = dtSearch.Value.Date
        ' Deselecting reports whether the day was actually in the list.
        If Not bSelect Then Return m_selected.Remove(day)
        ' Without the CAL_MultiSelect bit, selecting clears the list first. Selecting the only
        ' selected day again leaves it as the sole selection and still returns True.
        If (m_style And SalCalendar.CAL_MultiSelect) = 0 Then m_selected.Clear()
        If Not m_selected.Contains(day) Then m_selected.Add(day)
        Return True
    End Function

    Protected Function DelegateSelectDates(dtSearch As SalDateArray, bSelect As Boolean) As Long
        ' This counts the dates for which DelegateSelectDate returned True. With bSelect True and
        ' no CAL_MultiSelect, each call clears the list. For three dates with one Null, the result
        ' is 2 but only the last non-null date stays selected.
        Return Enumerable.Range(0, dtSearch.Length).Count(Function(i) DelegateSelectDate(dtSearch(i), bSelect))
    End Function

    Protected Function DelegateSelectDates(dtSearch As SalArray(Of SalDate), bSelect As Boolean) As Long
        Return Enumerable.Range(0, dtSearch.Length).Count(Function(i) DelegateSelectDate(dtSearch(i), bSelect))
    End Function

    Private Function FindSpecial(ruleType As Long, dtSearch As SalDate, weekday As Long, sequence As Long) As SpecialRule
        For Each rule As SpecialRule In m_specials
            ' For Day to match, both dates must be Null, or both must be non-null with the same
            ' date part. A Null search never matches a dated rule, and a dated search never
            ' matches a Null rule.
            If rule.RuleType = ruleType AndAlso rule.Weekday = weekday AndAlso rule.Sequence = sequence AndAlso
               (rule.Day.IsNull = dtSearch.IsNull) AndAlso (dtSearch.IsNull OrElse rule.Day.Value.Date = dtSearch.Value.Date) Then
                Return rule
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' bSelect True adds the rule (or gives it the new colours), False removes it.
    ''' </summary>
    Protected Function DelegateSpecialDate(ruleType As Long, dtSearch As SalDate, weekday As Long, sequence As Long,
                                           foreColor As Long, backColor As Long, bSelect As Boolean) As Boolean
        Dim rule As SpecialRule = FindSpecial(ruleType, dtSearch, weekday, sequence)
        ' Removing reports False when no rule matches all four keys.
        If Not bSelect Then Return rule IsNot Nothing AndAlso m_specials.Remove(rule)
        ' Updating an existing rule keeps its place in m_specials, and SpecialsInto reports rules
        ' in that order.
        If rule Is Nothing Then
            rule = New SpecialRule With {.RuleType = ruleType, .Day = dtSearch, .Weekday = weekday, .Sequence = sequence}
            m_specials.Add(rule)
        End If
        rule.ForeColor = foreColor
        rule.BackColor = backColor
        Return True
    End Function

    Protected Function DelegateIsSpecialDate(ruleType As Long, dtSearch As SalDate, weekday As Long, sequence As Long) As Boolean
        Return FindSpecial(ruleType, dtSearch, weekday, sequence) IsNot Nothing
    End Function

    Protected Function DelegateGetSpecialDates(ByRef ruleTypes() As Long, ByRef dates As SalDateArray, ByRef weekdays() As Long, ByRef sequences() As Long) As Long
        Dim days As SalDateArray = dates
        Return SpecialsInto(ruleTypes, weekdays, sequences, Sub(i, day) days(i) = day)
    End Function

    Protected Function DelegateGetSpecialDates(ByRef ruleTypes() As Long, ByRef dates As SalArray(Of SalDate), ByRef weekdays() As Long, ByRef sequences() As Long) As Long
        Dim days As SalArray(Of SalDate) = dates
        Return SpecialsInto(ruleTypes, weekdays, sequences, Sub(i, day) days(i) = day)
    End Function

    Protected Function DelegateGetSpecialDates(ByRef ruleTypes As SalNumericArray(Of Long), ByRef dates As SalArray(Of SalDate), ByRef weekdays As SalNumericArray(Of Long), ByRef sequences As SalNumericArray(Of Long)) As Long
        Dim types() As Long = Nothing, days() As Long = Nothing, positions() As Long = Nothing
        ' This calls the SalArray(Of SalDate) overload with plain Long arrays, which SpecialsInto
        ' sizes. The values are then copied into the caller's numeric arrays.
        Dim count As Long = DelegateGetSpecialDates(types, dates, days, positions)
        ' The count converts safely to Integer here because it came from a List count.
        For i As Integer = 0 To CInt(count) - 1
            ruleTypes(i) = types(i)
            weekdays(i) = days(i)
            sequences(i) = positions(i)
        Next
        Return count
    End Function

    ''' <summary>
    ''' One entry a special rule: its type, date (through setDate), weekday and position.
    ''' </summary>
    Private Function SpecialsInto(ByRef ruleTypes() As Long, ByRef weekdays() As Long, ByRef sequences() As Long, ByVal setDate As Action(Of Integer, SalDate)) As Long
        ' With no rules, each of these is ReDim x(-1), which gives an empty array. The method then
        ' returns 0.
        ReDim ruleTypes(m_specials.Count - 1)
        ReDim weekdays(m_specials.Count - 1)
        ReDim sequences(m_specials.Count - 1)
        For i As Integer = 0 To m_specials.Count - 1
            ruleTypes(i) = m_specials(i).RuleType
            ' Day is passed as stored, Null included.
            setDate(i, m_specials(i).Day)
            weekdays(i) = m_specials(i).Weekday
            sequences(i) = m_specials(i).Sequence
        Next
        Return m_specials.Count
    End Function

    Protected Function DelegateIsValid() As Boolean
        ' This always returns True.
        Return True
    End Function

    Protected Function DelegateSetMonthText(monthNames() As String) As Boolean
        m_monthNames = monthNames
        Return True
    End Function

    Protected Function DelegateSetMonthText(monthNames As SalArray(Of String)) As Boolean
        ' The SalArray is copied element by element, from 0 to Length - 1, into a new plain array.
        ' The array overload then stores it.
        Return DelegateSetMonthText(Enumerable.Range(0, monthNames.Length).Select(Function(i) monthNames(i)).ToArray())
    End Function

    Protected Function DelegateSetWeekDayText(weekDayNames() As String) As Boolean
        m_weekDayNames = weekDayNames
        Return True
    End Function

    Protected Function DelegateSetWeekDayText(weekDayNames As SalArray(Of String)) As Boolean
        Return DelegateSetWeekDayText(Enumerable.Range(0, weekDayNames.Length).Select(Function(i) weekDayNames(i)).ToArray())
    End Function

    Protected Function DelegateWeekStartGet() As Long
        Return m_weekStart
    End Function

    ''' <summary>
    ''' weekday is one of the DAY_ constants, DAY_Sunday (1) to DAY_Saturday (7).
    ''' </summary>
    Protected Function DelegateWeekStartSet(weekday As Long) As Boolean
        ' Values outside 1 to 7 are rejected and leave the week start unchanged. For example, 0 or
        ' 8 returns False.
        If weekday < SalCalendar.DAY_Sunday OrElse weekday > SalCalendar.DAY_Saturday Then Return False
        m_weekStart = weekday
        Return True
    End Function

    Protected Function DelegateSalGetDateTime() As SalDate
        Return m_dateDisplayed
    End Function

    Protected Function DelegateSalSetDateTine(salDate As SalDate) As Boolean
        ' The value goes through the Overridable UpdateDateDisplayed, so an override in a derived
        ' control sees it. Along the way, a non-null date also moves the focus date.
        UpdateDateDisplayed(salDate)
        Return True
    End Function

End Class

End Namespace
