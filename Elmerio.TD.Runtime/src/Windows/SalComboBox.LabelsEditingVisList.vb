Imports System
Imports System.Collections.ObjectModel
Imports System.Diagnostics
Imports Elmerio.TD.Runtime.Windows
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Runtime = Elmerio.TD.Runtime

Namespace Windows
Partial Public Class SalComboBox
    Inherits Wpf.Emulation.ComboBox
    Implements ISalList, ISalField, IMessageable, SalSystem.IVarLookupFieldString, ISalDragDrop

#Region "Class Specific Declares"


#Region "Properties"

    ''' <summary>
    ''' When set, Add switches the base Sorted property on after every insertion.
    ''' </summary>
    Private m_bSorted As Boolean

    ''' <summary>
    ''' This is Nothing when no label is attached, and every label helper checks it before use.
    ''' </summary>
    Private m_lblMyLabel As Wpf.Emulation.Label

    ''' <summary>
    ''' This names the label control that InitializeLabel looks up among the parent's controls.
    ''' </summary>
    Private m_labelName As String

    Public Property IsEdited() As Boolean Implements ISalControl.IsEdited
        Get
            Return m_bEdited
        End Get
        Set(ByVal Value As Boolean)
            m_bEdited = Value
        End Set
    End Property

#End Region

#End Region

#Region "Class Specific Events"



#End Region

#Region "Class Specific Code"


    ''' <summary>
    '''   Defines the tab stops for the different windows displayed in an application.
    ''' </summary>
    ''' <param name="insertAfterControl"> the control after which
    ''' this control in the tab order, or <b>Nothing</b>. </param>
    ''' <returns> True if successful, False if not. </returns>
    Public Function VisWinSetTabOrder(ByVal insertAfterControl As ISalControl) As Boolean Implements ISalControl.VisWinSetTabOrder
        Try
            If Not insertAfterControl Is Nothing Then
                Dim otherControl As IControl = insertAfterControl

                ' Both controls are made tab stops first, so the swapped indexes take effect even
                ' if either control was skipped before.
                otherControl.TabStop = True
                MyBase.TabStop = True

                ' The two controls swap tab indexes, only when this combo comes first, rather than
                ' shifting the rest of the order.
                ' For example, this combo at 2 and insertAfterControl at 5 end up at 5 and 2.
                Dim ordinal As Integer = MyBase.TabIndex
                Dim otherOrdinal As Integer = otherControl.TabIndex

                If ordinal < otherOrdinal Then
                    MyBase.TabIndex = otherOrdinal
                    otherControl.TabIndex = ordinal
                End If
                Return True
            Else
                ' Passing Nothing removes this control from tab navigation instead of moving it,
                ' and still reports success.
                MyBase.TabStop = False
                Return True
            End If
        Catch ex As Exception
            Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "VisWinSetTabOrder", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Takes a reference string and returns the label for a control, converted to a string dynamic. 
    ''' Obsolete.
    ''' </summary>
    ''' <param name="strText">String that holds the control's label.</param>
    ''' <param name="intLength">Numeric that contains the function's string length.</param>
    ''' <returns>Returns a numeric dynamic with the following values: if the function is successful, the returned numeric holds the length of the string in the returned reference string.
    ''' If the function is unsuccessful, the returned numeric is 0. 
    ''' </returns>
    ''' <remarks>
    ''' This function is obsolete and is provided for backward compatibility only.
    ''' Users should now employ the VisWinGetControlLabelText function instead.
    ''' </remarks>
    Public Function GetControlLabelText(ByRef strText As String, ByVal intLength As Long) As Long Implements ISalControl.GetControlLabelText
        Try
            ' Without a label, strText is cleared and 0 is returned, the same result as an empty
            ' label text.
            If m_lblMyLabel Is Nothing Then
                strText = String.Empty
                Return 0
            End If

            Dim intActualLength As Long = m_lblMyLabel.Text.Length()

            ' The label text is cut to intLength characters. For example, an 8-character label
            ' with intLength 4 gives the first 4 characters and returns 4, while intLength 20
            ' gives all 8 and returns 8. A negative intLength makes Substring throw before strText
            ' is assigned, so strText keeps the caller's value and 0 is returned.
            If intLength < intActualLength Then
                strText = m_lblMyLabel.Text.Substring(0, intLength)
            Else
                If intLength >= intActualLength Then
                    strText = m_lblMyLabel.Text
                End If
            End If

            Return strText.Length()
        Catch ex As Exception
            Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "GetControlLabelText", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Assigns text to a static, array, or integral field control label. Obsolete.
    ''' </summary>
    ''' <param name="strText">String that contains the text to assign.</param>
    ''' <returns>Returns a boolean dynamic with the following values: True if successful;
    ''' False if there was an error
    ''' (for example, the function was invoked for a control that does not have a label).
    ''' </returns>
    ''' <remarks>
    ''' This function is obsolete and is provided for backward compatibility only.
    ''' Users should now employ the VisWinSetControlLabelText function instead.
    ''' </remarks>
    Public Function SetControlLabelText(ByVal strText As String) As Boolean Implements ISalControl.SetControlLabelText
        Try
            ' With no label attached, the text is discarded and True is still returned.
            If Not m_lblMyLabel Is Nothing Then
                m_lblMyLabel.Text = strText
            End If
            Return True
        Catch ex As Exception
            Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "SetControlLabelText", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Hides a control and its label.  Obsolete function.
    ''' </summary>
    ''' <returns>Returns a boolean dynamic with the following values: True if successful.
    ''' False if the function is invoked for a control already hidden.
    ''' </returns>
    ''' <remarks>
    ''' This function is obsolete and is provided for backward compatibility only.
    ''' Users should now employ the VisWinControlSetVisible function instead.
    ''' </remarks>
    Public Function HideControlAndLabel() As Boolean Implements ISalControl.HideControlAndLabel
        Try
            ' An already hidden control returns False and leaves the label's visibility as it is.
            If MyBase.Visible Then
                MyBase.Hide()
                If Not m_lblMyLabel Is Nothing Then
                    m_lblMyLabel.Visible = False
                End If
                Return True
            End If
            Return False
        Catch ex As Exception
            Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "HideControlAndLabel", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    '''   If the Label property contains the name of a label,
    '''   this function assigns the label control to the Label property.
    ''' </summary>
    ''' <remarks>
    ''' This function is not callable from code,
    ''' it is only called when the user specifies the Label property in the Visual Builder.
    ''' </remarks>
    Public Sub InitializeLabel() Implements ISalControl.InitializeLabel
        ' An empty or unset label name leaves Label untouched.
        If Not String.IsNullOrEmpty(m_labelName) Then

            ' Only direct children of ParentControl are searched, and the first control with the
            ' matching name that is a Label wins. With no match, Label keeps its previous value.
            ' This method has no handler, so a missing ParentControl throws to the caller.
            For Each ctrl As IControl In Me.ParentControl.Controls
                If ctrl.Name = m_labelName AndAlso TypeOf ctrl Is Wpf.Emulation.Label Then
                    Me.Label = ctrl
                    Exit For
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Shows a control and its label. Obsolete.
    ''' </summary>
    ''' <returns>Returns a boolean dynamic with the following values: True if successful;
    ''' False if the function is invoked for a control already visible.
    ''' </returns>
    ''' <remarks>
    ''' This function is obsolete and is provided for backward compatibility only.
    ''' Users should now employ the VisWinControlSetVisible function instead.
    ''' </remarks>
    Public Function ShowControlAndLabel() As Boolean Implements ISalControl.ShowControlAndLabel
        Try
            ' Both the control and any attached label are shown, and True is returned whether or
            ' not the control was already visible.
            MyBase.Show()
            If Not m_lblMyLabel Is Nothing Then
                m_lblMyLabel.Visible = True
            End If
            Return True
        Catch ex As Exception
            Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "ShowControlAndLabel", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Disables access to a control and its label. Obsolete.
    ''' </summary>
    ''' <returns>Returns a boolean dynamic with the following values: True if successful;
    ''' False otherwise.
    ''' </returns>
    ''' <remarks>
    ''' This function is obsolete and is provided for backward compatibility only.
    ''' Users should now employ the VisWinControlSetEnabled function instead.
    ''' </remarks>
    Public Function DisableControlAndLabel() As Boolean Implements ISalControl.DisableControlAndLabel
        Try
            ' The control is disabled even when no label is attached, and True is returned in both
            ' cases.
            MyBase.Enabled = False
            If Not m_lblMyLabel Is Nothing Then
                m_lblMyLabel.Enabled = False
            End If
            Return True
        Catch ex As Exception
            Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "DisableControlAndLabel", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Enables access to a control and its label. Obsolete.
    ''' </summary>
    ''' <returns>Returns a boolean dynamic with the following values: True if successful;
    ''' False otherwise.
    ''' </returns>
    ''' <remarks>
    ''' This function is obsolete and is provided for backward compatibility only.
    ''' Users should now employ the VisWinControlSetEnabled function instead.
    ''' </remarks>
    Public Function EnableControlAndLabel() As Boolean Implements ISalControl.EnableControlAndLabel
        Try
            ' The control is enabled even when no label is attached, and True is returned in both
            ' cases.
            MyBase.Enabled = True
            If Not m_lblMyLabel Is Nothing Then
                m_lblMyLabel.Enabled = True
            End If
            Return True
        Catch ex As Exception
            Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "EnableControlAndLabel", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gets a window reference to the label associated with the control.
    ''' </summary>
    ''' <returns>returns Returns the reference if this method is successful; returns NULL if
    ''' there is no label associated with this object.</returns>
    Public Function GetWindowLabel() As ISalWindow Implements ISalControl.GetWindowLabel
        ' A label is returned only when the form-wide bStaticsAsWindows flag is set and the label
        ' is an ISalWindow. Otherwise Nothing is returned, even when a label is attached.
        If SalManagedForm.bStaticsAsWindows AndAlso (TypeOf Me.Label Is ISalWindow) Then
            Return Me.Label
        End If
        Return Nothing
    End Function

