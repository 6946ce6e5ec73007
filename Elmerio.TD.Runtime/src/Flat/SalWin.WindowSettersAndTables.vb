' Provides shared procedural entry points that change window properties and drive table windows by
' forwarding each call to methods on the window object itself. Apart from TblPaint, each method
' first rejects a null window. Where the operation needs a narrower capability, it then tests the
' window against ISalControl, ISalField, ISalTopLevelWindow, ISalGrid or SalColumn, and finally
' delegates through a cast. A null or mismatched window causes a warning through SalTrace (class
' name, method label and message) and a failure value of the method's return type, rather than an
' exception. The methods keep no state of their own and need no call order; any state lives in the
' window objects they forward to.
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Database
Imports Elmerio.TD.Runtime.NumberDate

Imports Elmerio.TD.Runtime.Automation

Imports Elmerio.TD.Runtime.Windows
Imports Elmerio.TD.Runtime.Wpf.Controls
Imports Elmerio.TD.Runtime.Wpf.Emulation


Namespace Flat

    Partial Public NotInheritable Class SalWin

        ''' <summary>
        ''' Makes the given button the default button of the form that contains it. Only SalButton
        ''' and SalOptionButton, or subclasses of them, are accepted; any other window is traced and
        ''' returns False. The DirectCast to IButtonControl needs the runtime object to implement
        ''' that interface, otherwise it throws InvalidCastException instead of returning False.
        ''' </summary>
        Public Overloads Shared Function SetDefButton(ByVal obj As Windows.ISalWindow) As Boolean
            ' TypeOf on Nothing is simply False, so without this test a null window would still
            ' return False but would be traced as a wrong type; the separate check only makes the
            ' trace message accurate.
            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "SetDefButton", "Object is null", TraceLevel.Warning)
                Return False
            End If

            ' The form is reached through the button's own ParentForm; if that is Nothing, the
            ' call throws NullReferenceException rather than returning False.
            If TypeOf obj Is Windows.SalButton Then
                DirectCast(obj, Windows.SalButton).ParentForm.SetDefButton(DirectCast(obj, Wpf.Emulation.IButtonControl))
                Return True
            End If

            ' Option buttons take the same route. True is returned without any result from the
            ' form being checked.
            If TypeOf obj Is Windows.SalOptionButton Then
                DirectCast(obj, Windows.SalOptionButton).ParentForm.SetDefButton(DirectCast(obj, Wpf.Emulation.IButtonControl))
                Return True
            End If

            SalTrace.WriteLine("SalWin", "SetDefButton", "Object is not the correct type", TraceLevel.Warning)
            Return False

        End Function

        ''' <summary>
        ''' Writes the control's edited flag directly, so it can mark a field as changed or clear
        ''' that mark. It returns True whenever the window is an ISalControl, because the property
        ''' setter gives no result back.
        ''' </summary>
        Public Overloads Shared Function SetFieldEdit(ByVal obj As Windows.ISalWindow, _
                                             ByVal arg1 As Boolean) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "SetFieldEdit", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.ISalControl) Then
                SalTrace.WriteLine("SalWin", "SetFieldEdit", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            DirectCast(obj, Windows.ISalControl).IsEdited = arg1
            Return True
        End Function

        ''' <summary>
        ''' Requires ISalField, a narrower capability than ISalControl. The result is whatever the
        ''' field's own SetMaxDataLength reports, so the call can return False even after both
        ''' checks pass.
        ''' </summary>
        Public Overloads Shared Function SetMaxDataLength(ByVal obj As Windows.ISalWindow, _
            ByVal arg1 As Long) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "SetMaxDataLength", "Object is null", TraceLevel.Warning)
                Return False
            End If

            ' A window that is an ISalControl but not an ISalField lands here and returns False.
            If Not (TypeOf obj Is Windows.ISalField) Then
                SalTrace.WriteLine("SalWin", "SetMaxDataLength", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return DirectCast(obj, Windows.ISalField).SetMaxDataLength(arg1)

        End Function

        ''' <summary>
        ''' Delegates to SetControlLabelText on the control. SetWindowText below assigns Text on the
        ''' window itself instead, so the two calls change different properties.
        ''' </summary>
        Public Overloads Shared Function SetWindowLabelText(ByVal obj As Windows.ISalWindow, _
                                                       ByVal arg1 As String) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "SetWindowLabelText", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.ISalControl) Then
                SalTrace.WriteLine("SalWin", "SetWindowLabelText", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return DirectCast(obj, Windows.ISalControl).SetControlLabelText(arg1)

        End Function

        ''' <summary>
        ''' No type test: any ISalWindow, including a form, is moved by its own SetLocation. The
        ''' Decimal coordinates pass through unchanged, so their units are whatever that
        ''' implementation expects.
        ''' </summary>
        Public Overloads Shared Function SetWindowLoc(ByVal obj As Windows.ISalWindow, _
                                               ByVal arg1 As Decimal, _
                                               ByVal arg2 As Decimal) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "SetWindowLoc", "Object is null", TraceLevel.Warning)
                Return False
            End If

            Return obj.SetLocation(arg1, arg2)

        End Function

        ''' <summary>
        ''' Like SetWindowLoc, this accepts any window. The two Decimal values are forwarded as
        ''' given, and the result comes from the window's SetSize.
        ''' </summary>
        Public Overloads Shared Function SetWindowSize(ByVal obj As Windows.ISalWindow, _
                                           ByVal arg1 As Decimal, _
                                           ByVal arg2 As Decimal) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "SetWindowSize", "Object is null", TraceLevel.Warning)
                Return False
            End If

            Return obj.SetSize(arg1, arg2)

        End Function

        ''' <summary>
        ''' Assigns Text and reports True for any non-null window. A Nothing string is handed to the
        ''' setter as is.
        ''' </summary>
        Public Overloads Shared Function SetWindowText(ByVal obj As Windows.ISalWindow, _
                                                       ByVal arg1 As String) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "SetWindowText", "Object is null", TraceLevel.Warning)
                Return False
            End If

            obj.Text = arg1
            Return True

        End Function


        ''' <summary>
        ''' Returns the visibility the window had before the call, not whether showing worked.
        ''' Example: a hidden window gives v = False, is made visible, and the caller receives
        ''' False; calling again returns True. A null window also returns False, so False alone
        ''' cannot distinguish a null window from one that was hidden.
        ''' </summary>
        Public Overloads Shared Function ShowWindow(ByVal obj As Windows.ISalWindow) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "ShowWindow", "Object is null", TraceLevel.Warning)
                Return False
            End If

            ' The old value must be read before the assignment below; read afterwards it would
            ' always be True.
            Dim v As Boolean = obj.Visible
            obj.Visible = True
            Return v

        End Function

        ''' <summary>
        ''' A Form is matched before the ISalControl test; it only has Visible set to True, and True
        ''' is returned. Every other window must be an ISalControl, which shows itself and its label
        ''' through ShowControlAndLabel and supplies the result.
        ''' </summary>
        Public Overloads Shared Function ShowWindowAndLabel(ByVal obj As Windows.ISalWindow) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "ShowWindowAndLabel", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If TypeOf obj Is Wpf.Emulation.Form Then
                DirectCast(obj, Wpf.Emulation.Form).Visible = True
                Return True
            End If

            If Not (TypeOf obj Is Windows.ISalControl) Then
                SalTrace.WriteLine("SalWin", "ShowWindowAndLabel", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return DirectCast(obj, Windows.ISalControl).ShowControlAndLabel()
        End Function

        ''' <summary>
        ''' Reads status text into arg1 by reference; arg2 is forwarded untouched, and the Long
        ''' result comes from the window. On a null window it returns 0 and leaves arg1 exactly as
        ''' the caller passed it. StatusGetText is on ISalWindow itself, so no type test is needed.
        ''' </summary>
        Public Overloads Shared Function StatusGetText(ByVal obj As Windows.ISalWindow, _
                                                  ByRef arg1 As String, _
                                                  ByVal arg2 As Long) As Long

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "StatusGetText", "Object is null", TraceLevel.Warning)
                Return 0
            End If

            Return obj.StatusGetText(arg1, arg2)

        End Function

        ''' <summary>
        ''' Like StatusGetText, this is called on the base window interface without a type test, and
        ''' the window's own result is returned.
        ''' </summary>
        Public Overloads Shared Function StatusSetText(ByVal obj As Windows.ISalWindow, _
                                                       ByVal arg1 As String) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "StatusSetText", "Object is null", TraceLevel.Warning)
                Return False
            End If

            Return obj.StatusSetText(arg1)

        End Function

        ''' <summary>
        ''' Unlike the status text calls above, toggling the status bar requires an
        ''' ISalTopLevelWindow. A child control is therefore traced and returns False.
        ''' </summary>
        Public Overloads Shared Function StatusSetVisible(ByVal obj As Windows.ISalWindow, _
                                                          ByVal arg1 As Boolean) As Boolean


            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "StatusSetVisible", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.ISalTopLevelWindow) Then
                SalTrace.WriteLine("SalWin", "StatusSetVisible", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return DirectCast(obj, Windows.ISalTopLevelWindow).StatusSetVisible(arg1)

        End Function

        ''' <summary>
        ''' Shares StatusSetVisible's rule: only an ISalTopLevelWindow is accepted, and its
        ''' TBarSetVisible result is returned.
        ''' </summary>
        Public Overloads Shared Function TBarSetVisible(ByVal obj As Windows.ISalWindow, _
                                                        ByVal arg1 As Boolean) As Boolean


            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TBarSetVisible", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.ISalTopLevelWindow) Then
                SalTrace.WriteLine("SalWin", "TBarSetVisible", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return DirectCast(obj, Windows.ISalTopLevelWindow).TBarSetVisible(arg1)

        End Function

        Public Overloads Shared Sub TblPaint(ByVal hWnd As Windows.ISalWindow)

            ' Not necessary calling since we are using WPF
            SalTrace.WriteLine("SalWin", "TblPaint", "Not Implemented", TraceLevel.Warning)

        End Sub

        ''' <summary>
        ''' This and the Tbl methods after it, except those acting on SalColumn, require an ISalGrid
        ''' and forward their arguments positionally. False is also the rejection value, so a False
        ''' result does not by itself mean the grid's AnyRows test failed.
        ''' </summary>
        Public Overloads Shared Function TblAnyRows(ByVal obj As Windows.ISalWindow, _
                                                    ByVal arg1 As Long, _
                                                    ByVal arg2 As Long) As Boolean


            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblAnyRows", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblAnyRows", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return DirectCast(obj, Windows.ISalGrid).AnyRows(arg1, arg2)

        End Function

        ''' <summary>
        ''' Accepts only a grid; the grid's ClearSelection result is returned unchanged.
        ''' </summary>
        Public Overloads Shared Function TblClearSelection(ByVal obj As Windows.ISalWindow) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblClearSelection", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblClearSelection", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return DirectCast(obj, Windows.ISalGrid).ClearSelection()

        End Function

        ''' <summary>
        ''' In a Decimal function, Return Nothing yields 0D. A null or non-grid window therefore
        ''' gives the same result as a column whose average really is zero. The three Long arguments
        ''' are forwarded in order.
        ''' </summary>
        Public Overloads Shared Function TblColumnAverage(ByVal obj As Windows.ISalWindow, _
                                                          ByVal arg1 As Long, _
                                                          ByVal arg2 As Long, _
                                                          ByVal arg3 As Long) As Decimal


            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblColumnAverage", "Object is null", TraceLevel.Warning)
                ' Nothing converts to 0D here, not to a null reference.
                Return Nothing
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblColumnAverage", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If

            Return DirectCast(obj, Windows.ISalGrid).ColumnAverage(arg1, arg2, arg3)

        End Function

        ''' <summary>
        ''' Fails the same way as TblColumnAverage: rejection returns 0D, indistinguishable from a
        ''' real sum of zero.
        ''' </summary>
        Public Overloads Shared Function TblColumnSum(ByVal obj As Windows.ISalWindow, _
                                                      ByVal arg1 As Long, _
                                                      ByVal arg2 As Long, _
                                                      ByVal arg3 As Long) As Decimal

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblColumnSum", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblColumnSum", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If

            Return DirectCast(obj, Windows.ISalGrid).ColumnSum(arg1, arg2, arg3)

        End Function

        ''' <summary>
        ''' Both Long arguments go to the grid's CopyRows in the same order, and its Boolean result
        ''' is returned.
        ''' </summary>
        Public Overloads Shared Function TblCopyRows(ByVal obj As Windows.ISalWindow, _
                                                    ByVal arg1 As Long, _
                                                    ByVal arg2 As Long) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblCopyRows", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblCopyRows", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return DirectCast(obj, Windows.ISalGrid).CopyRows(arg1, arg2)

        End Function

        ''' <summary>
        ''' The Long from CreateColumn is returned as is; 0 is what this wrapper returns when it
        ''' rejects the window.
        ''' </summary>
        Public Overloads Shared Function TblCreateColumn(ByVal obj As Windows.ISalWindow, _
                                                    ByVal arg1 As Long, _
                                                    ByVal arg2 As Decimal, _
                                                    ByVal arg3 As Long, _
                                                    ByVal arg4 As String) As Long

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblCreateColumn", "Object is null", TraceLevel.Warning)
                Return 0
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblCreateColumn", "Object is not the correct type", TraceLevel.Warning)
                Return 0
            End If

            Return DirectCast(obj, Windows.ISalGrid).CreateColumn(arg1, arg2, arg3, arg4)

        End Function

        ''' <summary>
        ''' Same checks and rejection value as TblCreateColumn, but the argument order differs: the
        ''' String comes third, followed by two Longs.
        ''' </summary>
        Public Overloads Shared Function TblCreateColumnEx(ByVal obj As Windows.ISalWindow, _
                                                    ByVal arg1 As Long, _
                                                    ByVal arg2 As Decimal, _
                                                    ByVal arg3 As String, _
                                                    ByVal arg4 As Long, _
                                                    ByVal arg5 As _
    Long) As Long

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblCreateColumnEx", "Object is null", TraceLevel.Warning)
                Return 0
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblCreateColumnEx", "Object is not the correct type", TraceLevel.Warning)
                Return 0
            End If

            Return DirectCast(obj, Windows.ISalGrid).CreateColumnEx(arg1, arg2, arg3, arg4, arg5)

        End Function

        ''' <summary>
        ''' Returns the created column window, or Nothing when rejected. colPos.Value is narrowed
        ''' with CInt, which throws OverflowException for a value outside Integer range. The class
        ''' name is passed through without checks here.
        ''' </summary>
        Public Overloads Shared Function TblCreateColumnFromClass(ByVal tbl As Windows.ISalWindow, _
                                                           ByVal strClassName As String, _
                                                           ByVal colPos As SalLong) As Windows.ISalWindow

            If tbl Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblCreateColumnFromClass", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If

            If Not (TypeOf tbl Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblCreateColumnFromClass", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If

            ' Only tbl is validated; strClassName may be Nothing or empty when it reaches
            ' CreateColumnFromClass.
            Return DirectCast(tbl, Windows.ISalGrid).CreateColumnFromClass(strClassName, CInt(colPos.Value))

        End Function


        ''' <summary>
        ''' obj must be a grid, while arg4 is cast to SalColumn with DirectCast.
        ''' </summary>
        Public Overloads Shared Function TblDefineRowHeader(ByVal obj As Windows.ISalWindow, _
                                                           ByVal arg1 As String, _
                                                           ByVal arg2 As Long, _
                                                           ByVal arg3 As Long, _
                                                           ByVal arg4 As Windows.ISalWindow) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblDefineRowHeader", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblDefineRowHeader", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            ' DirectCast passes Nothing through as Nothing. A non-column window in arg4 throws
            ' InvalidCastException instead of being traced the way obj is.
            Return DirectCast(obj, Windows.ISalGrid).DefineRowHeader(arg1, arg2, arg3, DirectCast(arg4, Windows.SalColumn))

        End Function

        ''' <summary>
        ''' Forwards the Long and Boolean unchanged to the grid's DefineSplitWindow and returns its
        ''' result.
        ''' </summary>
        Public Overloads Shared Function TblDefineSplitWindow(ByVal obj As Windows.ISalWindow, _
                                                              ByVal arg1 As Long, _
                                                              ByVal arg2 As Boolean) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblDefineSplitWindow", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblDefineSplitWindow", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return DirectCast(obj, Windows.ISalGrid).DefineSplitWindow(arg1, arg2)

        End Function

        ''' <summary>
        ''' Acts on a single column, not a grid: obj must be the SalColumn class or a subclass, for
        ''' example a window returned by TblGetColumnWindow. flags and both values are forwarded in
        ''' order.
        ''' </summary>
        Public Overloads Shared Function DefineCheckBoxColumn(ByVal obj As Windows.ISalWindow, flags As Long, _
                                                              checkedValue As String, uncheckValue As String) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblGetColumnTitle", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.SalColumn) Then
                SalTrace.WriteLine("SalWin", "TblGetColumnTitle", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return (DirectCast(obj, Windows.SalColumn)).DefineCheckBoxColumn(flags, checkedValue, _
                                                                             uncheckValue)
        End Function

        ''' <summary>
        ''' Shares DefineCheckBoxColumn's requirement of a SalColumn; flags and nLines are forwarded
        ''' unchanged.
        ''' </summary>
        Public Overloads Shared Function DefineDropDownListColumn(obj As Windows.ISalWindow, _
                                     flags As Long, nLines As Long) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblGetColumnTitle", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.SalColumn) Then
                SalTrace.WriteLine("SalWin", "TblGetColumnTitle", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return (DirectCast(obj, Windows.SalColumn)).DefineDropDownListColumn(flags, nLines)
        End Function

        ''' <summary>
        ''' Also column-level: a grid window is rejected here even though it passes the ISalGrid
        ''' checks elsewhere.
        ''' </summary>
        Public Overloads Shared Function DefinePopupEditColumn(ByVal obj As Windows.ISalWindow, _
            ByVal flags As Long, _
            ByVal nLines As Long) As _
            Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblGetColumnTitle", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.SalColumn) Then
                SalTrace.WriteLine("SalWin", "TblGetColumnTitle", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return (DirectCast(obj, Windows.SalColumn)).DefinePopupEditColumn(flags, nLines)
        End Function

        ''' <summary>
        ''' The row argument is a SalLong here, unlike the Long row parameters of the other Tbl
        ''' calls; it is forwarded unchanged with arg2.
        ''' </summary>
        Public Overloads Shared Function TblDeleteRow(ByVal obj As Windows.ISalWindow, _
                                                ByVal arg1 As SalLong, _
                                                ByVal arg2 As Long) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblDeleteRow", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblDeleteRow", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return DirectCast(obj, Windows.ISalGrid).DeleteRow(arg1, arg2)

        End Function

        ''' <summary>
        ''' Takes only the window; the grid's DestroyColumns result is returned.
        ''' </summary>
        Public Overloads Shared Function TblDestroyColumns(ByVal obj As Windows.ISalWindow) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblDestroyColumns", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblDeleteRow", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return DirectCast(obj, Windows.ISalGrid).DestroyColumns()

        End Function

        ''' <summary>
        ''' Only the window is checked; the SqlHandle is forwarded even if it is Nothing, leaving
        ''' that case to DoDeletes. The second argument is a Long here, while DoInserts and
        ''' DoUpdates take a Boolean.
        ''' </summary>
        Public Overloads Shared Function TblDoDeletes(ByVal obj As Windows.ISalWindow, _
                                                ByVal arg1 As SqlHandle, _
                                                ByVal arg2 As Long) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblDoDeletes", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblDoDeletes", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return DirectCast(obj, Windows.ISalGrid).DoDeletes(arg1, arg2)

        End Function

        ''' <summary>
        ''' Same checks as TblDoDeletes; the SqlHandle and Boolean go to the grid's DoInserts
        ''' unchanged.
        ''' </summary>
        Public Overloads Shared Function TblDoInserts(ByVal obj As Windows.ISalWindow, _
                                                ByVal arg1 As SqlHandle, _
                                                ByVal arg2 As Boolean) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblDoInserts", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblDoInserts", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return DirectCast(obj, Windows.ISalGrid).DoInserts(arg1, arg2)
        End Function

        ''' <summary>
        ''' Same checks as TblDoInserts; the result comes from the grid's DoUpdates.
        ''' </summary>
        Public Overloads Shared Function TblDoUpdates(ByVal obj As Windows.ISalWindow, _
                                                        ByVal arg1 As SqlHandle, _
                                                        ByVal arg2 As Boolean) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblDoUpdates", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblDoInserts", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return DirectCast(obj, Windows.ISalGrid).DoUpdates(arg1, arg2)

        End Function

        ''' <summary>
        ''' Returns the Long from the grid's FetchRow; 0 is returned when the window is rejected.
        ''' </summary>
        Public Overloads Shared Function TblFetchRow(ByVal obj As Windows.ISalWindow, _
                                                     ByVal arg1 As Long) As Long

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblFetchRow", "Object is null", TraceLevel.Warning)
                Return 0
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblFetchRow", "Object is not the correct type", TraceLevel.Warning)
                Return 0
            End If

            Return DirectCast(obj, Windows.ISalGrid).FetchRow(arg1)

        End Function


        ''' <summary>
        ''' This overload and the next differ only in the ByRef type of arg1, SalDecimal or SalLong;
        ''' the compiler picks one by the declared type of the caller's variable. ByRef lets the
        ''' grid write a value back into that variable; on rejection the variable is left unchanged.
        ''' </summary>
        Public Overloads Shared Function TblFindNextRow(ByVal obj As Windows.ISalWindow, _
                                          ByRef arg1 As SalDecimal, _
                                          ByVal arg2 As Long, _
                                          ByVal arg3 As Long) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblFindNextRow", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblFindNextRow", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return DirectCast(obj, Windows.ISalGrid).FindNextRow(arg1, arg2, arg3)

        End Function

        ''' <summary>
        ''' The SalLong overload applies the same checks and routes to the matching FindNextRow
        ''' overload on ISalGrid.
        ''' </summary>
        Public Overloads Shared Function TblFindNextRow(ByVal obj As Windows.ISalWindow, _
                                                        ByRef arg1 As SalLong, _
                                                        ByVal arg2 As Long, _
                                                        ByVal arg3 As Long) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblFindNextRow", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblFindNextRow", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return DirectCast(obj, Windows.ISalGrid).FindNextRow(arg1, arg2, arg3)

        End Function

        ''' <summary>
        ''' Mirrors the TblFindNextRow pair in the opposite direction: the SalDecimal variable is
        ''' passed by reference and left as it was if the window is rejected.
        ''' </summary>
        Public Overloads Shared Function TblFindPrevRow(ByVal obj As Windows.ISalWindow, _
                                          ByRef arg1 As SalDecimal, _
                                          ByVal arg2 As Long, _
                                          ByVal arg3 As Long) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblFindPrevRow", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblFindPrevRow", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return DirectCast(obj, Windows.ISalGrid).FindPrevRow(arg1, arg2, arg3)

        End Function

        ''' <summary>
        ''' The SalLong counterpart of the previous overload, resolved by the type of the caller's
        ''' variable.
        ''' </summary>
        Public Overloads Shared Function TblFindPrevRow(ByVal obj As Windows.ISalWindow, _
                                          ByRef arg1 As SalLong, _
                                          ByVal arg2 As Long, _
                                          ByVal arg3 As Long) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblFindPrevRow", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblFindPrevRow", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return DirectCast(obj, Windows.ISalGrid).FindPrevRow(arg1, arg2, arg3)

        End Function

        ''' <summary>
        ''' arg2 receives the text by reference and is untouched when the window is rejected, so
        ''' check the Boolean result before reading it.
        ''' </summary>
        Public Overloads Shared Function TblGetColumnText(ByVal obj As Windows.ISalWindow, _
                                                          ByVal arg1 As Long, _
                                                          ByRef arg2 As String) As Boolean

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblGetColumnText", "Object is null", TraceLevel.Warning)
                Return False
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblGetColumnText", "Object is not the correct type", TraceLevel.Warning)
                Return False
            End If

            Return DirectCast(obj, Windows.ISalGrid).GetColumnText(arg1, arg2)

        End Function

        ''' <summary>
        ''' Requires a SalColumn like the Define*Column methods, not a grid. The title is returned
        ''' through arg1 by reference, and 0 is returned on rejection.
        ''' </summary>
        Public Overloads Shared Function TblGetColumnTitle(ByVal obj As Windows.ISalWindow, _
                                               ByRef arg1 As String, _
                                               ByVal arg2 As Long) As Long

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblGetColumnTitle", "Object is null", TraceLevel.Warning)
                Return 0
            End If

            If Not (TypeOf obj Is Windows.SalColumn) Then
                SalTrace.WriteLine("SalWin", "TblGetColumnTitle", "Object is not the correct type", TraceLevel.Warning)
                Return 0
            End If

            Return DirectCast(obj, Windows.SalColumn).GetColumnTitle(arg1, arg2)

        End Function

        ''' <summary>
        ''' Looks up a column of a grid and returns it as SalColumn, or Nothing on rejection. Its
        ''' result is the kind of window that TblGetColumnTitle and the Define*Column methods
        ''' require, and it can be passed to them directly.
        ''' </summary>
        Public Overloads Shared Function TblGetColumnWindow(ByVal obj As Windows.ISalWindow, _
                                                   ByVal arg1 As Long, _
                                                   ByVal arg2 As Long) As Windows.SalColumn

            If obj Is Nothing Then
                SalTrace.WriteLine("SalWin", "TblGetColumnWindow", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If

            If Not (TypeOf obj Is Windows.ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblGetColumnWindow", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If

            Return DirectCast(obj, Windows.ISalGrid).GetColumnWindow(arg1, arg2)

        End Function

    End Class

End Namespace
