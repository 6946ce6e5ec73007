' Gives SAL-style code numeric handles for WPF menus and menu items, and offers shared calls that
' check, enable, rename, insert, delete and decorate items addressed as a parent handle plus a
' zero-based position. Two shared dictionaries map handle to menu and menu back to handle;
' AddMenuItems fills both for a menu tree, RemoveMenuItems clears a subtree, and Insert and
' InsertFont map new items as they go. Handles come from one shared counter starting at 1, while 0
' means no menu. GetHandle returns 0 until a menu tree has been mapped, so AddMenuItems must run
' first.
Imports Elmerio.TD.Runtime.Wpf

Namespace Windows

Public Class VisMenu

#Region "Private Data Members"

    ''' <summary>
    ''' Returned by the handle-producing calls when nothing is found, so callers test for 0 instead
    ''' of catching exceptions.
    ''' </summary>
    Private Const nullHandle As Long = 0  ' zero denotes "null"
    ''' <summary>
    ''' Next handle to hand out; shared by AddMenuItems and Insert and only ever incremented, so
    ''' handles are unique across all windows.
    ''' </summary>
    Private Shared nextHandle As Long = 1
    ''' <summary>
    ''' The two maps mirror each other: each add or remove touches both, so every handle in one is a
    ''' value in the other.
    ''' </summary>
    Private Shared handleToMenu As IDictionary(Of Long, Common.IMenuItem) = New Dictionary(Of Long, Common.IMenuItem)
    Friend Shared menuToHandle As IDictionary(Of Common.IMenuItem, Long) = New Dictionary(Of Common.IMenuItem, Long)

#End Region ' Private Data Members

    Private Sub New()
    End Sub