#End Region

#Region "ISalDragDrop Implementation"
    Public Function DropFilesAcceptFiles(bAccept As Boolean) As Boolean Implements ISalControl.DropFilesAcceptFiles
        ' Only AllowDrop is switched, and the result is always True.
        Me.AllowDrop = bAccept
        Return True
    End Function
#End Region

#Region "Windows specific functions " 

#Region "Question Functions for cut,undo,past etc. "
    '--------------------------------------------------------------------------------------------------
    ' Returns a Boolean dynamic that can be assigned to a control object's Enabled property.
    ' 
    ' The function returns True when text is selected  and thus can be deleted.
    '--------------------------------------------------------------------------------------------------
    Public Function Can_Cut() As Boolean Implements ISalControl.Can_Cut
        ' The clipboard is left untouched; only the selection is inspected.
        If MyBase.SelectedText <> String.Empty Then
            Return True

        End If
        Return False

    End Function
    '--------------------------------------------------------------------------------------------------
    ' Returns a Boolean dynamic that can be assigned to a control object's Enabled property.
    ' For WINDOWS, returns True if the control has a string in the clipboard.
    ' For OS/2, returns True if the control has a string in the Undo() buffer.
    '--------------------------------------------------------------------------------------------------
    Public Function Can_Undo() As Boolean Implements ISalControl.Can_Undo
        ' Undo here means restoring the text held on the clipboard, so it is possible whenever the
        ' clipboard yields a non-empty string. Copied clears the clipboard first, so
        ' this reflects whatever was last copied.
        Dim charString As String = String.Empty
        SalWindows.PasteString(charString)
        If charString <> String.Empty Then
            Return True

        End If
        Return False
    End Function

    '--------------------------------------------------------------------------------------------------
    ' Returns a Boolean dynamic that can be assigned to a control object's Enabled property.
    ' 
    ' The function returns True when I am able to paste
    '--------------------------------------------------------------------------------------------------
    Public Function Can_Paste() As Boolean Implements ISalControl.Can_Paste
        Return True

    End Function

