Imports System.Globalization
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Wpf.Common


Namespace Windows

Partial Public Class SalDatePicker
    Inherits SalManagedControl
    Implements ISalCalendar

#Region "Fields"
    ''' <summary>
    ''' A separate registration with owner SalDatePicker. WPF accepts the same name "DateDisplayed"
    ''' here because the owner type differs from SalCalendar's.
    ''' </summary>
    Private Shared ReadOnly DateDisplayedProperty As DependencyProperty

    Private isLoaded As Boolean
#End Region

#Region "Static Constructor"
    ''' <summary>
    ''' Same metadata as SalCalendar: SalDate.Null default, two-way binding, and coercion through
    ''' ToDate with the current culture before UpdateDateDisplayed runs.
    ''' </summary>
    Shared Sub New()
        ' The shared constructor runs once, before the type is first used. That matters because
        ' WPF throws if the same name is registered twice for the same owner type, and a ReadOnly
        ' shared field can only be assigned here.
        DateDisplayedProperty = DependencyProperty.Register("DateDisplayed", GetType(SalDate), GetType(SalDatePicker),
            New FrameworkPropertyMetadata(SalDate.Null,
                FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                Sub(d, e)
                    ' DirectCast throws if the value reaching the callback is not a SalDate.
                    DirectCast(d, SalDatePicker).UpdateDateDisplayed(DirectCast(e.NewValue, SalDate))
                End Sub,
                Function(d, s)
                    ' The lambda leaves s untyped, so it arrives as the callback's Object value
                    ' and ToDate is bound at run time. A value without a matching ToDate throws.
                    ' CurrentCulture is read on each coercion from the calling thread, so the same
                    ' value can coerce differently under another culture.
                    Return s.ToDate(CultureInfo.CurrentCulture)
                End Function))

    End Sub
#End Region

