' Makes the managed calendar control satisfy ISalCalendar and adds a bindable DateDisplayed
' property. Each interface member is a one-line pass-through to a Delegate-prefixed method of the
' same class with the same arguments, so ByRef outputs and return values reach the caller
' unchanged. The shared constructor registers the dependency property once per type, and its
' change callback routes each new value to UpdateDateDisplayed, keeping the shown date in step
' with bindings.
Imports System.Globalization
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Wpf.Common

Namespace Windows

Partial Public Class SalCalendar
    Inherits SalManagedControl
    Implements ISalCalendar

#Region "Fields"
    ''' <summary>
    ''' Assigned once in the shared constructor and read-only afterwards, so the registration cannot
    ''' be replaced at run time.
    ''' </summary>
    Private Shared ReadOnly DateDisplayedProperty As DependencyProperty
#End Region

#Region "Static Constructor"
    ''' <summary>
    ''' Runs once before the class is first used; registering here rather than per instance matters
    ''' because WPF rejects a second registration of the same property name on the same owner type.
    ''' </summary>
    Shared Sub New()
        ' Default is SalDate.Null and bindings are two-way unless they say otherwise, so a bound
        ' source also receives dates set from inside the control.
        DateDisplayedProperty = DependencyProperty.Register("DateDisplayed", GetType(SalDate), GetType(SalCalendar),
            New FrameworkPropertyMetadata(SalDate.Null,
                FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                Sub(d, e)
                    ' Property-changed callback: casts the sender back to the calendar and passes
                    ' the new date on, so setting DateDisplayed from code or from a binding
                    ' triggers the same update.
                    DirectCast(d, SalCalendar).UpdateDateDisplayed(DirectCast(e.NewValue, SalDate))
                End Sub,
                Function(d, s)
                    ' Coerce callback: the assigned value is run through ToDate with the current
                    ' culture before it becomes the effective value, so any culture-dependent
                    ' conversion follows the user's current settings.
                    Return s.ToDate(CultureInfo.CurrentCulture)
                End Function))
    End Sub
#End Region

