' Defines the calendar operations a window must offer: selecting and querying dates, and marking
' special dates with colors. It also covers reading or setting editability, style, picture,
' colors, focus date, week start and the month and weekday captions. Calls that handle one date
' return Boolean, while calls that handle several dates or read numeric settings return Long.
' Several calls come in pairs that differ only in collection type, a plain array or SalDateArray
' beside a SalArray, so callers holding either kind reach the same operation.
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows

Public Interface ISalCalendar
    Function ClearSelections() As Boolean
    Function ClearSpecials() As Boolean
    Function GetColor(nColorRole As Long) As Long
    Function GetEditable() As Boolean
    Function GetFocusDate(ByRef dtFocus As SalDate) As Boolean
    Function GetPicture(ByRef picture As String, maxLength As Long) As Boolean
    Function GetSelectedDates(ByRef selDates As SalDateArray) As Long
    Function GetSelectedDates(ByRef selDates As SalArray(Of SalDate)) As Long
    ''' <summary>
    ''' The four arguments are ByRef so the implementation can hand back new collections; they carry
    ''' the same rule type, date, weekday and sequence values that SpecialDate and IsSpecialDate
    ''' take one at a time.
    ''' </summary>
    Function GetSpecialDates(ByRef ruleTypes() As Long, ByRef dates As SalDateArray, ByRef weekdays() As Long, ByRef sequences() As Long) As Long
    Function GetSpecialDates(ByRef ruleTypes() As Long, ByRef dates As SalArray(Of SalDate), ByRef weekdays() As Long, ByRef sequences() As Long) As Long
    Function GetSpecialDates(ByRef ruleTypes As SalNumericArray(Of Long), ByRef dates As SalArray(Of SalDate), ByRef weekdays As SalNumericArray(Of Long), ByRef sequences As SalNumericArray(Of Long)) As Long
    Function GetStyle() As Long
    Function IsSelectedDate(dtSearch As SalDate) As Boolean
    Function IsSpecialDate(ruleType As Long, dtSearch As SalDate, weekday As Long, sequence As Long) As Boolean
    Function IsValid() As Boolean
    Function SelectDate(dtSearch As SalDate, bSelect As Boolean) As Boolean
    Function SelectDates(dtSearch As SalDateArray, bSelect As Boolean) As Long
    Function SelectDates(dtSearch As SalArray(Of SalDate), bSelect As Boolean) As Long
    Function SetColor(colorRole As Long, newColor As Long) As Long
    Function SetEditable(editable As Boolean) As Boolean
    Function SetFocusDate(newFocus As SalDate) As Boolean
'   Old way of passing strings
    Function SetMonthText(monthNames() As String) As Boolean
    Function SetMonthText(monthNames As SalArray(Of String)) As Boolean
    Function SetPicture(picture As String) As Boolean
    Function SetStyle(style As Long, setOn As Boolean) As Long
'   old way of passing strings
    Function SetWeekDayText(weekDayNames() As String) As Boolean
    Function SetWeekDayText(weekDayNames As SalArray(Of String)) As Boolean
    Function SpecialDate(ruleType As Long, dtSearch As SalDate, weekday As Long, sequence As Long, foreColor As Long, backColor As Long, bSelect As Boolean) As Boolean
    Function WeekStartGet() As Long
    Function WeekStartSet(weekday As Long) As Boolean

    Function SalGetDateTime() As SalDate
    Function SalSetDateTime(salDate As SalDate) As Boolean
End Interface

End Namespace