#Region "Implementation of ISalCalendar"
    ''' <summary>
    ''' Each member forwards unchanged to its Delegate method.
    ''' </summary>
    Public Function ClearSelections() As Boolean Implements ISalCalendar.ClearSelections
        ' Nothing is checked, raised or stored around these calls, so results, side effects and
        ' failures all come from the delegate methods. None of these members reads or writes
        ' DateDisplayedProperty itself.
        Return DelegateClearSelections()
    End Function

    Public Function ClearSpecials() As Boolean Implements ISalCalendar.ClearSpecials
        Return DelegateClearSpecials()
    End Function

    Public Function GetColor(nColorRole As Long) As Long Implements ISalCalendar.GetColor
        ' nColorRole goes through as the same Long. Which roles are valid, and what an unknown
        ' role gives back, is decided entirely by DelegateGetColor.
        Return DelegateGetColor(nColorRole)
    End Function

    Public Function GetEditable() As Boolean Implements ISalCalendar.GetEditable
        Return DelegateGetEditable()
    End Function

    ''' <summary>
    ''' ByRef passes through, so a value written by the delegate reaches the caller.
    ''' </summary>
    Public Function GetFocusDate(ByRef dtFocus As SalDate) As Boolean Implements ISalCalendar.GetFocusDate
        Return DelegateGetFocusDate(dtFocus)
    End Function

    Public Function GetPicture(ByRef picture As String, maxLength As Long) As Boolean Implements ISalCalendar.GetPicture
        ' maxLength is not applied here. Any limit on the length of the text written back into
        ' picture is left to DelegateGetPicture.
        Return DelegateGetPicture(picture, maxLength)
    End Function

    ''' <summary>
    ''' This overload and the next differ only in the array type. The compiler picks one from the
    ''' declared type of the caller's variable, and each calls the matching DelegateGetSelectedDates
    ''' overload.
    ''' </summary>
    Public Function GetSelectedDates(ByRef selDates As SalArray(Of SalDate)) As Long Implements ISalCalendar.GetSelectedDates
        Return DelegateGetSelectedDates(selDates)
    End Function

    Public Function GetSelectedDates(ByRef selDates As SalDateArray) As Long Implements ISalCalendar.GetSelectedDates
        Return DelegateGetSelectedDates(selDates)
    End Function

    ''' <summary>
    ''' GetSpecialDates has three overloads matching the three forms in ISalCalendar, and all four
    ''' arrays stay ByRef.
    ''' </summary>
    Public Function GetSpecialDates(ByRef ruleTypes() As Long, ByRef dates As SalArray(Of SalDate), ByRef weekdays() As Long, ByRef sequences() As Long) As Long Implements ISalCalendar.GetSpecialDates
        Return DelegateGetSpecialDates(ruleTypes, dates, weekdays, sequences)
    End Function

    ''' <summary>
    ''' Only this form takes SalNumericArray for the rule, weekday and sequence arrays. The other
    ''' two take plain Long arrays and differ in whether dates is a SalArray or a SalDateArray.
    ''' </summary>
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

    ''' <summary>
    ''' These four parameters match the first four of SpecialDate, in the same order.
    ''' </summary>
    Public Function IsSpecialDate(ruleType As Long, dtSearch As SalDate, weekday As Long, sequence As Long) As Boolean Implements ISalCalendar.IsSpecialDate
        Return DelegateIsSpecialDate(ruleType, dtSearch, weekday, sequence)
    End Function

    Public Function IsValid() As Boolean Implements ISalCalendar.IsValid
        Return DelegateIsValid()
    End Function

    Public Function SelectDate(dtSearch As SalDate, bSelect As Boolean) As Boolean Implements ISalCalendar.SelectDate
        Return DelegateSelectDate(dtSearch, bSelect)
    End Function

    ''' <summary>
    ''' bSelect applies to the whole array in one call, and the Long result comes back from
    ''' DelegateSelectDates unchanged.
    ''' </summary>
    Public Function SelectDates(dtSearch As SalArray(Of SalDate), bSelect As Boolean) As Long Implements ISalCalendar.SelectDates
        Return DelegateSelectDates(dtSearch, bSelect)
    End Function

    Public Function SelectDates(dtSearch As SalDateArray, bSelect As Boolean) As Long Implements ISalCalendar.SelectDates
        Return DelegateSelectDates(dtSearch, bSelect)
    End Function

    ''' <summary>
    ''' SetColor returns Long, while SetEditable and SetFocusDate return Boolean. Each value is
    ''' returned exactly as its delegate gives it, without conversion.
    ''' </summary>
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
    ''' A plain String array and a SalArray(Of String) each reach their own overload of
    ''' DelegateSetMonthText. SetWeekDayText below follows the same pairing.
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

    Public Function SpecialDate(ruleType As Long,
                                dtSearch As SalDate,
                                weekday As Long,
                                sequence As Long,
                                foreColor As Long,
                                backColor As Long,
                                bSelect As Boolean) As Boolean Implements ISalCalendar.SpecialDate
        ' The seven arguments keep their order: the four shared with IsSpecialDate, then the two
        ' colors, then bSelect.
        Return DelegateSpecialDate(ruleType, dtSearch, weekday, sequence, foreColor, backColor, bSelect)
    End Function

    Public Function WeekStartGet() As Long Implements ISalCalendar.WeekStartGet
        Return DelegateWeekStartGet()
    End Function

    ''' <summary>
    ''' WeekStartSet and WeekStartGet both carry the weekday as a Long, and this class applies no
    ''' range check in either direction.
    ''' </summary>
    Public Function WeekStartSet(weekday As Long) As Boolean Implements ISalCalendar.WeekStartSet
        Return DelegateWeekStartSet(weekday)
    End Function

    ''' <summary>
    ''' The date is read by the delegate, not taken from DateDisplayedProperty in this class.
    ''' </summary>
    Public Function SalGetDateTime() As SalDate Implements ISalCalendar.SalGetDateTime
        Return DelegateSalGetDateTime()
    End Function

    ''' <summary>
    ''' Forwards to DelegateSalSetDateTine, the same delegate name that SalCalendar uses.
    ''' </summary>
    Public Function SalSetDateTime(salDate As SalDate) As Boolean Implements ISalCalendar.SalSetDateTime
        ' This method does not assign DateDisplayedProperty directly. The coercion and change
        ' callback registered above apply only when that property itself is set.
        Return DelegateSalSetDateTine(salDate)
    End Function
#End Region


End Class

End Namespace