#End Region

#Region "Action Functions"
    '--------------------------------------------------------------------------------------------------
    ' Cuts the selected text in the control and inserts it into the Clipboard.
    ' Returns a boolean dynamic.
    '--------------------------------------------------------------------------------------------------
    Public Function C_u_t() As Boolean Implements ISalControl.C_u_t
        ' The selected text is copied to the clipboard before it is removed.
        If Me.Can_Cut() = True Then
            SalWindows.CopyString(MyBase.SelectedText)
            ' The emulated combo box reports its whole Text as SelectedText, so the cut
            ' empties the field.
            MyBase.Text = Replace(MyBase.Text, MyBase.SelectedText, String.Empty)
            Return True
        Else
            Return False
        End If

    End Function
    '--------------------------------------------------------------------------------------------------
    ' Copies the contents of the Clipboard into the control at the current insertion point. 
    ' Returns a boolean dynamic.
    '--------------------------------------------------------------------------------------------------
    Public Function Pasted() As Boolean Implements ISalControl.Pasted
        Dim clip As String = String.Empty
        SalWindows.PasteString(clip)
        ' The clipboard text replaces the selection of the edit box, or is inserted at its caret;
        ' with no edit box it replaces the whole Text. The call always reports True.
        If MyBase.FindTextBox() Is Nothing Then
            MyBase.Text = clip
        Else
            MyBase.Text = MyBase.Text.Remove(MyBase.SelectionStart, MyBase.SelectionLength).Insert(MyBase.SelectionStart, clip)
        End If
        Return True
    End Function
    '--------------------------------------------------------------------------------------------------
    ' Copies the text in the control specified by the dynamic handle to the clipboard. 
    ' 
    ' Returns a boolean dynamic.
    '--------------------------------------------------------------------------------------------------
    Public Function Copied() As Boolean Implements ISalControl.Copied
        ' The clipboard is emptied here. With no selection the call
        ' returns False and leaves the clipboard empty.
        Wpf.Emulation.Clipboard.SetDataObject(String.Empty)
        If Can_Cut() = True Then
            SalWindows.CopyString(MyBase.SelectedText)
            Return True

        Else
            Return False
        End If
    End Function
    '--------------------------------------------------------------------------------------------------
    ' Clears the selected text in the control .
    ' The selected text remains in the Clipboard and can be pasted somewhere else in the window. 
    ' 
    ' Returns a boolean dynamic.
    '--------------------------------------------------------------------------------------------------
    Public Function Cleared() As Boolean Implements ISalControl.Cleared
        ' Clearing goes through C_u_t, so the removed text also ends up on the clipboard.
        If C_u_t() = True Then
            Return True

        Else
            Return False
        End If
    End Function
    '--------------------------------------------------------------------------------------------------
    ' Replaces the contents of the control with the contents of the Clipboard. 
    ' The current contents of the control specified by the dynamic handle is deleted and replaced with 
    ' the contents of the Clipboard. When this happens the undo function can not undo the paste
    ' after the undo function has been written to the edit control no more undos can be accepted.
    ' Returns a boolean dynamic.
    '--------------------------------------------------------------------------------------------------
    Public Function Undone() As Boolean Implements ISalControl.Undone
        Dim charString As String = String.Empty
        If Can_Undo() = True Then

            ' The clipboard is read a second time after the check in Can_Undo, and its text
            ' replaces the whole Text.
            SalWindows.PasteString(charString)
            MyBase.Text = charString
            Return True
        Else
            Return False
        End If
    End Function
