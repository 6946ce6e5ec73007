Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows

''' <summary>
''' The calendar control under the name the compiler gives it: a SalCalendar showing a month, whose
''' value is the date the user picks.
''' </summary>
Public Class SalMonthCalendar
    Inherits SalCalendar

    Private ReadOnly m_calendar As New System.Windows.Controls.Calendar()

    Public Sub New()
        Me.Content = m_calendar
        AddHandler m_calendar.SelectedDatesChanged, Sub(s, e) UpdateDateDisplayed(If(m_calendar.SelectedDate.HasValue, New SalDate(m_calendar.SelectedDate.Value), SalDate.Null))
    End Sub

    Protected Overrides Sub UpdateDateDisplayed(value As SalDate)
        MyBase.UpdateDateDisplayed(value)
        Dim shown As Date? = If(value.IsNull, CType(Nothing, Date?), value.Value.Date)
        If Not Nullable.Equals(m_calendar.SelectedDate, shown) Then m_calendar.SelectedDate = shown
    End Sub

    ''' <summary>
    ''' The first selected date.
    ''' </summary>
    Public ReadOnly Property SelectionStart() As Date
        Get
            Return SalGetDateTime().Value
        End Get
    End Property

    Public Property NullableValue() As SalDate
        Get
            Return SalGetDateTime()
        End Get
        Set(value As SalDate)
            SalSetDateTime(value)
        End Set
    End Property

End Class

End Namespace
