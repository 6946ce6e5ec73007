' Bridges procedural chart calls to a graph control. Each shared function takes a window handle
' typed as ISalWindow and rejects Nothing, or any window that is not a SalQuickGraph, by writing a
' warning trace and returning False. Otherwise it forwards its arguments to that control's __Graph
' member and returns True. That True reports only that the handle passed both checks, not how
' __Graph handled the values. Numeric arguments arrive as Decimal or SalDecimal and are narrowed
' to Double or Single before forwarding; only the legend size is first converted from form units
' to pixels. Instance members cover late-bound variable access through SalReflection helpers, a
' walk up the ParentControl chain, and docking properties.
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation

Namespace Windows

    Partial Public Class SalQuickGraph
        Inherits Panel
        Implements ISalControl
        Implements ISalDragDrop
        Implements IDockingControl

        ''' <summary>
        ''' Backing field for TileToParent. As a Boolean field it starts False until the property
        ''' setter assigns it.
        ''' </summary>
        Private m_tileToParent As Boolean

        Public Function CursorClear(lngType As Long) As Boolean Implements ISalWindow.CursorClear
            SalTrace.WriteLine("SalQuickGraph", "CursorClear", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function CursorSetFile(sFile As String, lngType As Long) As Boolean Implements ISalWindow.CursorSetFile
            SalTrace.WriteLine("SalQuickGraph", "CursorSetFile", "Method not implemented", TraceLevel.Warning)
        End Function

        Function InvalidateISalWindow() As Boolean Implements ISalWindow.Invalidate

        End Function

        ''' <summary>
        ''' Maps the ISalWindow Visible member onto the base Panel Visible value. Reads and writes
        ''' through the interface and through the control itself therefore act on the same state.
        ''' </summary>
        Property VisibleISalWindow As Boolean Implements ISalWindow.Visible
            Get
                Return MyBase.Visible
            End Get
            Set(value As Boolean)
                MyBase.Visible = value
            End Set
        End Property

        ''' <summary>
        ''' Convenience overload that passes False for errorOnNotFound. The two-argument overload
        ''' then decides what a missing name yields.
        ''' </summary>
        Public Overloads Function LateGet(varName As String) As Object Implements IVariableLookup.LateGet
            Return LateGet(varName, False)
        End Function

        ''' <summary>
        ''' Delegates to SalReflection.LateGetHelper with this control as the target. The helper's
        ''' Boolean result decides the outcome: result is returned only when it reports True, and on
        ''' False the caller gets Nothing whatever result holds.
        ''' </summary>
        Public Overloads Function LateGet(varName As String, errorOnNotFound As Boolean) As Object Implements IVariableLookup.LateGet
            Dim result As Object = Nothing
            If SalReflection.LateGetHelper(Me, varName, result, errorOnNotFound) Then
                Return result
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Same default as the one-argument LateGet: errorOnNotFound is False when the caller does
        ''' not give it.
        ''' </summary>
        Public Overloads Sub LateSet(varName As String, newValue As Object) Implements IVariableLookup.LateSet
            LateSet(varName, newValue, False)
        End Sub

        ''' <summary>
        ''' Hands the assignment to SalReflection.LateSetHelper with this control as the target. The
        ''' Sub returns no value, so whether the name was found can only surface through the helper
        ''' itself.
        ''' </summary>
        Public Overloads Sub LateSet(varName As String, newValue As Object, errorOnNotFound As Boolean) Implements IVariableLookup.LateSet

            SalReflection.LateSetHelper(Me, varName, newValue, errorOnNotFound)
        End Sub

        ''' <summary>
        ''' Finds the nearest ancestor that implements IVarLookupParent. The direct ParentControl is
        ''' tested first, then each further ParentControl up the chain, until one matches or the
        ''' chain ends in Nothing. Example: for graph, then group, then form, where only the form
        ''' implements the interface, the group fails the first test. The loop then starts at the
        ''' form and returns it.
        ''' </summary>
        Public Function GetParent() As SalSystem.IVarLookupParent Implements ISalControl.GetParent
            Try
                If TypeOf Me.ParentControl Is SalSystem.IVarLookupParent Then
                    Return DirectCast(Me.ParentControl, SalSystem.IVarLookupParent)
                End If
                ' The loop starts at the grandparent because the direct parent was already tested
                ' above. This guard stops the grandparent access from dereferencing Nothing when
                ' the control has no parent at all.
                If Not Me.ParentControl Is Nothing Then
                    Dim pc As IControl
                    pc = Me.ParentControl.ParentControl

                    While Not pc Is Nothing
                        If TypeOf pc Is SalSystem.IVarLookupParent Then
                            Return DirectCast(pc, SalSystem.IVarLookupParent)
                        End If
                        pc = pc.ParentControl
                    End While
                End If
            Catch ex As Exception
                ' Any exception during the walk is traced at Error level with its message only.
                ' Execution then falls through to return Nothing, so to callers a failure looks
                ' the same as having no matching ancestor.
                SalTrace.WriteLine("SalQuickGraph", "GetParent", ex.Message, TraceLevel.Error)
            End Try

            Return Nothing
        End Function

#Region "Properties that are not implemented in WPF"
        ''' <summary>
        ''' The setter only stores the flag in m_tileToParent and the getter returns it unchanged.
        ''' Neither accessor triggers any layout work.
        ''' </summary>
        Public Property TileToParent As Boolean Implements IDockingControl.TileToParent
            Get
                Return m_tileToParent
            End Get
            Set(value As Boolean)
                m_tileToParent = value
            End Set
        End Property

        ''' <summary>
        ''' Reads give 0 and the setter discards its value, so setting a margin and reading it back
        ''' yields 0. LeftMargin, BottomMargin and RightMargin below behave the same way.
        ''' </summary>
        Public Property TopMargin As Double Implements IDockingControl.TopMargin
            Get
                Return 0
            End Get
            Set(value As Double)

            End Set
        End Property

        Public Property LeftMargin As Double Implements IDockingControl.LeftMargin
            Get
                Return 0
            End Get
            Set(value As Double)

            End Set
        End Property

        Public Property BottomMargin As Double Implements IDockingControl.BottomMargin
            Get
                Return 0
            End Get
            Set(value As Double)

            End Set
        End Property

        Public Property RightMargin As Double Implements IDockingControl.RightMargin
            Get
                Return 0
            End Get
            Set(value As Double)

            End Set
        End Property

#End Region

        ''' <summary>
        ''' Nothing is tested before the type because TypeOf on Nothing would also just fail.
        ''' Checking Nothing first lets the trace tell a missing handle apart from a wrong control
        ''' type, although both return False. The points count is forwarded unchanged as Int64, so
        ''' zero or negative counts reach __Graph as given.
        ''' </summary>
        Public Shared Function SetChartRandomData(ByVal hWnd As ISalWindow, ByVal points As Int64) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartRandomData", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartRandomData", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            ' CType cannot fail at this point, because the TypeOf test above has already confirmed
            ' the runtime type.
            CType(hWnd, SalQuickGraph).__Graph.SetChartRandomData(points)
            Return True
        End Function

        ''' <summary>
        ''' Has no payload and forwards a parameterless call. Its only failure paths are the two
        ''' handle checks, each of which returns False before __Graph is touched.
        ''' </summary>
        Public Shared Function ApplyChartProperties(ByVal hWnd As ISalWindow) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "ApplyChartProperties", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "ApplyChartProperties", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.ApplyChartProperties()
            Return True

        End Function

        ''' <summary>
        ''' Same shape as ApplyChartProperties. Nothing in these wrappers orders a reset relative to
        ''' an apply; any required sequence between them is left to the caller.
        ''' </summary>
        Public Shared Function ResetChartProperties(ByVal hWnd As ISalWindow) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "ResetChartProperties", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "ResetChartProperties", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.ResetChartProperties()
            Return True
        End Function

        ''' <summary>
        ''' text is forwarded as given, including Nothing or an empty string. Only the handle is
        ''' validated.
        ''' </summary>
        Public Shared Function SetChartTitle(ByVal hWnd As ISalWindow, ByVal text As String) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartTitle", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartTitle", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartTitle(text)
            Return True
        End Function

        ''' <summary>
        ''' Both colors are forwarded as unparsed strings, in foreColor then backColor order. Both
        ''' parameters are String, so swapping them at a call site or in the forwarding line would
        ''' compile without complaint.
        ''' </summary>
        Public Shared Function SetChartTitleColor(ByVal hWnd As ISalWindow, ByVal foreColor As String, ByVal backColor As String) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartTitleColor", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartTitleColor", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartTitleColor(foreColor, backColor)
            Return True

        End Function

        Public Shared Function SetChartTitleFont(ByVal hWnd As ISalWindow, ByVal family As String, ByVal size As Decimal, ByVal style As Int64, ByVal weight As Int64) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartTitleFont", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartTitleFont", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartTitleFont(family, Convert.ToDouble(size), style, weight)
            Return True
        End Function

        Public Shared Function SetChartLegendColor(ByVal hWnd As ISalWindow, ByVal foreColor As String, ByVal backColor As String) As Boolean
            If hWnd Is Nothing Then
                ' Every trace passes its own method name as the second argument. When copying one
                ' of these wrappers, that string must be changed too, or warnings will point at
                ' the wrong call.
                SalTrace.WriteLine("SalQuickGraph", "SetChartLegendColor", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartLegendColor", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartLegendColor(foreColor, backColor)
            Return True
        End Function

        ''' <summary>
        ''' The Decimal-to-Double conversion is exact for ordinary sizes such as 8 or 12.25. A
        ''' Decimal with more significant digits than a Double holds is rounded to the nearest
        ''' Double.
        ''' </summary>
        Public Shared Function SetChartLegendFont(ByVal hWnd As ISalWindow, ByVal family As String, ByVal size As Decimal, ByVal style As Int64, ByVal weight As Int64) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartLegendFont", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartLegendFont", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartLegendFont(family, Convert.ToDouble(size), style, weight)
            Return True
        End Function

        ''' <summary>
        ''' position and align are independent Int64 codes, forwarded in that order without
        ''' validation. They share a type, so a swap at a call site would not be caught by the
        ''' compiler.
        ''' </summary>
        Public Shared Function SetChartLegendPosition(ByVal hWnd As ISalWindow, ByVal position As Int64, ByVal align As Int64) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartLegendPosition", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartLegendPosition", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartLegendPosition(position, align)
            Return True
        End Function

        ''' <summary>
        ''' shape is an Int64 code forwarded untouched. No range filtering happens before __Graph
        ''' receives it.
        ''' </summary>
        Public Shared Function SetChartLegendMarkerShape(ByVal hWnd As ISalWindow, ByVal shape As Int64) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartLegendMarkerShape", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartLegendMarkerShape", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartLegendMarkerShape(shape)
            Return True
        End Function

        ''' <summary>
        ''' Only the flag is forwarded; hiding or showing the legend changes no color, font or
        ''' position setting in this wrapper.
        ''' </summary>
        Public Shared Function SetChartLegendVisibility(ByVal hWnd As ISalWindow, ByVal bVisible As Boolean) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartLegendVisibility", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartLegendVisibility", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartLegendVisibility(bVisible)
            Return True
        End Function

        ''' <summary>
        ''' Unlike the other wrappers, this one converts units. size is taken in form units, and
        ''' SalWindows.FormUnitsToPixels turns it into pixels before __Graph receives it, with False
        ''' as its second argument and the control's ParentForm as its third.
        ''' </summary>
        Public Shared Function SetChartLegendSize(ByVal hWnd As ISalWindow, ByVal size As Decimal) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartLegendSize", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartLegendSize", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            With CType(hWnd, SalQuickGraph)
                ' ParentForm is read into pf inside the With block, so the conversion uses the
                ' form that hosts this graph instance rather than some other window.
                Dim pf As ISalParentWindow = .ParentForm
                .__Graph.SetChartLegendSize(SalWindows.FormUnitsToPixels(size, False, pf))
            End With
            Return True
        End Function


        ''' <summary>
        ''' Sets the X axis title; the next wrapper does the same for the Y axis. The two differ
        ''' only in which __Graph method they call, and title is forwarded without checks.
        ''' </summary>
        Public Shared Function SetChartAxisXTitle(ByVal hWnd As ISalWindow, ByVal title As String) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXTitle", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXTitle", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartAxisXTitle(title)
            Return True
        End Function

        ''' <summary>
        ''' Y axis counterpart of SetChartAxisXTitle, with the same handle checks and the same
        ''' pass-through of title.
        ''' </summary>
        Public Shared Function SetChartAxisYTitle(ByVal hWnd As ISalWindow, ByVal title As String) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYTitle", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYTitle", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartAxisYTitle(title)
            Return True
        End Function

        ''' <summary>
        ''' Uses the same Decimal-to-Double size conversion as the title and legend fonts, applied
        ''' to the X axis title. The X axis tick label font is set through a different __Graph
        ''' method in SetChartAxisXLabelFont.
        ''' </summary>
        Public Shared Function SetChartAxisXTitleFont(ByVal hWnd As ISalWindow, ByVal family As String, ByVal size As Decimal, ByVal style As Int64, ByVal weight As Int64) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXTitleFont", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXTitleFont", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartAxisXTitleFont(family, Convert.ToDouble(size), style, weight)
            Return True
        End Function

        ''' <summary>
        ''' Y axis title font, forwarded with the same argument order: family, size as Double,
        ''' style, weight.
        ''' </summary>
        Public Shared Function SetChartAxisYTitleFont(ByVal hWnd As ISalWindow, ByVal family As String, ByVal size As Decimal, ByVal style As Int64, ByVal weight As Int64) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYTitleFont", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYTitleFont", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartAxisYTitleFont(family, Convert.ToDouble(size), style, weight)
            Return True
        End Function


        ''' <summary>
        ''' Takes a single color string, unlike the chart title and legend color setters, which take
        ''' a fore and back pair.
        ''' </summary>
        Public Shared Function SetChartAxisXTitleColor(ByVal hWnd As ISalWindow, ByVal color As String) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXTitleColor", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXTitleColor", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartAxisXTitleColor(color)
            Return True
        End Function

        ''' <summary>
        ''' Y axis counterpart: one color string forwarded unparsed to __Graph.
        ''' </summary>
        Public Shared Function SetChartAxisYTitleColor(ByVal hWnd As ISalWindow, ByVal color As String) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYTitleColor", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYTitleColor", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartAxisYTitleColor(color)
            Return True
        End Function

        ''' <summary>
        ''' Font for the X axis labels rather than the axis title. The conversion and argument order
        ''' match the other font wrappers.
        ''' </summary>
        Public Shared Function SetChartAxisXLabelFont(ByVal hWnd As ISalWindow, ByVal family As String, ByVal size As Decimal, ByVal style As Int64, ByVal weight As Int64) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXLabelFont", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXLabelFont", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartAxisXLabelFont(family, Convert.ToDouble(size), style, weight)
            Return True
        End Function

        ''' <summary>
        ''' Font for the Y axis labels; size is converted from Decimal to Double as in the X
        ''' version.
        ''' </summary>
        Public Shared Function SetChartAxisYLabelFont(ByVal hWnd As ISalWindow, ByVal family As String, ByVal size As Decimal, ByVal style As Int64, ByVal weight As Int64) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYLabelFont", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYLabelFont", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartAxisYLabelFont(family, Convert.ToDouble(size), style, weight)
            Return True
        End Function

        ''' <summary>
        ''' Single color string for the X axis labels, kept separate from the X axis title color.
        ''' </summary>
        Public Shared Function SetChartAxisXLabelColor(ByVal hWnd As ISalWindow, ByVal color As String) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXLabelColor", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXLabelColor", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartAxisXLabelColor(color)
            Return True
        End Function

        ''' <summary>
        ''' Single color string for the Y axis labels, forwarded as given.
        ''' </summary>
        Public Shared Function SetChartAxisYLabelColor(ByVal hWnd As ISalWindow, ByVal color As String) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYLabelColor", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYLabelColor", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartAxisYLabelColor(color)
            Return True
        End Function


        ''' <summary>
        ''' Controls the X axis labels only. SetChartAxisXVisibility below targets the axis through
        ''' a distinct __Graph method.
        ''' </summary>
        Public Shared Function SetChartAxisXLabelVisibility(ByVal hWnd As ISalWindow, ByVal bVisible As Boolean) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXLabelVisibility", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXLabelVisibility", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartAxisXLabelVisibility(bVisible)
            Return True
        End Function

        ''' <summary>
        ''' Y axis label counterpart; the Boolean is forwarded unchanged.
        ''' </summary>
        Public Shared Function SetChartAxisYLabelVisibility(ByVal hWnd As ISalWindow, ByVal bVisible As Boolean) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYLabelVisibility", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYLabelVisibility", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartAxisYLabelVisibility(bVisible)
            Return True
        End Function

        ''' <summary>
        ''' Whole X axis visibility, as opposed to the label visibility above. Both wrappers forward
        ''' a plain Boolean.
        ''' </summary>
        Public Shared Function SetChartAxisXVisibility(ByVal hWnd As ISalWindow, ByVal bVisible As Boolean) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXVisibility", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXVisibility", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartAxisXVisibility(bVisible)
            Return True
        End Function

        ''' <summary>
        ''' Whole Y axis visibility; the flag reaches __Graph unchanged once the handle checks pass.
        ''' </summary>
        Public Shared Function SetChartAxisYVisibility(ByVal hWnd As ISalWindow, ByVal bVisible As Boolean) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYVisibility", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYVisibility", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartAxisYVisibility(bVisible)
            Return True
        End Function


        ''' <summary>
        ''' layoutMode is an Int64 code passed straight through. Any interpretation or range
        ''' handling is left to __Graph.
        ''' </summary>
        Public Shared Function SetChartAxisXLayoutMode(ByVal hWnd As ISalWindow, ByVal layoutMode As Int64) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXLayoutMode", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXLayoutMode", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartAxisXLayoutMode(layoutMode)
            Return True
        End Function

        ''' <summary>
        ''' Each SalDecimal goes through CDec to Decimal and then to Single, so precision is lost
        ''' past about seven significant digits. For example, 123456789 becomes 123456792 as a
        ''' Single. labelStep stays Int64. No check that min is below max or that steps is positive
        ''' is made before forwarding.
        ''' </summary>
        Public Shared Function SetChartAxisXMinMaxValue(ByVal hWnd As ISalWindow, ByVal min As SalDecimal, ByVal max As SalDecimal, ByVal steps As SalDecimal, ByVal labelStep As Int64) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXMinMaxValue", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXMinMaxValue", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartAxisXMinMaxValue(Convert.ToSingle(CDec(min)), Convert.ToSingle(CDec(max)), Convert.ToSingle(CDec(steps)), labelStep)
            Return True
        End Function

        ''' <summary>
        ''' Same SalDecimal-to-Single narrowing as the X version, but with no labelStep. Only the X
        ''' axis takes a label interval through these wrappers.
        ''' </summary>
        Public Shared Function SetChartAxisYMinMaxValue(ByVal hWnd As ISalWindow, ByVal min As SalDecimal, ByVal max As SalDecimal, ByVal steps As SalDecimal) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYMinMaxValue", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYMinMaxValue", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartAxisYMinMaxValue(Convert.ToSingle(CDec(min)), Convert.ToSingle(CDec(max)), Convert.ToSingle(CDec(steps)))
            Return True
        End Function

        ''' <summary>
        ''' The angle is forwarded as an Int64 without normalization, so 450 reaches __Graph as 450
        ''' rather than 90.
        ''' </summary>
        Public Shared Function SetChartAxisXLabelAngle(ByVal hWnd As ISalWindow, ByVal angle As Int64) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXLabelAngle", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXLabelAngle", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartAxisXLabelAngle(angle)
            Return True
        End Function

        ''' <summary>
        ''' Y axis counterpart of SetChartAxisXLabelAngle, forwarding the Int64 angle as given.
        ''' </summary>
        Public Shared Function SetChartAxisYLabelAngle(ByVal hWnd As ISalWindow, ByVal angle As Int64) As Boolean
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYLabelAngle", "hWnd is null", TraceLevel.Warning)
                Return False
            ElseIf Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYLabelAngle", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            CType(hWnd, SalQuickGraph).__Graph.SetChartAxisYLabelAngle(angle)
            Return True
        End Function

    End Class

End Namespace
