Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalChildGrid

    ' ISalWindow: the control as a SAL window, through SalControlWindow.


    Private ReadOnly Property ISalWindow_ParentForm() As ISalParentWindow Implements ISalWindow.ParentForm
        Get
            ' When m_AltRoot is set, the parent form is taken from it. Otherwise
            ' SalWindows.FindParentForm looks for the form starting from this grid.
            Return If(m_AltRoot Is Nothing, SalWindows.FindParentForm(Me), m_AltRoot.ParentForm)
        End Get
    End Property

    ''' <summary>
    ''' The grid reports the child-table type without checking its contents. A derived class can
    ''' override this to report another type.
    ''' </summary>
    Public Overridable ReadOnly Property ControlType() As Long Implements ISalWindow.ControlType
        Get
            Return SalWindows.TYPE_ChildTable
        End Get
    End Property

    ''' <summary>
    ''' This private interface member reads and writes the grid's own Enabled property.
    ''' </summary>
    Private Property ISalWindow_Enabled() As Boolean Implements ISalWindow.Enabled
        Get
            Return Me.Enabled
        End Get
        Set(ByVal value As Boolean)
            Me.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' The tick is passed to SalControlWindow along with the timer sender, so the shared code
    ''' handles it for this grid.
    ''' </summary>
    Private Sub ISalWindow_OnTick(ByVal sender As Object, ByVal e As System.EventArgs) Implements ISalWindow.OnTick
        SalControlWindow.OnTick(Me, sender)
    End Sub

    Public Function BringWindowToTop() As Boolean Implements ISalWindow.BringWindowToTop
        Return SalControlWindow.BringWindowToTop(Me)
    End Function

    Public Function Center() As Boolean Implements ISalWindow.Center
        Return SalControlWindow.Center(Me)
    End Function

    ''' <summary>
    ''' InvalidateVisual only schedules a redraw. The method returns True without waiting for the
    ''' redraw or checking that it happened.
    ''' </summary>
    Private Function ISalWindow_Invalidate() As Boolean Implements ISalWindow.Invalidate
        Me.InvalidateVisual()
        Return True
    End Function

    Public Function PutFocus() As Boolean Implements ISalWindow.PutFocus
        Return SalControlWindow.PutFocus(Me)
    End Function

    Public Function GetState() As Long Implements ISalWindow.GetState
        Return SalControlWindow.GetState(Me)
    End Function

    ''' <summary>
    ''' The item name is the control's Name property. The call cannot fail, so it always returns
    ''' True.
    ''' </summary>
    Public Function GetItemName(ByRef strItemName As String) As Boolean Implements ISalWindow.GetItemName
        strItemName = Me.Name
        Return True
    End Function

    ''' <summary>
    ''' The grid's current Text is passed along with Length. SalControlWindow.GetText decides what
    ''' goes into strText and which count is returned.
    ''' </summary>
    Public Function GetText(ByRef strText As String, ByVal Length As Long) As Long Implements ISalWindow.GetText
        Return SalControlWindow.GetText(Me.Text, strText, Length)
    End Function

    Public Function GetNextChild(ByVal lngTypeMask As Long) As ISalWindow Implements ISalWindow.GetNextChild
        Return SalControlWindow.GetNextChild(Me, Me, lngTypeMask)
    End Function

    Public Function WindowClassName() As String Implements ISalWindow.WindowClassName
        ' When m_AltRoot is set, the name comes from that object's runtime type instead of this
        ' grid's type. This follows the same rule as ParentForm.
        Return If(m_AltRoot Is Nothing, Me, m_AltRoot).GetType().Name
    End Function

    ''' <summary>
    ''' The location and size getters return SalDecimal values by reference, while the setters take
    ''' plain Decimal. Callers therefore use different types to read and to write.
    ''' </summary>
    Public Function GetLocation(ByRef X As SalDecimal, ByRef Y As SalDecimal) As Boolean Implements ISalWindow.GetLocation
        Return SalControlWindow.GetLocation(Me, X, Y)
    End Function

    Public Function SetLocation(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.SetLocation
        Return SalControlWindow.SetLocation(Me, X, Y)
    End Function

    Public Function MoveObject(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.MoveObject
        Return SalControlWindow.MoveObject(Me, X, Y)
    End Function

    Public Function GetSize(ByRef Width As SalDecimal, ByRef Height As SalDecimal) As Boolean Implements ISalWindow.GetSize
        Return SalControlWindow.GetSize(Me, Width, Height)
    End Function

    Public Function SetSize(ByVal Width As Decimal, ByVal Height As Decimal) As Boolean Implements ISalWindow.SetSize
        Return SalControlWindow.SetSize(Me, Width, Height)
    End Function

    ''' <summary>
    ''' This grid is given to SalWindows as the reference window for the conversion. The next method
    ''' converts back to form units in the same way.
    ''' </summary>
    Public Function FormUnitsToPixels(ByVal FormUnits As Decimal, ByVal bVertical As Boolean) As Long Implements ISalWindow.FormUnitsToPixels
        Return SalWindows.FormUnitsToPixels(FormUnits, bVertical, Me)
    End Function

    Public Function PixelsToFormUnits(ByVal NumPixels As Long, ByVal bVertical As Boolean) As Decimal Implements ISalWindow.PixelsToFormUnits
        Return SalWindows.PixelsToFormUnits(NumPixels, bVertical, Me)
    End Function

    Public Function FontSet(ByVal FontName As String, ByVal Size As Long, ByVal EnhancementFlags As Long) As Boolean Implements ISalWindow.FontSet
        Return SalControlWindow.FontSet(Me, FontName, Size, EnhancementFlags)
    End Function

    Public Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
        Return SalControlWindow.FontGet(Me, FontName, Size, EnhancementFlags)
    End Function

    ''' <summary>
    ''' The shared helper only fills SalLong outputs. This overload and the next two read into
    ''' SalLong temporaries and then convert whichever outputs the caller declared as SalDecimal.
    ''' The conversion runs even when the helper returns False, and that Boolean is passed back
    ''' unchanged.
    ''' </summary>
    Public Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
        Dim longSize As SalLong
        Dim result As Boolean = SalControlWindow.FontGet(Me, FontName, longSize, EnhancementFlags)
        Size = longSize.ToSalDecimal()
        Return result
    End Function

    ''' <summary>
    ''' Only the flags go through a temporary here, because Size is already a SalLong and is filled
    ''' directly.
    ''' </summary>
    Public Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
        Dim longFlags As SalLong
        Dim result As Boolean = SalControlWindow.FontGet(Me, FontName, Size, longFlags)
        EnhancementFlags = longFlags.ToSalDecimal()
        Return result
    End Function

    ''' <summary>
    ''' Both values are read into temporaries and converted in the same order as the single-value
    ''' overloads.
    ''' </summary>
    Public Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
        Dim longSize, longFlags As SalLong
        Dim result As Boolean = SalControlWindow.FontGet(Me, FontName, longSize, longFlags)
        Size = longSize.ToSalDecimal()
        EnhancementFlags = longFlags.ToSalDecimal()
        Return result
    End Function

    ''' <summary>
    ''' The index chooses which SAL color slot is read. Its meaning is decided inside
    ''' SalControlWindow.SalColorGet.
    ''' </summary>
    Public Function SalColorGet(ByVal salColorIndex As Long) As Long Implements ISalWindow.SalColorGet
        Return SalControlWindow.SalColorGet(Me, salColorIndex)
    End Function

    Public Function SalColorSet(ByVal salColorIndex As Long, ByVal salColor As Long) As Boolean Implements ISalWindow.SalColorSet
        Return SalControlWindow.SalColorSet(Me, salColorIndex, salColor)
    End Function

    ''' <summary>
    ''' The menu and the flags are passed through unchanged, so how the popup is shown is decided by
    ''' SalControlWindow.
    ''' </summary>
    Public Function ContextMenuSetPopup(ByVal menuName As SalContextMenu, ByVal flags As Long) As Boolean Implements ISalWindow.ContextMenuSetPopup
        Return SalControlWindow.ContextMenuSetPopup(Me, menuName, flags)
    End Function

    ''' <summary>
    ''' StatusGetText also sends back the helper's returned count unchanged, the same way GetText
    ''' does.
    ''' </summary>
    Public Function StatusGetText(ByRef Text As String, ByVal MaxLen As Long) As Long Implements ISalWindow.StatusGetText
        Return SalControlWindow.StatusGetText(Me, Text, MaxLen)
    End Function

End Class
End Namespace