#Region "Menu Utility Methods"

    ''' <summary>
    ''' Returns Nothing for an unknown handle, including 0, which is never added.
    ''' </summary>
    Private Shared Function GetMenu(handle As Long) As Common.IMenuItem
        Dim menu As Common.IMenuItem = Nothing
        If handleToMenu.TryGetValue(handle, menu) Then
            Return menu
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' An unknown handle counts as an empty menu, so callers cannot tell a missing menu from one
    ''' without items.
    ''' </summary>
    Private Shared Function GetMenuItemCount(handle As Long) As Long
        Dim menu As Common.IMenuItem = Nothing

        If handleToMenu.TryGetValue(handle, menu) Then
            Return menu.Count
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Bounds are checked here, so callers get Nothing for a negative or too-large position instead
    ''' of an exception; with 3 items, positions 0 to 2 resolve and 3 gives Nothing.
    ''' </summary>
    Private Shared Function GetMenuItem(handle As Long, index As Long) As Common.IMenuItem
        Dim menu As Common.IMenuItem = Nothing
        If handleToMenu.TryGetValue(handle, menu) AndAlso index >= 0 AndAlso index < menu.Count Then
            Return menu(index)
        Else
            Return Nothing
        End If

    End Function

#End Region ' Menu Utility Methods

#Region "Build Handle Maps"

    ' Recurively builds maps for the specified Menu and its children,
    '   returns the Handle that correponds to the argument.
    Friend Shared Function AddMenuItems(theMenu As Common.IMenuItem) As Long
        ' Stays 0 when theMenu is Nothing, so a missing menu maps to the null handle.
        Dim handle As Long = 0
        If theMenu IsNot Nothing Then
            Dim item As Common.IMenuItem
            Dim i As Integer

            ' A first-seen menu takes the next counter value; one seen before keeps its handle,
            ' yet its children are still scanned below, so items added under it since the last
            ' pass get handles too.
            If Not menuToHandle.ContainsKey(theMenu) Then
                ' It's NOT a Menu we've already seen before!?
                handle = nextHandle
                nextHandle += 1
                ' Add before recursion to handle Loops 
                '   (in Clients and in my bloated GUI representation!?)
                handleToMenu(handle) = theMenu
                menuToHandle(theMenu) = handle

            Else
                ' It's a Menu we've already seen before!?
                handle = menuToHandle(theMenu)
            End If

            ' Scan elements...
            For i = 0 To theMenu.Count - 1
                item = theMenu(i)
                '
                If item IsNot Nothing Then
                    ' The child's returned handle is not needed here because the maps already hold
                    ' it.
                    AddMenuItems(item)
                End If
            Next
        End If

        Return handle

    End Function

#End Region ' Build Handle Maps

#Region "Destroy Handle Maps"

    ' Removes Specified and Childrens Maps (in reverse order of building them!?)
    Friend Shared Sub RemoveMenuItems(theMenu As Common.IMenuItem)
        ' Nothing is ignored, so callers may pass an item straight from a position lookup.
        If theMenu IsNot Nothing Then
            Dim handle As Long
            Dim item As Common.IMenuItem
            Dim i As Integer

            ' A menu that is not mapped is left alone, but its children are still visited so any
            ' mapped descendants lose their handles.
            If menuToHandle.ContainsKey(theMenu) Then
                '  Remove it from both maps!?
                handle = menuToHandle(theMenu)
                handleToMenu.Remove(handle)
                menuToHandle.Remove(theMenu)
            End If

            ' Recurse over sub elements...
            For i = 0 To theMenu.Count - 1
                item = theMenu(i)
                ' Recursion...
                If item IsNot Nothing Then
                    RemoveMenuItems(item)
                End If
            Next
        End If

        ' Done!?
    End Sub
#End Region ' Destroy Handle Maps

#Region "Public Methods"

    ' API Functions

    Public Shared Function Check(handle As Long,
                                 position As Long) As Boolean
        'return value
        Dim theItem As Common.IMenuItem = GetMenu(handle)
        ' if the given item doesn't exist...
        If theItem Is Nothing OrElse position < 0 OrElse position >= GetMenuItemCount(handle) Then
            ' Fails for an unknown handle or a position outside 0 to count minus 1; Checked is
            ' only ever set here, Uncheck clears it.
            Return False
        Else
            GetMenuItem(handle, position).Checked = True
            Return True
        End If
    End Function

    ''' <summary>
    ''' Unmaps the item and all its descendants before removing it from the parent, so their handles
    ''' stop resolving.
    ''' </summary>
    Public Shared Function Delete(myWindow As ISalWindow,
                                  handle As Long,
                                  position As Long) As Boolean
        Dim theMenu As Common.IMenuItem = GetMenu(handle)
        Dim theItem As Common.IMenuItem = GetMenuItem(handle, position)
        'return value
        If theMenu Is Nothing OrElse theItem Is Nothing Then
            Return False
        Else
            If TypeOf (theItem) Is Common.IMenuItem Then
                VisMenu.RemoveMenuItems(theItem)
            End If
            theMenu.RemoveAt(position)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Disable and Enable differ only in the value written to Enabled; both fail on a bad handle or
    ''' position.
    ''' </summary>
    Public Shared Function Disable(handle As Long,
                                   position As Long) As Boolean
        'return value
        Dim theItem As Common.IMenuItem = GetMenuItem(handle, position)
        If theItem Is Nothing Then
            Return False
        Else
            GetMenuItem(handle, position).Enabled = False
            Return True
        End If
    End Function

    Public Shared Function Enable(handle As Long,
                                  position As Long) As Boolean
        'return value
        Dim theItem As Common.IMenuItem = GetMenuItem(handle, position)
        If theItem Is Nothing Then
            Return False
        Else
            GetMenuItem(handle, position).Enabled = True
            Return True
        End If
    End Function

    Public Shared Function GetCount(handle As Long) As Long
        Return GetMenuItemCount(handle)
    End Function

    ''' <summary>
    ''' Forms supply their own menu; any other window is cast to a WPF element and its context menu
    ''' is used, so such a window must derive from FrameworkElement.
    ''' </summary>
    Public Shared Function GetHandle(myWindow As ISalWindow) As Long
        Dim theMenu As Common.IMenuItem
        '
        If (myWindow Is Nothing) Then
            Return nullHandle
        End If
        '
        If TypeOf myWindow Is SalManagedForm Then
            theMenu = DirectCast(myWindow, SalManagedForm).IMenuItem
        Else
            Dim theElement As System.Windows.FrameworkElement = DirectCast(myWindow, System.Windows.FrameworkElement)
            theMenu = DirectCast(theElement.ContextMenu, Common.IMenuItem)
        End If
        ' A menu that exists but was never passed through AddMenuItems still yields 0.
        If (theMenu Is Nothing) OrElse Not menuToHandle.ContainsKey(theMenu) Then
            Return nullHandle
        Else
            Return menuToHandle(theMenu)
        End If
    End Function

    ''' <summary>
    ''' Returns the item's own handle when the item at that position has been mapped, so a submenu
    ''' can be addressed by later calls; an unmapped item yields 0 just like a bad position.
    ''' </summary>
    Public Shared Function GetPopupHandle(handle As Long,
                                          position As Long) As Long
        '
        Dim itm As Common.IMenuItem = GetMenuItem(handle, position)
        If (itm Is Nothing) Then
            Return nullHandle
        End If

        ' Does it exist above position, and above generally!?
        Dim ans As Long
        If (menuToHandle.TryGetValue(itm, ans)) Then
            Return ans
        End If

        Return nullHandle
    End Function

    Public Shared Function GetSystemHandle(myWindow As ISalWindow) As Long
        'return value
        Return nullHandle   ' currently, unsupported
    End Function

    Public Shared Function GetText(myWindow As ISalWindow,
                                   handle As Long,
                                   position As Long) As String
        'return value
        Dim theItem As Common.IMenuItem = GetMenuItem(handle, position)
        If theItem Is Nothing Then
            Return String.Empty
        Else
            Return theItem.Text
        End If
    End Function

    ''' <summary>
    ''' Returning Nothing from a Boolean function yields False, so a bad handle or position reads
    ''' the same as an unchecked item; IsEnabled behaves the same way for enablement.
    ''' </summary>
    Public Shared Function IsChecked(handle As Long,
                                     position As Long) As Boolean
        'return value
        Dim theItem As Common.IMenuItem = GetMenuItem(handle, position)
        If theItem Is Nothing Then
            Return Nothing
        Else
            Return theItem.Checked
        End If
    End Function

    Public Shared Function IsEnabled(handle As Long,
                                     position As Long) As Boolean
        'return value
        Dim theItem As Common.IMenuItem = GetMenuItem(handle, position)
        If theItem Is Nothing Then
            Return Nothing
        Else
            Return theItem.Enabled
        End If
    End Function

    ''' <summary>
    ''' The new item is mapped directly rather than through AddMenuItems, so only the item itself
    ''' gets a handle; for a form it is also registered through RegisterDynamicMenu. Returns the new
    ''' handle, or 0 when the parent handle is unknown.
    ''' </summary>
    Public Shared Function Insert(myWindow As ISalWindow,
                           handle As Long,
                           position As Long,
                           menuText As String,
                           menuFlags As Long) As Long
        '
        Dim theMenu As Common.IMenuItem = GetMenu(handle)
        If theMenu Is Nothing Then
            Return nullHandle
        Else
            Dim item As Common.IMenuItem = theMenu.Insert(position, menuText, menuFlags) ' assume NO image changes when inserting text!?
            If TypeOf myWindow Is SalManagedForm Then
                DirectCast(myWindow, SalManagedForm).RegisterDynamicMenu(item)
            End If
            '
            Dim ans As Long = nextHandle
            nextHandle += 1
            handleToMenu(ans) = item
            menuToHandle(item) = ans
            Return ans
        End If
    End Function

    ''' <summary>
    ''' Image items change text through UpdateText; plain items have each &amp; turned into _, the
    ''' WPF access-key marker, so "E&amp;xit" becomes "E_xit".
    ''' </summary>
    Public Shared Function SetText(myWindow As ISalWindow,
                                   handle As Long,
                                   position As Long,
                                   menuText As String) As Boolean
        'return value
        Dim theItem As Common.IMenuItem = GetMenuItem(handle, position)
        If theItem Is Nothing Then
            Return False
        ElseIf TypeOf theItem Is Emulation.ImageMenuItem Then
            Dim imgItem As Emulation.ImageMenuItem = DirectCast(theItem, Emulation.ImageMenuItem)
            imgItem.UpdateText(menuText)
            Return True
        Else
            theItem.Text = menuText.Replace("&", "_")
            Return True

        End If

    End Function

    Public Shared Function Uncheck(handle As Long,
                                   position As Long) As Boolean
        'return value
        Dim theItem As Common.IMenuItem = GetMenuItem(handle, position)
        If theItem Is Nothing Then
            Return False
        Else
            theItem.Checked = False
            Return True
        End If
    End Function