#End Region
#End Region


#Region "List Specific Functions "


    ''' <summary>
	'''   Identifies the 1-relative index of the item that is
	'''   closest to, but not past the point specified by the dynamic pointX and pointY.
	'''   Returns the index of the item that is closest to the point supplied by the arguments pointX and pointY.
    ''' </summary>
    Public Function VisListGetIndexFromPoint(ByVal pointX As Long, ByVal pointY As Long) As Long Implements ISalList.VisListGetIndexFromPoint
        ' Point hit-testing is not supported for combo boxes, so every call logs a warning and
        ' returns -1.
        Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "VisListGetIndexFromPoint", "Function not implemented for ComboBoxes", TraceLevel.Warning)
        Return -1
    End Function

    ''' <summary>
	'''   Sets the multiselection state of a list item or indicates if a multiselect list item is selected.
	'''   Windows only function, do not invoke this, ComboBoxes are only single selection
	'''   in multiselect lists where more than one item in the list can be selected simultaneously.
    ''' </summary>
    Public Function SetMultiSelect(ByVal intIndex As Long, ByVal blnSelect As Boolean) As Boolean Implements ISalList.SetMultiSelect

    End Function
    ''' <summary>
    '''   Identifies the currently selected items in a multiselect list and stores the multiselect indexes of those items in the specified multiselect array object.
	'''   Windows only function, do not invoke this, ComboBoxes are only single selection
	'''   in multiselect lists where more than one item in the list can be selected simultaneously.
    ''' </summary>
    Public Function GetMultiSelect(ByVal selectedArray As SalSystem.SalLongArray) As Boolean Implements ISalList.GetMultiSelect

    End Function
    Public Function GetMultiSelect(ByVal selectedArray As SalSystem.SalNumericArray(Of SalSystem.SalLong)) As Boolean Implements ISalList.GetMultiSelect

    End Function
    Public Function GetMultiSelect(ByVal selectedArray As SalSystem.SalDecimalArray) As Boolean Implements ISalList.GetMultiSelect

    End Function
    Public Function GetMultiSelect(ByVal selectedArray As SalSystem.SalNumericArray(Of SalSystem.SalDecimal)) As Boolean Implements ISalList.GetMultiSelect

    End Function

    ''' <summary>
    '''   Returns the number of multiselected items in a multiselect list
	'''   Windows only function, do not invoke this, ComboBoxes are only single selection
	'''   in multiselect lists where more than one item in the list can be selected simultaneously.
    ''' </summary>
    Public Function QueryMultiCount() As Long Implements ISalList.QueryMultiCount

    End Function


    ''' <summary>
    '''   Populates an existing list box by copying each element of the specified TD string array into a list item.
    '''   Invoke this function to add several items to the combo box list.
    ''' </summary>
    ''' <param name="sText">A reference to a TD string array.</param>
    ''' <returns>
    '''   Returns the number of items added to the list if successful;
    '''   otherwise it returns the numeric value -1.
    ''' </returns>
    Public Function VisListArrayPopulate(ByVal sText As SalSystem.StringArray) As Long Implements ISalList.VisListArrayPopulate
        Dim i As Integer
        Dim returnValue As Long = -1

        Try

            ' Elements are passed in array order, with their 0-based array position as the insert
            ' index. A Nothing array fails on TrueLength and returns -1.
            For i = 0 To sText.TrueLength - 1
                Me.Insert(i, sText(i))
            Next

            ' After the loop, i equals TrueLength, so the element count is returned. For example,
            ' a 3-element array returns 3 and an empty array returns 0. Items inserted before a
            ' failure stay in the list, yet -1 is returned.
            returnValue = i
            Return returnValue

        Catch ae As System.ArgumentOutOfRangeException
            SalSystem.SalTrace.WriteLine("SalComboBox", "VisListArrayPopulate", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Error)
            Return -1
        Catch ne As System.NullReferenceException
            SalSystem.SalTrace.WriteLine("SalComboBox", "VisListArrayPopulate", "Null Reference Exception.", TraceLevel.Error)
            Return -1
        Catch ex As Exception
            Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "VisListArrayPopulate", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    '''   Populates an existing list box by copying each element of the specified TD string array into a list item.
    '''   Invoke this function to add several items to the combo box list.
    ''' </summary>
    ''' <param name="sText">A reference to a TD string array.</param>
    ''' <returns>
    '''   Returns the number of items added to the list if successful;
    '''   otherwise it returns the numeric value -1.
    ''' </returns>
    Public Function VisListArrayPopulate(ByVal sText As SalSystem.SalArray(Of String)) As Long Implements ISalList.VisListArrayPopulate
        Dim i As Integer
        Dim returnValue As Long = -1

        Try

            ' This follows the same rules as the StringArray overload: positions 0 upward are used
            ' as insert indexes and TrueLength elements are read.
            For i = 0 To sText.TrueLength - 1
                Me.Insert(i, sText(i))
            Next

            ' After the loop, i equals TrueLength, so an empty array returns 0.
            returnValue = i
            Return returnValue

        Catch ae As System.ArgumentOutOfRangeException
            SalSystem.SalTrace.WriteLine("SalComboBox", "VisListArrayPopulate", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Error)
            Return -1
        Catch ne As System.NullReferenceException
            SalSystem.SalTrace.WriteLine("SalComboBox", "VisListArrayPopulate", "Null Reference Exception.", TraceLevel.Error)
            Return -1
        Catch ex As Exception
            Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "VisListArrayPopulate", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    '''   Searches an existing list for a match with the specified string. 
    '''   The search is case insensitive.
    ''' </summary>
    ''' <param name = "startIndex">Numeric that specifies the matched item;
    '''   the search begins with the item after the one specified by startIndex.</param>
    ''' <param name = "textToFind">String that specifies the text to match.</param>
    ''' <returns>
    '''   If successful;
    '''   Returns the numeric index of the first item in the list whose text
    '''   matches the string, where the first item is index 0.
    '''   If no matching item was found OR startIndex was greater than the count of items in the collection OR startIndex was less than -1;
    '''   returns the numeric value -1.
    ''' </returns>
    Public Function VisListFindString(ByVal startIndex As Long, ByVal textToFind As String) As Long Implements ISalList.VisListFindString
        Try
            Dim matched As Boolean = False
            ' On an empty list maxIndex is -1, so every startIndex is reset to 0 and the first
            ' loop does not run.
            Dim maxIndex As Long = Me.Items.Count - 1
            Dim returnValue As Long = -1
            Dim index As Long

            MyBase.Refresh()

            ' Both sides are upper-cased, so matching ignores case but still compares the whole
            ' text, and a partial match does not count. A Nothing textToFind throws here and ends
            ' in the NullReferenceException handler with -1.
            textToFind = textToFind.ToUpper()

            ' The search starts after startIndex and wraps to the top. With 5 items (maxIndex 4)
            ' and startIndex 2, items 3 and 4 are tried, then items 0 through 3. A startIndex of
            ' maxIndex or more, or below -1, restarts at item 0; -1 also begins at item 0 through
            ' the Else branch.
            If startIndex >= maxIndex OrElse startIndex < -1 Then
                startIndex = 0
            Else
                startIndex = startIndex + 1
            End If

            For index = startIndex To maxIndex
                If Me.Items(index).ToString().ToUpper() = textToFind Then
                    matched = True
                    returnValue = index
                    Exit For
                End If
            Next

            If Not matched Then

                ' This runs only when nothing matched from startIndex onward. It rescans from item
                ' 0 up to and including the adjusted startIndex.
                For index = 0 To startIndex
                    If Me.Items(index).ToString().ToUpper() = textToFind Then
                        returnValue = index
                        Exit For
                    End If
                Next

            End If

            Return returnValue

        Catch ae As System.ArgumentOutOfRangeException
            SalSystem.SalTrace.WriteLine("SalComboBox", "VisListFindString", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Error)
            Return -1
        Catch ne As System.NullReferenceException
            SalSystem.SalTrace.WriteLine("SalComboBox", "VisListFindString", "Null Reference Exception.", TraceLevel.Error)
            Return -1
        Catch ex As Exception
            Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "VisListFindString", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    '''   Returns a String dynamic that is the text of the specified record in a Select Popup dialog box, a combo box, or a single item (singleton) list.
    '''   The record text is the text in the column for a Select Popup list, descriptive text copy
    '''   for a combo box list, or text returned from an Item Display event in a single item list.
    ''' </summary>
    ''' <param name="listItemIndex">A numeric value that specifies the index of the desired record.</param>
    ''' <returns>
    '''   If successful, the function returns a String dynamic. If the function is unsuccessful, it returns an empty string.
    ''' </returns>
    Public Function VisListGetText(ByVal listItemIndex As Long) As String Implements ISalList.VisListGetText
        Try
            MyBase.Refresh()
            Return Me.QueryTextX(listItemIndex)
        Catch ae As System.ArgumentOutOfRangeException
            SalSystem.SalTrace.WriteLine("SalComboBox", "VisListGetText", "The specified index was outside the range of valid values.", TraceLevel.Error)
            Return String.Empty
        Catch ex As Exception
            Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "VisListGetText", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    '''   Sets the focus (not selection!) to a specified list item.
    '''   If you invoke VisListSetFocusIndex before you invoke VisWinSetFocus on a multiple selection list,
    '''   the function treats listItemIndex like an anchor for a mouse click when you shift-click on another list item.
    ''' </summary>
    ''' <param name="listItemIndex">A reference to a 1-relative index value.</param>
    ''' <returns>
    '''   Returns 0.
    ''' </returns>
    Public Function VisListSetFocusIndex(ByVal listItemIndex As Long) As Long Implements ISalList.VisListSetFocusIndex
        ' Combo boxes keep no separate focus item, so the call changes nothing and always reports
        ' 0.
        Return 0
    End Function

    ''' <summary>
    '''   The VisListGetFocusIndex method returns the index of the selected item in a combo box list.
    ''' </summary>
    ''' <returns>This method returns a reference to the 0-relative index of the list element
    ''' that currently defines the active selection.
    ''' </returns>
    Public Function VisListGetFocusIndex() As Long Implements ISalList.VisListGetFocusIndex
        Try
            MyBase.Refresh()
            ' Despite the name, this reports the selected index, which is 0-relative.
            Return Me.SelectedIndex

        Catch ex As Exception
            Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "VisListGetFocusIndex", "Exception occured", TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    '''   Adds a string, which is displayed in the combo box text field, and the associated integer value, to the bottom of a combo box list.
    '''   The given integer value appears as a data value associated only with that string.
    ''' </summary>
    ''' <param name="strTextToAdd">The text to associated with the value.</param>
    ''' <param name="intValueToAdd">An integer value to associate with the text.</param>
    ''' <returns>
    '''   Returns the 0-relative index of the item that was added if successful.
    '''   Returns -1 if a problem occurred.
    ''' </returns>
    Public Function VisListAddValue(ByVal strTextToAdd As String, ByVal intValueToAdd As Long) As Long Implements ISalList.VisListAddValue
        Try
            MyBase.Refresh()

            ' CInt throws OverflowException for values outside the Integer range. That is a
            ' SystemException, so the handler below logs it with the insufficient-space message
            ' and returns -1.
            Dim vcl As New VisComboRecord(Me, strTextToAdd, CInt(intValueToAdd))
            Dim intNewItemIndex As Integer = Me.Items.Add(vcl)

            Return intNewItemIndex

        Catch ne As System.NullReferenceException
            SalSystem.SalTrace.WriteLine("SalComboBox", "VisListAddValue", "Null Reference Exception.", TraceLevel.Error)
            Return -1
        Catch ae As System.ArgumentOutOfRangeException
            SalSystem.SalTrace.WriteLine("SalComboBox", "VisListAddValue", "Index was out of range.", TraceLevel.Error)
            Return -1
        Catch se As System.SystemException
            SalSystem.SalTrace.WriteLine("SalComboBox", "VisListAddValue", "There is insufficient space available to add the new item to the list.", TraceLevel.Error)
            Return -1
        Catch ex As Exception
            Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "VisListAddValue", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    '''   Inserts a string, which is displayed in the combo box text field,
    ''' and the associated integer value, before a specified index in a combo box list.
    ''' The given integer value appears as a data value associated only with that string.
    ''' </summary>
    ''' <param name="indexToInsert">The 0-relative index before which the value will be inserted.</param>
    ''' <param name="strTextToInsert">The string to associated with the value.</param>
    ''' <param name="intValueToInsert">An integer value to associate with the text.</param>
    ''' <returns>
    '''   Returns the 0-relative index of the item that was inserted if successful.
    '''   Returns -1 if a problem occurred.
    ''' </returns>
    Public Function VisListInsertValue(ByVal indexToInsert As Long, ByVal strTextToInsert As String, ByVal intValueToInsert As Long) As Long Implements ISalList.VisListInsertValue
        Try
            MyBase.Refresh()

            ' The value passes through CInt, so values outside the Integer range throw and end in
            ' the general handler with -1.
            Dim vcl As New VisComboRecord(Me, strTextToInsert, CInt(intValueToInsert))

            ' An index of -1 appends the item, and the position reported by Items.Add is returned.
            If indexToInsert > -1 Then
                Me.Items.Insert(indexToInsert, vcl)
                ' The requested index is returned as given, not read back from the list.
                Return indexToInsert
            ElseIf indexToInsert = -1 Then
                Dim newIndex As Integer
                newIndex = Me.Items.Add(vcl)
                Return newIndex
            Else
                Return -1
            End If

        Catch ex As System.ArgumentOutOfRangeException

            Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "VisListInsertValue", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Error)
            Return -1

        Catch ex As Exception

            Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "VisListInsertValue", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return -1

        End Try

    End Function

    ''' <summary>
    '''   Enables you to search a list containing integer values and
    '''   returns the index to the first item whose data matches the specified integer value.
    ''' </summary>
    ''' <param name="StartIndex">The item after which the search starts.
    '''   If the value is not found after StartIndex,
    '''   the search will continue from the start of the list up to and including StartIndex itself.</param>
    ''' <param name="ValueToFind">The value to find a match for.</param>
    ''' <returns>
    '''   The 0-relative index of the first item whose integer data value matches ValueToFind if successful.
    '''   Returns -1 if no matching item was found OR StartIndex was greater than the count of items in the collection OR StartIndex was less than -1.
    ''' </returns>
    Public Function VisListFindValue(ByVal StartIndex As Long, ByVal ValueToFind As Long) As Long Implements ISalList.VisListFindValue
        Try
            Dim matched As Boolean = False
            Dim maxIndex As Long = Me.Items.Count - 1
            Dim returnValue As Long = -1
            Dim index As Long

            MyBase.Refresh()

            ' This uses the same wrap-around rule as VisListFindString. For example, with 5 items
            ' and StartIndex 2, items 3 and 4 are tried first, then items 0 through 3.
            If StartIndex >= maxIndex OrElse StartIndex < -1 Then
                StartIndex = 0
            Else
                StartIndex = StartIndex + 1
            End If

            For index = StartIndex To maxIndex     ' Find First Match
                ' Every item must be a VisComboRecord, and any other item type fails the
                ' DirectCast. CInt throws for a ValueToFind outside the Integer range. Both
                ' failures reach the general handler and return -1.
                If DirectCast(Me.Items(index), VisComboRecord).IntValue = CInt(ValueToFind) Then
                    matched = True
                    returnValue = index
                    Exit For
                End If
            Next

            If Not matched Then
                For index = 0 To StartIndex      ' Find First Match
                    If DirectCast(Me.Items(index), VisComboRecord).IntValue = CInt(ValueToFind) Then
                        returnValue = index
                        Exit For
                    End If
                Next
            End If

            Return returnValue

        Catch ex As System.ArgumentOutOfRangeException
            Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "VisListFindValue", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Error)
            Return -1
        Catch ex As System.NullReferenceException
            Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "VisListFindValue", "Null Reference Exception.", TraceLevel.Error)
            Return -1
        Catch ex As Exception
            Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "VisListFindValue", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    '''   Enables you to retrieve an integer value associated with an item in a combo box list.
    ''' </summary>
    ''' <param name="index">The 0-relative index of the item that has an associated value.</param>
    ''' <returns>
    '''   The data value associated with the item at index.
    '''   This function returns -1 if the item was not found.
    ''' </returns>
    Public Function VisListGetValue(ByVal index As Long) As Long Implements ISalList.VisListGetValue
        Try
            MyBase.Refresh()

            ' Add, VisListAddValue and VisListInsertValue store VisComboRecord items. An item of
            ' any other type fails the DirectCast and returns -1. A stored value of -1 cannot be
            ' told apart from that failure result.
            Dim returnValue As VisComboRecord = DirectCast(Me.Items(index), VisComboRecord)
            Return returnValue.IntValue

        Catch ae As System.ArgumentOutOfRangeException
            SalSystem.SalTrace.WriteLine("SalComboBox", "VisListGetValue", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Error)
            Return -1
        Catch ne As System.NullReferenceException
            SalSystem.SalTrace.WriteLine("SalComboBOx", "VisListGetValue", "Null Reference Exception.", TraceLevel.Error)
            Return -1
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalComboBox", "VisListGetValue", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Add a value to the list.
    ''' </summary>
    ''' <param name="strAddToList">A reference to a string value to add to the list.</param>
    ''' <returns>Returns the 0-relative index of the added item if successful, or
    ''' returns -1 if the method failed.
    ''' </returns>
    ''' <remarks>
    ''' The string is added to the end of the list;
    ''' if the list is sorted, the list is sorted again afterwards.
    ''' </remarks>
    Public Function Add(ByVal strAddToList As String) As Long Implements ISalList.Add
        Try
            MyBase.Refresh()

            ' Items added by text alone carry the value 0, so VisListFindValue with 0 matches
            ' them.
            Dim iVal As Integer = 0
            Dim vcb As New VisComboRecord(Me, strAddToList, iVal)
            Dim index As Long

            ' This flag is raised only for the span of the item change, so code reacting to index
            ' changes can tell the change came from code. Finally clears it on every path,
            ' including failures.
            m_bIndexChangedByCode = True

            index = Me.Items.Add(vcb)

            ' The returned index is taken from Items.Add before Sorted is set again.
            If m_bSorted Then MyBase.Sorted = True ' if necessary set combo sorted

            m_bIndexChangedByCode = False

            Return index

        Catch ex As System.ArgumentOutOfRangeException
            ' A failed add switches sorting off here and in the next two handlers. The general
            ' Exception handler below leaves Sorted as it was.
            MyBase.Sorted = False
            SalSystem.SalTrace.WriteLine("SalComboBOx", "Add", "Index was out of range.", TraceLevel.Error)
            Return -1

        Catch ex As System.NullReferenceException
            MyBase.Sorted = False
            SalSystem.SalTrace.WriteLine("SalComboBOx", "Add", "Null Reference Exception.", TraceLevel.Error)
            Return -1

        Catch ex As System.SystemException
            MyBase.Sorted = False
            SalSystem.SalTrace.WriteLine("SalComboBOx", "Add", "There is insufficient space available to add the new item to the list.", TraceLevel.Error)
            Return -1

        Catch ex As Exception

            Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "Add", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return -1

        Finally
            m_bIndexChangedByCode = False
        End Try

    End Function

#End Region
End Class
End Namespace
