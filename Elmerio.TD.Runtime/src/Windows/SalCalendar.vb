' Holds only named Long constants for a calendar control, grouped by prefix: notification codes,
' style bit flags, color indices, recurrence kinds, weekdays and week-of-month positions. Callers
' pass or compare them as plain numbers.
Namespace Windows

    Public Class SalCalendar

        ''' <summary>
        ''' CALN_ErrSpace is negative, so it cannot collide with the positive codes 1 to 3 that
        ''' follow.
        ''' </summary>
        Public Const CALN_ErrSpace As Long = (-1)
        Public Const CALN_DateChanged As Long = 1
        Public Const CALN_DateFinished As Long = 2
        Public Const CALN_Scroll As Long = 3
        ''' <summary>
        ''' Each CAL_ value is a distinct power of two, so styles can be combined with Or and tested
        ''' with And; for example, CAL_ShowGrid Or CAL_ShowFocus gives 1536.
        ''' </summary>
        Public Const CAL_AlternateButtons As Long = 4096
        Public Const CAL_EnableButtons As Long = 4
        Public Const CAL_EnableKeyboard As Long = 8
        Public Const CAL_EtchedLook As Long = 16
        Public Const CAL_MultiSelect As Long = 32
        Public Const CAL_SelectExtra As Long = 64
        Public Const CAL_SelectSpecial As Long = 128
        Public Const CAL_ShowExtra As Long = 256
        Public Const CAL_ShowFocus As Long = 512
        Public Const CAL_ShowGrid As Long = 1024
        Public Const CAL_ShowSpecial As Long = 2048
        ''' <summary>
        ''' The color indices are not contiguous: only 2, 3, 10, 11 and 13 are defined.
        ''' </summary>
        Public Const COLOR_CAL_BackExtra As Long = 2
        Public Const COLOR_CAL_BackLabel As Long = 3
        Public Const COLOR_CAL_ForeDays As Long = 10
        Public Const COLOR_CAL_ForeExtra As Long = 11
        Public Const COLOR_CAL_ForeMonth As Long = 13
        ''' <summary>
        ''' In the SPECIAL_, DAY_ and SEQ_ groups, zero means unset, so a default Long reads as no
        ''' choice.
        ''' </summary>
        Public Const SPECIAL_Unset As Long = 0
        Public Const SPECIAL_OneTime As Long = 1
        Public Const SPECIAL_Weekly As Long = 2
        Public Const SPECIAL_MonthlyDOM As Long = 3
        Public Const SPECIAL_MonthlyDOW As Long = 4
        Public Const SPECIAL_Yearly As Long = 5
        Public Const SPECIAL_YearlyDOW As Long = 6
        Public Const DAY_Unset As Long = 0
        ''' <summary>
        ''' Days count from Sunday as 1 to Saturday as 7.
        ''' </summary>
        Public Const DAY_Sunday As Long = 1
        Public Const DAY_Monday As Long = 2
        Public Const DAY_Tuesday As Long = 3
        Public Const DAY_Wednesday As Long = 4
        Public Const DAY_Thursday As Long = 5
        Public Const DAY_Friday As Long = 6
        Public Const DAY_Saturday As Long = 7
        Public Const SEQ_Unset As Long = 0
        Public Const SEQ_First As Long = 1
        Public Const SEQ_Second As Long = 2
        Public Const SEQ_Third As Long = 3
        Public Const SEQ_Fourth As Long = 4
        ''' <summary>
        ''' SEQ_Last takes 5, the slot after Fourth.
        ''' </summary>
        Public Const SEQ_Last As Long = 5

    End Class

End Namespace
