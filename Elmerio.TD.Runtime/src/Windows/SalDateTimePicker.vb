Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows

''' <summary>
''' The date picker under the name the compiler gives it: a SalDatePicker whose value is the date
''' typed or picked.
''' </summary>
Public Class SalDateTimePicker
    Inherits SalDatePicker

    Private ReadOnly m_picker As New System.Windows.Controls.DatePicker()

    Public Sub New()
        Me.Content = m_picker
        AddHandler m_picker.SelectedDateChanged, Sub(s, e) UpdateDateDisplayed(If(m_picker.SelectedDate.HasValue, New SalDate(m_picker.SelectedDate.Value), SalDate.Null))
    End Sub

    Protected Overrides Sub UpdateDateDisplayed(value As SalDate)
        MyBase.UpdateDateDisplayed(value)
        Dim shown As Date? = If(value.IsNull, CType(Nothing, Date?), value.Value)
        If Not Nullable.Equals(m_picker.SelectedDate, shown) Then m_picker.SelectedDate = shown
    End Sub

    ''' <summary>
    ''' The date shown, Nothing while the picker is empty.
    ''' </summary>
    Public ReadOnly Property SelectedDate() As Date?
        Get
            Dim shown As SalDate = SalGetDateTime()
            Return If(shown.IsNull, CType(Nothing, Date?), shown.Value)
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