#Region "Implementation of ISalCalendar"
    Public Function ClearSelections() As Boolean Implements ISalCalendar.ClearSelections
        Return DelegateClearSelections()
    End Function

    Public Function ClearSpecials() As Boolean Implements ISalCalendar.ClearSpecials
        Return DelegateClearSpecials()
    End Function

    Public Function GetColor(nColorRole As Long) As Long Implements ISalCalendar.GetColor
        Return DelegateGetColor(nColorRole)
    End Function

    Public Function GetEditable() As Boolean Implements ISalCalendar.GetEditable
        Return DelegateGetEditable()
    End Function

    ''' <summary>
    ''' dtFocus is ByRef and handed straight on, so the focus date written by the delegate lands in
    ''' the caller's variable.
    ''' </summary>
    Public Function GetFocusDate(ByRef dtFocus As SalDate) As Boolean Implements ISalCalendar.GetFocusDate
        Return DelegateGetFocusDate(dtFocus)
    End Function

    Public Function GetPicture(ByRef picture As String, maxLength As Long) As Boolean Implements ISalCalendar.GetPicture
        Return DelegateGetPicture(picture, maxLength)
    End Function

    ''' <summary>
    ''' The SalArray and SalDateArray overloads each forward to the delegate overload matching their
    ''' argument type; the Long result is passed back as is.
    ''' </summary>
    Public Function GetSelectedDates(ByRef selDates As SalArray(Of SalDate)) As Long Implements ISalCalendar.GetSelectedDates
        Return DelegateGetSelectedDates(selDates)
    End Function

    Public Function GetSelectedDates(ByRef selDates As SalDateArray) As Long Implements ISalCalendar.GetSelectedDates
        Return DelegateGetSelectedDates(selDates)
    End Function

    ''' <summary>
    ''' Three overloads mirror the interface's three signatures; every array argument stays ByRef
    ''' through the call, so arrays replaced by the delegate reach the caller.
    ''' </summary>
    Public Function GetSpecialDates(ByRef ruleTypes() As Long, ByRef dates As SalArray(Of SalDate), ByRef weekdays() As Long, ByRef sequences() As Long) As Long Implements ISalCalendar.GetSpecialDates
        Return DelegateGetSpecialDates(ruleTypes, dates, weekdays, sequences)
    End Function

    Public Function GetSpecialDates(ByRef ruleTypes As SalNumericArray(Of Long), ByRef dates As SalArray(Of SalDate), ByRef weekdays As SalNumericArray(Of Long), ByRef sequences As SalNumericArray(Of Long)) As Long Implements ISalCalendar.GetSpecialDates
        Return DelegateGetSpecialDates(ruleTypes, dates, weekdays, sequences)
    End Function

    Public Function GetSpecialDates(ByRef ruleTypes() As Long, ByRef dates As SalDateArray, ByRef weekdays() As Long, ByRef sequences() As Long) As Long Implements ISalCalendar.GetSpecialDates
        Return DelegateGetSpecialDates(ruleTypes, dates, weekdays, sequences)
    End Function

    Public Function GetStyle() As Long Implements ISalCalendar.GetStyle
        Return DelegateGetStyle()
    End Function

    Public Function IsSelectedDate(dtSearch As SalDate) As Boolean Implements ISalCalendar.IsSelectedDate
        Return DelegateIsSelectedDate(dtSearch)
    End Function

    Public Function IsSpecialDate(ruleType As Long, dtSearch As SalDate, weekday As Long, sequence As Long) As Boolean Implements ISalCalendar.IsSpecialDate
        Return DelegateIsSpecialDate(ruleType, dtSearch, weekday, sequence)
    End Function

    Public Function IsValid() As Boolean Implements ISalCalendar.IsValid
        Return DelegateIsValid()
    End Function

    Public Function SelectDate(dtSearch As SalDate, bSelect As Boolean) As Boolean Implements ISalCalendar.SelectDate
        Return DelegateSelectDate(dtSearch, bSelect)
    End Function

    Public Function SelectDates(dtSearch As SalArray(Of SalDate), bSelect As Boolean) As Long Implements ISalCalendar.SelectDates
        Return DelegateSelectDates(dtSearch, bSelect)
    End Function

    Public Function SelectDates(dtSearch As SalDateArray, bSelect As Boolean) As Long Implements ISalCalendar.SelectDates
        Return DelegateSelectDates(dtSearch, bSelect)
    End Function

    Public Function SetColor(colorRole As Long, newColor As Long) As Long Implements ISalCalendar.SetColor
        Return DelegateSetColor(colorRole, newColor)
    End Function

    Public Function SetEditable(editable As Boolean) As Boolean Implements ISalCalendar.SetEditable
        Return DelegateSetEditable(editable)
    End Function

    Public Function SetFocusDate(newFocus As SalDate) As Boolean Implements ISalCalendar.SetFocusDate
        Return DelegateSetFocusDate(newFocus)
    End Function

    ''' <summary>
    ''' Plain string array and SalArray overloads forward separately; SetWeekDayText below follows
    ''' the same pattern.
    ''' </summary>
    Public Function SetMonthText(monthNames() As String) As Boolean Implements ISalCalendar.SetMonthText
        Return DelegateSetMonthText(monthNames)
    End Function

    Public Function SetMonthText(monthNames As SalArray(Of String)) As Boolean Implements ISalCalendar.SetMonthText
        Return DelegateSetMonthText(monthNames)
    End Function

    Public Function SetPicture(picture As String) As Boolean Implements ISalCalendar.SetPicture
        Return DelegateSetPicture(picture)
    End Function

    Public Function SetStyle(style As Long, setOn As Boolean) As Long Implements ISalCalendar.SetStyle
        Return DelegateSetStyle(style, setOn)
    End Function

    Public Function SetWeekDayText(weekDayNames() As String) As Boolean Implements ISalCalendar.SetWeekDayText
        Return DelegateSetWeekDayText(weekDayNames)
    End Function

    Public Function SetWeekDayText(weekDayNames As SalArray(Of String)) As Boolean Implements ISalCalendar.SetWeekDayText
        Return DelegateSetWeekDayText(weekDayNames)
    End Function

    ''' <summary>
    ''' All seven values go through in interface order; the delegate alone decides how rule type,
    ''' weekday and sequence combine.
    ''' </summary>
    Public Function SpecialDate(ruleType As Long,
                                dtSearch As SalDate,
                                weekday As Long,
                                sequence As Long,
                                foreColor As Long,
                                backColor As Long,
                                bSelect As Boolean) As Boolean Implements ISalCalendar.SpecialDate
        Return DelegateSpecialDate(ruleType, dtSearch, weekday, sequence, foreColor, backColor, bSelect)
    End Function

    Public Function WeekStartGet() As Long Implements ISalCalendar.WeekStartGet
        Return DelegateWeekStartGet()
    End Function

    Public Function WeekStartSet(weekday As Long) As Boolean Implements ISalCalendar.WeekStartSet
        Return DelegateWeekStartSet(weekday)
    End Function

    Public Function SalGetDateTime() As SalDate Implements ISalCalendar.SalGetDateTime
        Return DelegateSalGetDateTime()
    End Function

    Public Function SalSetDateTime(salDate As SalDate) As Boolean Implements ISalCalendar.SalSetDateTime
        Return DelegateSalSetDateTine(salDate)
    End Function

#End Region

End Class
End Namespace