#Region "Font Menus"

    ''' <summary>
    ''' The font resource is applied only when the handle resolves to one; menuText replaces the
    ''' caption only when non-empty, so passing an empty string keeps the current text.
    ''' </summary>
    Public Shared Function SetFont(myWindow As ISalWindow,
                                   menuHandle As Long,
                                   position As Long,
                                   fontHandle As Long,
                                   menuText As String) As Boolean
        Dim mnuItem As Common.IMenuItem = GetMenuItem(menuHandle, position)
        If mnuItem Is Nothing Then
            Return False
        End If

        Dim fnt As System.Drawing.Font = CType(SalResource.GetResource(CInt(fontHandle)), System.Drawing.Font)
        If fnt IsNot Nothing Then
            Emulation.Utils.SetFont(mnuItem, fnt)
        End If

        If Not String.IsNullOrEmpty(menuText) Then
            mnuItem.Text = menuText
        End If

        'Should always return True. 
        'If the object exists then the property can be set (regardless of the mnuFlags value).
        'And, because we ignore this property and always emulate, setting it can always occur
        Return True
    End Function

    ''' <summary>
    ''' Returns 0 for an unknown parent, the parent's item count after a successful insert, or -1
    ''' when the insert throws.
    ''' </summary>
    Public Shared Function InsertFont(myWindow As ISalWindow,
                                      menuHandle As Long,
                                      position As Long,
                                      fontHandle As Long,
                                      menuText As String) As Long
        '
        Dim thisMenu As Common.IMenuItem = GetMenu(menuHandle)
        If thisMenu Is Nothing Then
            Return 0
        End If

        ' The font is applied to the parent menu as well as to the new item.
        Dim fnt As System.Drawing.Font = CType(SalResource.GetResource(CInt(fontHandle)), System.Drawing.Font)
        If fnt IsNot Nothing Then
            Emulation.Utils.SetFont(thisMenu, fnt)
        End If

        Dim itm As Emulation.ImageMenuItem = New Emulation.ImageMenuItem
        ' The new item is mapped before it is inserted; if the insert fails it is unmapped again.
        VisMenu.AddMenuItems(itm)
        itm.Text = menuText
        Emulation.Utils.SetFont(itm, fnt)
        Try
            ' The item collection is reached through the concrete WPF type: context menu,
            ' top-level menu, or otherwise a menu item; with 2 items, inserting at position 1
            ' returns 3, while a position past the end throws and lands in the Catch below.
            If TypeOf thisMenu Is System.Windows.Controls.ContextMenu Then
                Dim ctxMenu As System.Windows.Controls.ContextMenu = DirectCast(thisMenu, System.Windows.Controls.ContextMenu)
                ctxMenu.Items.Insert(position, itm)
                Return ctxMenu.Items.Count
            ElseIf TypeOf thisMenu Is System.Windows.Controls.Menu Then
                Dim visMenuElem As System.Windows.Controls.Menu = DirectCast(thisMenu, System.Windows.Controls.Menu)
                visMenuElem.Items.Insert(position, itm)
                Return visMenuElem.Items.Count
            Else
                Dim visMenuElem As System.Windows.Controls.MenuItem = DirectCast(thisMenu, System.Windows.Controls.MenuItem)
                visMenuElem.Items.Insert(position, itm)
                Return visMenuElem.Items.Count
            End If

        Catch ex As Exception
            ' Unmapping keeps the maps from holding an item that never joined the menu; the
            ' failure is only traced.
            VisMenu.RemoveMenuItems(itm)
            SalSystem.SalTrace.WriteLine("VisMenu", "Insert", Err.Description, TraceLevel.Warning)
        End Try

        Return -1
    End Function

#End Region

#Region "Image Menus"

    ''' <summary>
    ''' The first picture handle must resolve to a Bitmap or the call fails without changing
    ''' anything; the image is stored only on ImageMenuItem items, while the text is still updated
    ''' for other item types.
    ''' </summary>
    Public Shared Function SetPicture(myWindow As ISalWindow,
                                      menuHandle As Long,
                                      position As Long,
                                      picHandle1 As Long,
                                      picHandle2 As Long,
                                      menuText As String) As Boolean
        Dim theItem As Common.IMenuItem = GetMenuItem(menuHandle, position)
        If theItem Is Nothing Then
            Return False
        End If

        Dim image = SalResource.GetResource(CInt(picHandle1))
        If image Is Nothing OrElse Not (TypeOf (image) Is System.Drawing.Bitmap) Then
            Return False
        End If


        If TypeOf theItem Is Emulation.ImageMenuItem Then
            DirectCast(theItem, Emulation.ImageMenuItem).Image = image
        End If
        If Not String.IsNullOrEmpty(menuText) Then
            theItem.Text = menuText
        End If
        Return True
    End Function


    ''' <summary>
    ''' Returns the index of the new item, not a handle, or 0 when the parent is unknown or position
    ''' is beyond the end.
    ''' </summary>
    Public Shared Function InsertPicture(myWindow As ISalWindow,
                                         menuHandle As Long,
                                         position As Long,
                                         picHandle1 As Long,
                                         picHandle2 As Long,
                                         menuText As String) As Long
        '
        Dim theMenu As Common.IMenuItem = GetMenu(menuHandle)
        If theMenu Is Nothing OrElse position > theMenu.Count Then
            Return 0
        End If

        theMenu.Insert(position, menuText, Nothing)

        ' -1 means append: with 3 items before the insert there are 4 after, so position becomes
        ' 3.
        If position = -1 Then
            position = theMenu.Count - 1
        End If

        ' From here theMenu refers to the inserted item, not the parent.
        theMenu = GetMenuItem(menuHandle, position)

        Dim image = SalResource.GetResource(CInt(picHandle1))
        ' Without a bitmap the item stays inserted with text only, and its index is still
        ' returned.
        If image Is Nothing OrElse Not (TypeOf (image) Is System.Drawing.Bitmap) Then
            ' There is no such image??
            Return position
        End If


        If TypeOf theMenu Is Emulation.ImageMenuItem Then
            ' Setting a valid image Map...
            DirectCast(theMenu, Emulation.ImageMenuItem).Image = image
        End If

        Return position
    End Function

#End Region ' Image Menus

#End Region ' Public Methods

End Class

End Namespace
