' Gives the runtime's emulated forms a shared base. It keeps two static registries of open forms,
' creates forms by name through reflection and shows them modelessly, modally or embedded in
' another form. It also drives the SAM message lifecycle for a form and its controls. Construction
' registers a form; OnLoad sends SAM_Create to the children and then the form, OnShown sends
' SAM_CreateComplete, OnClosing turns a user close into SAM_Close, and OnFormClosed fires
' SAM_Destroy through the owned forms. A lazily built list of messageable controls, with the
' toolbar's children at its tail, backs message broadcasting and child enumeration. Printing
' renders the form and its controls with GDI+ through shared static state, and the wait cursor and
' function-key accelerators are managed through shared counters and collections.
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Reflection
Imports Forms = System.Windows.Forms
Imports Elmerio.TD.Common
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation

Namespace Windows

  ''' <summary>
  ''' Every instance made with the parameterless constructor is added to both allForms and
  ''' activeForms, and it stays in them until it is closed or disposed; most of the shared lookups
  ''' below walk those lists in registration order.
  ''' </summary>
  Public Class SalManagedForm : Inherits Form

    ''' <summary>
    ''' A zero in any of these three fields means no value was set, and the property getters then
    ''' derive or default the value instead of returning zero.
    ''' </summary>
    Private mPageWidth As Decimal
    Private mPageHeight As Decimal
    Private mPageCount As Integer

    ''' <summary>
    ''' Width of the form, used for printing.
    ''' </summary>
    Public Property PageWidth() As Decimal
      Get
        ' When no page width was set, it is computed from the form's initial pixel width converted
        ' to form units. False selects the horizontal axis, matching the False passed for X in
        ' SetLocation.
        If mPageWidth = 0 Then
          Return SalWindows.PixelsToFormUnits(CLng(Me.InitialWidth), False, Me)
        Else
          Return mPageWidth
        End If
      End Get
      Set(ByVal Value As Decimal)
        mPageWidth = Value
      End Set
    End Property

    ''' <summary>
    ''' Height of the form, used for printing.
    ''' </summary>
    Public Property PageHeight() As Decimal
      Get
        ' The same fallback as PageWidth, using the initial pixel height and True for the vertical
        ' axis.
        If mPageHeight = 0 Then
          Return SalWindows.PixelsToFormUnits(CLng(Me.InitialHeight), True, Me)
        Else
          Return mPageHeight
        End If
      End Get
      Set(ByVal Value As Decimal)
        mPageHeight = Value
      End Set
    End Property

    Public Property PageCount() As Integer
      Get
        ' A page count left at zero reads as 1, so DrawAndPrintForm never sets MaximumPage to
        ' zero; any other value, negative included, is returned as stored.
        If mPageCount = 0 Then
          Return 1
        End If
        Return mPageCount
      End Get
      Set(ByVal Value As Integer)
        mPageCount = Value
      End Set
    End Property

    Private mToolbarSize As Integer
    Public Property ToolbarSize() As Integer
      Get
        Return mToolbarSize
      End Get
      Set(ByVal Value As Integer)
        ' The size is stored even when the form has no toolbar, so a later read still returns it.
        ' Left and right docking take it as the toolbar's width, and top and bottom docking take
        ' it as its height. Any other dock style leaves the toolbar unchanged.
        mToolbarSize = Value
        Dim toolBar As SalToolbar = Me.ToolbarControl
        If toolBar IsNot Nothing Then
          Select Case toolBar.Dock
            Case DockStyle.Left
              toolBar.Width = Value
            Case DockStyle.Right
              toolBar.Width = Value
            Case DockStyle.Top
              toolBar.Height = Value
            Case DockStyle.Bottom
              toolBar.Height = Value
          End Select
        End If

      End Set
    End Property

    Protected ReadOnly Property ToolbarControl() As SalToolbar
      Get
        ' Only the form's direct Controls are scanned, on every read, and the first SalToolbar
        ' wins; a toolbar nested inside another control is not found, and Nothing is returned when
        ' there is none.
        For Each c As IControl In Me.Controls
          If TypeOf c Is SalToolbar Then Return DirectCast(c, SalToolbar)
        Next c
        Return Nothing
      End Get
    End Property

  Protected Shared willAllowNoForms As Boolean

    Private m_bCloseByApp As Boolean
    ''' <summary>
    ''' A VB Collection, so it is 1-based and keyless here. It is created by the first RegisterForm
    ''' call and stays Nothing until then, which is why most readers test it first.
    ''' </summary>
    Protected Shared activeForms As Collection
    ''' <summary>
    ''' Nesting depth of VisWaitCursor "on" calls; the override cursor is cleared only when it drops
    ''' back to zero.
    ''' </summary>
    Protected Shared waitCursorCounter As Long

    ''' <summary>
    ''' Shared by all forms, so the ids InsertPictureInMenu returns keep rising across the whole
    ''' application: the first call returns 1, the next 2, whatever menu or position they use.
    ''' </summary>
    Private Shared menuItemCounter As Integer

    ''' <summary>
    ''' Both constructors set this flag to True before doing anything else.
    ''' </summary>
    Protected mIsBeingCreated As Boolean
    ''' <summary>
    ''' Used by the child windows collection to check for state
    ''' </summary>
    Friend ReadOnly Property IsBeingCreated() As Boolean
      Get
        Return mIsBeingCreated
      End Get
    End Property

    Protected mIsBeingDestroyed As Boolean
    ''' <summary>
    ''' Used by the child windows collection to check for state
    ''' </summary>
    Friend ReadOnly Property IsBeingDestroyed() As Boolean
      Get
        Return mIsBeingDestroyed
      End Get
    End Property

    ''' <summary>
    ''' Set once SAM_Destroy has been sent to the form, by FireDestroyMessage or AppQuit.
    ''' FireDestroyMessage returns early when it is set, and OnClosing skips SAM_Close for it.
    ''' </summary>
    Private m_isClosed As Boolean

    ''' <summary>
    ''' Set by OnClosing when a close goes ahead. A form owned by this one reads it to skip its own
    ''' SAM_Close while the owner is closing.
    ''' </summary>
    Private m_closingHasBegun As Boolean

    ''' <summary>
    ''' Keyed by the ShortcutKey name of each button's accelerator, such as "F5". It stays Nothing
    ''' until PollChildrenForKeyboardAccelerators finds the first button that has one.
    ''' </summary>
    Dim m_colAccelerators As Collection

    ''' <summary>
    ''' These two are shared, so they describe focus across every form in the application rather
    ''' than within one form.
    ''' </summary>
    Private Shared m_lastControlWithFocus As ISalControl
    Private Shared m_nextControlToGetFocus As ISalControl

    ''' <summary> List of all the application's messageable controls </summary>
    ''' <remarks> Use this to keep track of the controls in the app that should be sent a message </remarks>
    Protected m_MessageableControls As List(Of IMessageable)

    ''' <summary> Index of the child window currently being processed in GetFirstChildOfContainer and GetNextChildOfContainer </summary>
    Protected m_CurrentChildIndex As Integer

    ''' <summary> Index to the field in m_MessageableControls that is the first item on the toolbar, Not valid until after formload. </summary>
    Friend m_ToolbarChildrenIndex As Integer = -1

    ''' <summary>
    ''' Created on first use by GetToolTipControl, and scanned by it for the form's ToolTip.
    ''' </summary>
    Private components As IContainer

    ''' <summary>
    ''' Recorded by PopulateMessageableControlList when its walk meets a SalToolbar.
    ''' GetFirstChildOfContainer and SendCreateCompleteMsgToChildren use it to reach the toolbar
    ''' without another walk.
    ''' </summary>
    Friend m_toolbar As SalToolbar = Nothing
    ''' <summary>
    ''' Captured from the base Menu in OnLoad so OnFormClosed can remove the same items from
    ''' VisMenu.
    ''' </summary>
    Private m_imenuItem As IMenuItem

    ''' <summary>
    ''' Filled by CreateStatusBar with whatever status bar the base class creates.
    ''' </summary>
    Protected m_StatusBar As StatusBar

    Public Const WM_USER As Integer = 1024
    ''' <summary>
    ''' 1081 equals WM_USER (1024) plus 57. The STRUCT_ types at the end of the class follow the
    ''' sequential layout of the structure this message carries.
    ''' </summary>
    Public Const EM_FORMATRANGE As Integer = 1081

    ''' <summary>
    ''' When False, labels, lines and frames stay out of every form's messageable list, so
    ''' broadcasts and child enumeration skip them.
    ''' </summary>
    Private Shared m_bStaticsAsWindows As Boolean
    Public Shared Property bStaticsAsWindows() As Boolean
      Get
        Return m_bStaticsAsWindows
      End Get
      Set(ByVal value As Boolean)
        m_bStaticsAsWindows = value
      End Set
    End Property

    Private Shared m_bMapEnterToTab As Boolean
    Public Shared Property MapEnterToTab() As Boolean
      Get
        Return m_bMapEnterToTab
      End Get
      Set(ByVal value As Boolean)
        m_bMapEnterToTab = value
      End Set
    End Property

    ''' <summary>
    ''' Increases on every VisWinLoadAccelerator call, including failed ones, so ids are never
    ''' handed out twice during a run.
    ''' </summary>
    Private Shared m_intAcceleratorID As Integer

    ''' <summary> Set to true if app is exiting or has exited. </summary>
  Protected Shared m_AppExited As Boolean

    ''' <summary> Set to true when on AppQuit to prevent double quit </summary>
    Private Shared m_AppQuiting As Boolean

    ''' <summary> For compatibility -- this should be static ActiveForms. </summary>
    Private Shared allForms As New List(Of SalManagedForm)

    ''' <summary> This form should be disabled during a System dialog </summary>
    Private mEnabled As Boolean = True

    Friend Overridable ReadOnly Property IMenuItem() As Elmerio.TD.Common.IMenuItem
      Get
        Return m_imenuItem
      End Get
    End Property

    ''' <summary>
    ''' The requested state is kept in mEnabled apart from the base state. AppDisable can then
    ''' disable every form, and AppEnable can restore each one to what the program last asked for
    ''' instead of enabling them all.
    ''' </summary>
    Public Shadows Property Enabled() As Boolean Implements ISalWindow.Enabled
      Get
        Return mEnabled
      End Get
      Set(ByVal Value As Boolean)
        mEnabled = Value
        MyBase.Enabled = Value
      End Set
    End Property


    Friend Property IsClosed() As Boolean
      Get
        Return m_isClosed
      End Get
      Set(ByVal value As Boolean)
        m_isClosed = value
      End Set
    End Property

    Public Property ClosingHasBegun() As Boolean
      Get
        Return m_closingHasBegun
      End Get
      Set(ByVal Value As Boolean)
        m_closingHasBegun = Value
      End Set
    End Property

    Friend Shared Property LastControlWithFocus() As ISalControl
      Get
        Return m_lastControlWithFocus
      End Get
      Set(ByVal Value As ISalControl)
        m_lastControlWithFocus = Value
      End Set
    End Property

    Friend Shared Property NextControlToGetFocus() As ISalControl
      Get
        Return m_nextControlToGetFocus
      End Get
      Set(ByVal Value As ISalControl)
        m_nextControlToGetFocus = Value
      End Set
    End Property

    ''' <summary> Message used by GetFirstChildOfContainer and GetNextChildOfContainer to loop through top level controls </summary>
    Friend ReadOnly Property MessageableControls() As List(Of IMessageable)
      Get
        Return m_MessageableControls
      End Get
    End Property

    ''' <summary>
    ''' The order matters: the flags are reset first, then the form joins allForms, gets its name
    ''' and icon, and is registered in activeForms last.
    ''' </summary>
    Public Sub New()

      mIsBeingCreated = True
      m_isClosed = False
      m_closingHasBegun = False

      ' Track the number of instances of this form.
      allForms.Add(Me)
      ' TypeName gives the runtime class name, so GetForm, FindFormByName and FindWindowByName
      ' find a form by its class name unless a derived constructor renames it later.
      Me.Name = TypeName(Me)

      ' Use default icon depending on type of window.          
      If TypeOf Me Is SalMDI Then
        Me.Icon = Utils.LoadEmbeddedImage("Images/MDIWINDO.ICO")
        Me.IsMdiContainer = True
      ElseIf TypeOf Me Is SalTopLevelGrid Then
        Me.Icon = Utils.LoadEmbeddedImage("Images/TABLEWIN.ICO")
      Else
        Me.Icon = Utils.LoadEmbeddedImage("Images/FORMWIND.ICO")
      End If

      RegisterForm(Me)

    End Sub

    ''' <summary>
    ''' This constructor adds the form to neither allForms nor activeForms and sets no icon. Such a
    ''' form is therefore invisible to GetForm, GetMDI, AppQuit, AppDisable and AppEnable.
    ''' </summary>
    Public Sub New(ByVal alternateRoot As Object)

      mIsBeingCreated = True
      m_isClosed = False
      m_closingHasBegun = False
      Me.Name = TypeName(Me)

    End Sub

    ''' <summary>
    ''' Explicit disposal takes the form out of activeForms; HandleClosed does the same on close,
    ''' and UnregisterForm does nothing for a form that is no longer listed.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing Then
        UnregisterForm(Me)
      End If
      MyBase.Dispose(disposing)
    End Sub

  Friend Sub RegisterDynamicMenu(ByVal newMenu As IMenuItem)
        ' Only ImageMenuItem instances are wired, through their WPF Click event; any other
        ' IMenuItem passed in is ignored.
        If TypeOf newMenu Is ImageMenuItem Then
            AddHandler DirectCast(newMenu, System.Windows.Controls.MenuItem).Click, AddressOf DynamicMenuClick
        End If
    End Sub

    ' Handles the click event of all menu items.
    Public Sub DynamicMenuClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        'sender is what was clicked.
        Dim menuHandle As Long = VisMenu.menuToHandle(DirectCast(sender, IMenuItem))
        ' The clicked item is turned back into its VisMenu handle and delivered as VTM_MenuSelect
        ' with the handle in lParam and 0 in wParam, so menu choices reach the form through its
        ' message handlers.
        SalWindows.SendMsg(Me, SalWindows.VTM_MenuSelect, 0, menuHandle)
    End Sub

    ' Set Location of a control within a form
    Public Function SetLocation(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.SetLocation
        ' Without an explicit parent, this form itself is the reference for the unit conversion.
        Return Me.SetLocation(X, Y, Me)
    End Function

    ' Set Location of a control within a form (specify also the parent form - normally control will reside on this form)
    Public Function SetLocation(ByVal X As Decimal, ByVal Y As Decimal, ByVal parent As SalManagedForm) As Boolean

        ' X is converted on the horizontal axis and Y on the vertical one, then SetPosition places
        ' the form. If it sits inside a parent holding a toolbar docked at the top or left, the
        ' position is pushed below or beside that toolbar. For example, with a 30-pixel toolbar on
        ' top and Y converting to 10 pixels, Top ends at 40. Only the first toolbar found is
        ' considered.
        Try

            ' Convert form units to pixels and set location at coordinate pair (X,Y)
            MyBase.SetPosition(SalWindows.FormUnitsToPixels(X, False, parent), _
                               SalWindows.FormUnitsToPixels(Y, True, parent))

            If ParentControl IsNot Nothing Then
                For Each pCtlChild As IControl In ParentControl.Controls()
                    If TypeOf pCtlChild Is SalToolbar Then
                        If DirectCast(pCtlChild, SalToolbar).Dock = DockStyle.Top Then
                            Me.Top = Me.Top + pCtlChild.Height
                        ElseIf DirectCast(pCtlChild, SalToolbar).Dock = DockStyle.Left Then
                            Me.Left = Me.Left + pCtlChild.Width
                        End If
                        Exit For
                    End If
                Next
            End If

            Return True

        Catch ex As Exception

            ' Return error condition
            SalSystem.SalTrace.WriteLine("SalForm", "SetLocation", "Exception occurred: " & ex.Message, TraceLevel.Error)
            ' Any failure in conversion or positioning is traced and reported as False instead of
            ' being thrown.
            Return False

        End Try

    End Function


    Public Function SetSize(ByVal Width As Decimal, ByVal Height As Decimal) As Boolean Implements ISalWindow.SetSize
        Return Me.SetSize(Width, Height, Me)
    End Function


    ''' <summary>
    ''' Sizes are converted with the same axis flags as SetLocation. Unlike SetLocation, no toolbar
    ''' adjustment is made.
    ''' </summary>
    Public Function SetSize(ByVal Width As Decimal, ByVal Height As Decimal, ByVal parent As SalManagedForm) As Boolean

        Try
            ' Set form size
            MyBase.SetSize(SalWindows.FormUnitsToPixels(Width, False, parent), _
                           SalWindows.FormUnitsToPixels(Height, True, parent))

            Return True

        Catch ex As Exception
            ' Return error condition
            SalSystem.SalTrace.WriteLine("SalForm", "SetSize", "Exception occurred: " & ex.Message, TraceLevel.Error)
            Return False
        End Try

    End Function


        Protected Overrides Function CreateStatusBar() As StatusBar
            ' The base class creates the bar; the reference is kept in m_StatusBar for this form's
            ' own use.
            Dim result As StatusBar = MyBase.CreateStatusBar()
            m_StatusBar = result
            Return result
        End Function

        Protected Shadows Property StatusBarText() As String
            Get
                Return Form.StatusBarText
            End Get
            Set(ByVal Value As String)
                Form.StatusBarText = Value
            End Set
        End Property

    ' Displays form.
    Public Overridable Function Show(ByVal parentForm As ISalWindow) As ISalTopLevelWindow
      ' The owner is first resolved to a top-level form. A dialog that does not dock to its parent
      ' and whose parent is an MDI child is owned by that child's MDI frame instead. A non-dialog
      ' shown from an MDI frame becomes its MDI child. Failures anywhere return Nothing after
      ' tracing.
      Try

        ' Set owner of child (this will cause child to follow owner's messages)
        If parentForm IsNot Nothing Then
          Dim pFrmParent As Form = GetParentForm(parentForm)
          ' If GetParentForm found no form, pFrmParent is Nothing here; the resulting exception is
          ' caught by the outer handler and Show returns Nothing.
          If Me.IsDialog AndAlso Not Me.AllowDockToParent AndAlso pFrmParent.IsMdiChild Then pFrmParent = pFrmParent.MdiParent

          Try
            ' This inner Try keeps an AddOwnedForm failure from stopping the form from being
            ' shown.
            pFrmParent.AddOwnedForm(Me)
          Catch
            'there is possible exception thrown by owner.AddOwnedForm
          End Try

          If pFrmParent.IsMdiContainer AndAlso Not Me.IsDialog Then
                        MdiParent = pFrmParent
          End If
        End If

        ' Display form
        MyBase.Show()
                ' Show hands the form back only after Utils.FlushEvents has run at ApplicationIdle
                ' priority.
                Utils.FlushEvents(System.Windows.Threading.DispatcherPriority.ApplicationIdle)
        Return Me

      Catch ex As Exception
        SalSystem.SalTrace.WriteLine("SalManagedForm", "Show", "Exception occurred: " & ex.Message, TraceLevel.Error)
        Return Nothing
      End Try
    End Function

    ' Inserts a menu item with a picture into a menu.
    Public Function InsertPictureInMenu(ByVal menu As System.Windows.Controls.MenuItem, ByVal position As Long, ByVal bitMap As System.Drawing.Bitmap, ByVal selectedBitMap As System.Drawing.Bitmap, ByVal title As String) As Long
      ' The new WPF item gets the bitmap converted to an image source as its icon and the title as
      ' its header. It is inserted at position, which is narrowed with CInt, so a value outside
      ' the Integer range throws. The return value is the shared counter, not the position.
      Dim newMenu As System.Windows.Controls.MenuItem = New System.Windows.Controls.MenuItem()
            newMenu.Icon = Utils.GetImageSource(bitMap)
            newMenu.Header = title
      menu.Items.Insert(CInt(position), newMenu)
      menuItemCounter += 1
      Return menuItemCounter
    End Function


    ' Displays form modally.
    Public Sub ShowDialog(ByVal parentForm As ISalWindow)
      ' Unlike Show, there is no MDI or dialog handling: the resolved form simply becomes the
      ' owner. Errors are traced and swallowed, so the caller cannot tell a failed display from a
      ' normal close.
      Try

        ' Set owner of child (this will cause child to follow owner's messages)
        If parentForm IsNot Nothing Then
          Dim pFrmParent As Form = GetParentForm(parentForm)
          pFrmParent.AddOwnedForm(Me)
        End If

        ' Display form modally
        MyBase.ShowDialog()

      Catch ex As Exception
        SalSystem.SalTrace.WriteLine("SalManagedForm", "ShowDialog", "Exception occurred: " & ex.Message, TraceLevel.Error)
      End Try
    End Sub


    ' Implements the generic modal dialog function.
    Public Shared Function SalModalDialogStr(ByVal dlgName As String, ByVal parentForm As ISalWindow) As Long
      Dim dlgForm As Form
      Try
        ' With an empty assembly name, CreateFormInstance starts from the assembly of the method
        ' that called it, then scans every loaded assembly. If nothing is found, the cast on the
        ' next line fails and 0 is returned.
        dlgForm = SalManagedForm.CreateFormInstance(dlgName, "")
        DirectCast(dlgForm, SalManagedForm).ShowDialog(parentForm)
        ' ReturnValue is read while the dialog still exists, before Dispose releases it.
        Dim result As Long = DirectCast(dlgForm, SalForm).ReturnValue
        DirectCast(dlgForm, SalForm).Dispose()
        Return result

      Catch ex As Exception
        SalSystem.SalTrace.WriteLine("SalManagedForm", "SalModalDialogStr", "Exception occurred: " & ex.Message, TraceLevel.Error)
        Return 0
      End Try
    End Function


    ''' <summary>
    ''' Walks activeForms in registration order, skips curForm, and late-reads memberName from the
    ''' first form that has it. When no form has it, a SalReflectionException is thrown. If the walk
    ''' itself failed, for example because no form was ever registered, that exception is wrapped as
    ''' the inner exception.
    ''' </summary>
    Friend Shared Function GetFromOtherForm(ByVal curForm As ISalTopLevelWindow, ByVal memberName As String) As Object

      Dim retVal As Object = Nothing
      Dim saveEx As Exception = Nothing
      Dim frm As Form
      Try
        For Each frm In activeForms
          If frm IsNot curForm Then
            If SalReflection.LateGetHelper(frm, memberName, retVal) Then
              Return retVal
            End If
          End If
        Next
      Catch ex As Exception
        saveEx = ex
      End Try

      SalSystem.SalTrace.WriteLine("SalManagedForm", "GetFromOtherForm", "Could not find member named '" & memberName & "'.", TraceLevel.Warning)

      If saveEx Is Nothing Then
        Throw New SalReflectionException("Could not find member named '" & memberName & "'.")
      Else
        Throw New SalReflectionException("Error occurred while searching for member named '" & memberName & "'.", saveEx)
      End If

    End Function

    ''' <summary>
    ''' Unlike GetFromOtherForm, curForm is not skipped. LateGetHelper is used as an existence test,
    ''' then LateSetHelper writes the value. The walk stops after the first successful write, and a
    ''' failed write moves on to the next form that has the member. It throws only when no form had
    ''' the member at all.
    ''' </summary>
    Friend Shared Sub SetOnOtherForm(ByVal curForm As ISalTopLevelWindow, ByVal memberName As String, ByVal memberValue As Object)

      Dim retVal As Object = Nothing
      Dim foundMember As Boolean = False
      Dim saveEx As Exception = Nothing
      Dim frm As Form
      Try
        For Each frm In activeForms
          If SalReflection.LateGetHelper(frm, memberName, retVal) Then
            foundMember = True
            If Not SalReflection.LateSetHelper(frm, memberName, memberValue) Then
              SalSystem.SalTrace.WriteLine("SalManagedForm", "SetOnOtherForm", _
                                           "Unexpected result:" & _
                                           "  LateGetHelper found member but LateSetHelper failed to set value.", _
                                           TraceLevel.Warning)
            Else
              Exit For
            End If
          End If
        Next
      Catch ex As Exception
        saveEx = ex
      End Try

      If Not foundMember Then
        SalSystem.SalTrace.WriteLine("SalManagedForm", "SetOnOtherForm", "Could not find member named '" & memberName & "'.", TraceLevel.Warning)
        If saveEx Is Nothing Then
          Throw New SalReflectionException("Could not find member named '" & memberName & "'.")
        Else
          Throw New SalReflectionException("Error occurred while searching for member named '" & memberName & "'.", saveEx)
        End If
      End If

    End Sub


    ' Get a reference to a specific form given its name.
    Public Shared Function GetForm(ByVal strFormName As String) As Object
      ' Exactly one open form may carry the name. With none, or with two instances of the same
      ' class, ctr is not 1 and the thrown exception is caught below, so callers get Nothing in
      ' every failure case rather than an exception.
      Dim vis As Object
      Dim ctr As Integer
      Dim frm As Form
      Try

        ctr = 0
        vis = Nothing
        If activeForms IsNot Nothing Then
          For Each frm In activeForms
            If frm.Name = strFormName Then
              vis = frm
              ctr = ctr + 1
            End If
          Next
        End If

        ' Check if we only have one. If not invalid reference.
        If ctr <> 1 Then
          vis = Nothing
          SalSystem.SalTrace.WriteLine("SalManagedForm", "GetForm", "The reference form (" & strFormName & ") is not open or more than 1 copy is open.", TraceLevel.Error)
          Throw New InvalidFormReferenceException()
        End If

      Catch ex As Exception
        SalSystem.SalTrace.WriteLine("SalManagedForm", "GetForm", "Exception occurred: " & ex.Message, TraceLevel.Error)
        vis = Nothing
      End Try
      Return vis
    End Function

    ''' <summary>
    ''' Returns the first registered form that is an MDI container and still open; closed frames
    ''' still in the list are passed over.
    ''' </summary>
    Public Shared Function GetMDI() As ISalWindow
      Try
        If activeForms IsNot Nothing Then
          For Each frm As Form In activeForms
            If frm.IsMdiContainer AndAlso frm.IsOpen Then Return frm
          Next
        End If
        Return Nothing
      Catch ex As Exception
        SalSystem.SalTrace.WriteLine("SalManagedForm", "GetMDI", "Exception occurred: " & ex.Message, TraceLevel.Error)
        Return Nothing
      End Try
    End Function

    ''' <summary>
    ''' The count covers all names together. A form comes back only when exactly one open form
    ''' matches any name in the list; with two listed forms both open, ctr reaches 2 and Nothing is
    ''' returned.
    ''' </summary>
    Public Shared Function FindFormByName(ByVal strFormNames As String) As Object
      Dim vis As Object
      Dim frm As Form
      Dim ctr As Integer
      Dim intUBound As Integer

      ' Users will pass comma-delimited names of forms to search for.
      ' First one found will be returned. 

      Try
        ' Initialize VB specific variables
        vis = Nothing
        ctr = 0
        ' A limit of -1 keeps every piece and Binary makes the comparison case-sensitive. Nothing
        ' is trimmed, so "FormA, FormB" searches for " FormB" with its leading space.
        Dim frmNames As String() = Split(strFormNames, ",", -1, CompareMethod.Binary)
        If activeForms IsNot Nothing Then
          For Each frm In activeForms
            For intUBound = 0 To UBound(frmNames)
              If frm.Name = frmNames(intUBound) Then
                vis = frm
                ctr = ctr + 1
              End If
            Next intUBound
          Next
        End If
        ' Check if we only have one. If not invalid reference.
        If ctr <> 1 Then
          vis = Nothing
          SalSystem.SalTrace.WriteLine("SalManagedForm", "FindFormByName", "None or more than one of the referenced forms (" & strFormNames & ") are open.", TraceLevel.Error)
          Throw New InvalidFormReferenceException()
        End If

      Catch ex As Exception
        SalSystem.SalTrace.WriteLine("SalManagedForm", "FindFormByName", "Exception occurred: " & ex.Message, TraceLevel.Error)
        vis = Nothing
      End Try

      Return vis
    End Function

    ' Create a new section/dataview form given its name.
    Public Shared Function CreateWindowFromStr(ByVal formName As String, ByVal ownerForm As ISalWindow, ByVal assemblyName As String) As ISalTopLevelWindow
      ' A blank or whitespace-only name is replaced by the simple name of the calling assembly,
      ' the text before the first comma of its full name; for "App1, Version=…" that gives "App1".
      If assemblyName.Trim() = String.Empty Then
        Dim callingAssembly As Assembly = Assembly.GetCallingAssembly()
        assemblyName = callingAssembly.FullName.Substring(0, callingAssembly.FullName.IndexOf(","))
      End If
      Return CreateWindowFromStr(formName, ownerForm, assemblyName, Nothing)
    End Function


    ' Create a form at runtime from the given assembly name, and namespace name.
    Friend Shared Function CreateFormInstance(ByVal formName As String) As Form
      Dim callingAssembly As Assembly = Assembly.GetCallingAssembly()
      ' GetCallingAssembly here names the assembly that called this overload, and its simple name
      ' becomes the namespace prefix for formName.
      Return CreateFormInstance(formName, callingAssembly.FullName.Substring(0, callingAssembly.FullName.IndexOf(",")))
    End Function

    ''' <summary>
    ''' The type looked up is the assembly's simple name with hyphens turned into underscores, plus
    ''' "." and formName; an assembly "order-entry" and form "frmMain" give "order_entry.frmMain".
    ''' If that type is missing, every loaded assembly is tried with its own simple name as prefix,
    ''' without the hyphen replacement. It returns Nothing when nothing matches or anything throws.
    ''' </summary>
    Friend Shared Function CreateFormInstance(ByVal formName As String, ByVal assemblyName As String) As Form

      Dim frmNewForm As Form = Nothing
      Dim meth As MethodInfo = Nothing
      Try
        Dim formAssembly As Assembly
        ' In VB a Nothing string compares equal to "", so Nothing also takes the calling-assembly
        ' branch.
        If Not assemblyName = "" Then
          formAssembly = Assembly.Load(assemblyName)

        Else
          formAssembly = Assembly.GetCallingAssembly()
          assemblyName = formAssembly.FullName.Substring(0, formAssembly.FullName.IndexOf(","))
        End If
        ' CreateInstance returns Nothing for a missing type, which triggers the fallback scan; a
        ' type that exists but is not a Form makes DirectCast throw, and the catch returns
        ' Nothing.
        frmNewForm = DirectCast(formAssembly.CreateInstance((assemblyName.Replace("-", "_") & "." & formName)), Form)
        If frmNewForm Is Nothing Then
          Dim assemblyArray As Assembly() = AppDomain.CurrentDomain.GetAssemblies
          Dim otherAssembly As Assembly
          Dim i As Integer
          For i = 0 To assemblyArray.Length - 1 Step 1
            otherAssembly = assemblyArray(i)
            assemblyName = otherAssembly.FullName.Substring(0, otherAssembly.FullName.IndexOf(","))
            frmNewForm = DirectCast(otherAssembly.CreateInstance((assemblyName & "." & formName)), Form)
            If Not frmNewForm Is Nothing Then
              Exit For
            End If
          Next
        End If
        Return frmNewForm
      Catch ex As Exception
        SalSystem.SalTrace.WriteLine("SalManagedForm", "CreateFormInstance", "Exception occurred: " & ex.Message, TraceLevel.Error)
        Return Nothing
      End Try
    End Function

	' Marks the form as being embedded in another form.
    Friend Sub MarkEmbedded()
      ' With TopLevel off, the form can be hosted inside another control instead of being its own
      ' window.
      Me.TopLevel = False
    End Sub

    ' Create a form at runtime from the given assembly name, and namespace name.
    Public Shared Function CreateWindowFromStr(ByVal formName As String, ByVal ownerForm As ISalWindow, ByVal assemblyName As String, ByVal params As Object()) As ISalTopLevelWindow

      Dim newForm As Form
      Dim ownerPForm As Form
      Try
        Dim meth As System.Reflection.MethodInfo = Nothing
        ' The owner and MDI parent are set on the new form before it is shown. An MDI-container
        ' owner makes even a dialog its MDI child here, unlike CreateWindowFromStrEx.
        newForm = CreateFormInstance(formName, assemblyName)
        If newForm IsNot Nothing Then

          ' Set owner of child (this will cause child to follow owner's messages)
          If ownerForm IsNot Nothing Then
            ownerPForm = GetParentForm(ownerForm)
            newForm.Owner = ownerPForm
            If ownerPForm.IsMdiContainer Then
                            newForm.MdiParent = ownerPForm
            End If
          End If

          ' Display form
          If TypeOf newForm Is SalManagedForm Then
            ' Without extra parameters, the standard Show(owner) is used, which resolves the owner
            ' again. With parameters, a matching public Show overload is looked up by reflection;
            ' if none matches, the form is created but left unshown.
            If params Is Nothing OrElse params.Length = 0 Then
              DirectCast(newForm, SalManagedForm).Show(ownerForm)
            Else
              Dim showParams As Object()
              ' A VB ReDim gives an upper bound, so this yields params.Length + 1 slots: the owner
              ' goes in slot 0 and the caller's values shift up one, for example two parameters
              ' fill slots 1 and 2.
              ReDim showParams(params.Length)
              showParams(0) = ownerForm
              params.CopyTo(showParams, 1)

              If FindShowMethod(newForm, showParams, meth) Then
                meth.Invoke(newForm, BindingFlags.InvokeMethod, Nothing, showParams, Nothing)
              End If
            End If
          Else
            newForm.Show()
          End If
        End If
      Catch ex As Exception
        SalSystem.SalTrace.WriteLine("SalManagedForm", "CreateWindowFromStr", "Exception occurred: " & ex.Message, TraceLevel.Error)
        Return Nothing
      End Try

      Try
        ' A form that does not implement ISalTopLevelWindow yields Nothing through the
        ' InvalidCastException handler; a form that was never created casts to Nothing without
        ' throwing.
        Return CType(newForm, ISalTopLevelWindow)
      Catch InvalidCast As InvalidCastException
        SalSystem.SalTrace.WriteLine("SalManagedForm", "CreateWindowFromStr", "Exception occurred: " & InvalidCast.Message, TraceLevel.Error)
        Return Nothing
      End Try

    End Function

    Public Shared Function CreateWindowFromStrEx(ByVal formName As String, ByVal ownerControl As ISalWindow, ByVal nLeft As Decimal, ByVal nTop As Decimal, ByVal nWidth As Decimal, ByVal nHeight As Decimal, ByVal nFlags As Long, ByVal params As Object()) As ISalTopLevelWindow
      ' An empty assembly name is passed on.
      Return CreateWindowFromStrEx(formName, ownerControl, "", nLeft, nTop, nWidth, nHeight, nFlags, params)
    End Function

    ''' <summary>
    ''' Creates formName near its owner, then positions and sizes it in form units and applies
    ''' nFlags. Bit 1 leaves the form hidden, bit 2 gives it a fixed single border, and bit 4 embeds
    ''' it inside ownerControl. Any failure after the owner and assembly are resolved is traced and
    ''' returns Nothing.
    ''' </summary>
    Public Shared Function CreateWindowFromStrEx(ByVal formName As String, ByVal ownerControl As ISalWindow, ByVal assemblyName As String, ByVal nLeft As Decimal, ByVal nTop As Decimal, ByVal nWidth As Decimal, ByVal nHeight As Decimal, ByVal nFlags As Long, ByVal params As Object()) As ISalTopLevelWindow

      Dim pForm As Form = Nothing
      Dim ownerForm As Form = Nothing
      Dim ownerWin As ISalWindow
      Dim ownerIsForm As Boolean

      ' ownerIsForm records whether a form or a control inside one was passed; later it decides
      ' how dialogs are positioned, bordered and hidden.
      If TypeOf (ownerControl) Is Form Then
        ownerWin = ownerControl
        ownerIsForm = True

      Else
        ownerWin = Form.FindForm(DirectCast(ownerControl, IControl))
        ownerIsForm = False
      End If

      ' Default to the owner's assembly
      Dim asm As Assembly

      ' The type is looked up in the owner's assembly by default, or in the entry assembly when
      ' there is no owner.
      If Not ownerWin Is Nothing Then
        asm = ownerWin.GetType.Assembly
      Else
        asm = Assembly.GetEntryAssembly()
      End If

      'Is the form specified in a another assembly for designer purposes.
      If formName.StartsWith("[") Then
        'Format is [AssemblyName]FormName
        Dim pos As Integer = formName.IndexOf("]")
        ' A name such as "[Reports]frmTotals" splits into the assembly name "Reports" and the type
        ' name "frmTotals". That type name is used without a namespace prefix.
        Dim asmName As String = formName.Substring(1, pos - 1)
        formName = formName.Substring(pos + 1)

        asm = Utils.GetAssembly(asm, asmName)
      Else
        Dim [nameSpace] As String
        ' An assembly without an entry point, such as a library, takes the owner's namespace;
        ' otherwise the namespace of the class holding the entry point is prepended to the form
        ' name.
        If asm.EntryPoint Is Nothing Then
          [nameSpace] = ownerWin.GetType().[Namespace]
        Else
          [nameSpace] = asm.EntryPoint.DeclaringType.[Namespace]
        End If
        formName = [nameSpace] & "." & formName
      End If

      Try
        ' CreateInstance returns Nothing for an unknown type, which skips all setup and returns
        ' Nothing; a type that is not a Form throws on the cast and is caught below.
        pForm = CType(asm.CreateInstance(formName), Form)

        If pForm IsNot Nothing Then

          If ownerWin IsNot Nothing Then
            ' Set owner of child (this will cause child to follow owner's messages)
            ownerForm = GetParentForm(ownerWin)
            pForm.Owner = ownerForm
            ' Dialogs still get an owner but never become MDI children.
            If ownerForm.IsMdiContainer AndAlso Not pForm.IsDialog Then
              pForm.MdiParent = ownerForm
            End If
          End If

          If TypeOf pForm Is SalManagedForm Then
            ' Non-dialogs, and dialogs owned by a form, go through SetLocation with its toolbar
            ' offset. A dialog created from a control is placed with SetPosition instead,
            ' converting against the owner without that offset. The DirectCast to SalManagedForm
            ' throws if the owner is some other window, which ends creation through the catch.
            If Not pForm.IsDialog OrElse ownerIsForm Then
                            DirectCast(pForm, SalManagedForm).SetLocation(nLeft, nTop, DirectCast(ownerWin, SalManagedForm))
            ElseIf pForm.IsDialog AndAlso Not ownerIsForm Then
              'In design mode a child form is anchored to the bottom of the parent control. Must fix that here.
              'Convert from (0,0) top of child control and convert to TopLevel parent form.
              pForm.SetPosition( _
                SalWindows.FormUnitsToPixels(nLeft, False, ownerWin), _
                SalWindows.FormUnitsToPixels(nTop, True, ownerWin))
            End If

            DirectCast(pForm, SalManagedForm).SetSize(nWidth, nHeight, DirectCast(ownerWin, SalManagedForm))
          End If

          ' Bit 2, or a dialog owned by a form, gives a fixed single border; everything else is
          ' borderless. For example, nFlags 6 sets bits 2 and 4 and gives a bordered embedded
          ' form.
          If (nFlags And 2) = 2 OrElse (pForm.IsDialog AndAlso ownerIsForm) Then
            pForm.FormBorderStyle = FormBorderStyle.FixedSingle
          Else
            pForm.FormBorderStyle = FormBorderStyle.None
          End If

          ' An embedded form stops being top-level, receives the caller's parameters through
          ' SetWindowParameters, leaves any MDI parent and is added as a child of ownerControl on
          ' the owner form. It needs an owner form; with none, AddChild fails and Nothing is
          ' returned.
          If (nFlags And 4) = 4 Then
            'Create an embedded form
            pForm.TopLevel = False
            DirectCast(pForm, SalManagedForm).SetWindowParameters(params)

            pForm.IsEmbedded = True
            pForm.MdiParent = Nothing
            ownerForm.AddChild(DirectCast(ownerControl, IControl), pForm)

            ' Inside a navigation bar or a tab page, the embedded form starts collapsed instead of
            ' being visible at once.
            If TypeOf (ownerControl) Is SalNavigationBar OrElse TypeOf (ownerControl) Is TabPage Then
              pForm.Visibility = System.Windows.Visibility.Collapsed
            End If

            pForm.ControlBox = False

          End If

          If TypeOf pForm Is SalManagedForm Then
                        ' An embedded non-dialog is never passed to Show; its WPF Canvas Top and
                        ' Left attached properties are set from its own position, and these place
                        ' it only when its host panel is a Canvas. A dialog with bit 1 is left
                        ' unshown for the program to show later.
                        If (nFlags And 4) = 4 AndAlso Not pForm.IsDialog Then
                            System.Windows.Controls.Canvas.SetTop(pForm, pForm.Top)
                            System.Windows.Controls.Canvas.SetLeft(pForm, pForm.Left)
                        ElseIf (nFlags And 1) = 1 AndAlso pForm.IsDialog Then
                            'Dont Show, the form dialog will be shown later programmatically.
                        ElseIf params Is Nothing OrElse params.Length = 0 Then
              DirectCast(pForm, SalManagedForm).Show(ownerWin)
            Else
              Dim meth As System.Reflection.MethodInfo = Nothing
              Dim showParams As Object()
              ReDim showParams(params.Length)
              showParams(0) = ownerWin
              params.CopyTo(showParams, 1)

              ' Unlike CreateWindowFromStr, a failed overload match falls back to the plain
              ' Show(owner), so the form is still displayed.
              If FindShowMethod(pForm, showParams, meth) Then
                meth.Invoke(pForm, BindingFlags.InvokeMethod, Nothing, showParams, Nothing)
              Else
                DirectCast(pForm, SalManagedForm).Show(ownerWin)
              End If
            End If
          Else
            pForm.Show()
          End If

          'Hides the form when the hidden flag is set, except for dialogs owned by a form
          If (nFlags And 1) = 1 AndAlso (Not (pForm.IsDialog AndAlso ownerIsForm)) Then
            pForm.Visible = False
          End If
        End If

        If TypeOf pForm Is ISalTopLevelWindow Then
          Return CType(pForm, ISalTopLevelWindow)
        Else
          Return Nothing
        End If

      Catch ex As Exception
        SalSystem.SalTrace.WriteLine("SalManagedForm", "CreateWindowFromStrEx", "Exception occurred: " & ex.Message, TraceLevel.Error)
        Return Nothing
      End Try
    End Function

    ''' <summary>
    ''' The same lookup as CreateFormInstance, except that hyphens in the assembly name are not
    ''' replaced and the result must be a SalForm. Returning Nothing from a Long function gives 0,
    ''' and an exception also falls through to the default 0, so the caller sees 0 whenever no
    ''' dialog ran.
    ''' </summary>
    Public Shared Function ModalDialogFromStr(ByVal formName As String, ByVal ownerForm As ISalWindow, ByVal assemblyName As String) As Long

      Dim result As Long
      Dim dialogForm As SalForm
      Try
        Dim formAssembly As Assembly
        If Not assemblyName = "" Then
          formAssembly = Assembly.Load(assemblyName)
        Else
          formAssembly = Assembly.GetCallingAssembly()
          assemblyName = formAssembly.FullName.Substring(0, formAssembly.FullName.IndexOf(","))
        End If

        dialogForm = DirectCast(formAssembly.CreateInstance((assemblyName & "." & formName)), SalForm)
        If dialogForm Is Nothing Then
          Dim assemblyArray As Assembly() = AppDomain.CurrentDomain.GetAssemblies
          Dim otherAssembly As Assembly
          Dim i As Integer
          For i = 0 To assemblyArray.Length - 1 Step 1
            otherAssembly = assemblyArray(i)
            assemblyName = otherAssembly.FullName.Substring(0, otherAssembly.FullName.IndexOf(","))
            dialogForm = DirectCast(otherAssembly.CreateInstance(assemblyName & "." & formName), SalForm)
            If dialogForm IsNot Nothing Then
              Exit For
            End If
          Next i
        End If
        If dialogForm IsNot Nothing Then
          dialogForm.ShowDialog(ownerForm)
          ' The result is read before Dispose, since the dialog's value lives on the form.
          result = dialogForm.ReturnValue
          dialogForm.Dispose()
          dialogForm = Nothing
          Return result
        End If
        Return Nothing

      Catch ex As Exception
        SalSystem.SalTrace.WriteLine("SalManagedForm", "ModalDialogFromStr", "Exception occurred: " & ex.Message, TraceLevel.Error)
      End Try

    End Function

    Public Shared ReadOnly Property Count() As Integer
      Get
        ' Before the first registration, the collection does not exist yet and the count is
        ' reported as 0.
        If activeForms Is Nothing Then
          Return 0
        End If
        Return activeForms.Count
      End Get
    End Property

    Protected Shared Sub RegisterForm(ByRef objNewForm As Form)
      If activeForms Is Nothing Then
        activeForms = New Collection
      End If
      ' No key is given, so the same form could be added twice and lookups work by position and
      ' iteration only.
      activeForms.Add(objNewForm, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The items leave VisMenu's tracking before the main menu is cleared, and AfterMainMenuUpdated
    ''' adds them back once it has been rebuilt, so VisMenu always matches the menu on screen.
    ''' </summary>
    Public Overrides Sub BeforeMainMenuCleared(ByVal menu As MainMenu)
      MyBase.BeforeMainMenuCleared(menu)
      VisMenu.RemoveMenuItems(menu)
    End Sub

    Public Overrides Sub AfterMainMenuUpdated(ByVal menu As MainMenu)
      MyBase.AfterMainMenuUpdated(menu)
      VisMenu.AddMenuItems(menu)
    End Sub

    ''' <summary>
    ''' This only takes the form out of activeForms; allForms is cleaned in OnFormClosed.
    ''' </summary>
    Public Overrides Sub HandleClosed()
      UnregisterForm(Me)
    End Sub

    ''' <summary>
    ''' ctr follows the Collection's 1-based position, so the index passed to Remove points at the
    ''' matching form.
    ''' </summary>
    Protected Shared Sub UnregisterForm(ByRef objOldForm As Form)
      If activeForms IsNot Nothing Then
        Dim ctr As Integer = 0
        For Each frm As Form In activeForms
          ctr = ctr + 1
          If frm Is objOldForm Then
            activeForms.Remove(ctr)
          End If
        Next
      End If

    End Sub

    ' set mouse on or off to create a busy form.
    Public Shared Function SetWaitCursor(ByVal bOnOff As Boolean) As Boolean
            Try

                ' Mouse.OverrideCursor applies to the whole WPF application. Off clears the
                ' override, so controls show their own cursors again.
                If bOnOff Then
                    ' Turning the cursor on

                    System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait
                Else
                    ' Turning the cursor off
                    System.Windows.Input.Mouse.OverrideCursor = Nothing


                End If

                ' True means only that setting the override did not throw.
                Return True

            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalManagedForm", "ModalDialogFromStr", "Exception occurred: " & ex.Message, TraceLevel.Error)
                Return False
            End Try

        End Function


        ''' <summary>
        ''' Hidden from the property grid and from designer serialization, so it is never written
        ''' into a form's generated code.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        Public Property CloseByApp() As Boolean
            Get
                Return m_bCloseByApp
            End Get
            Set(ByVal value As Boolean)
                m_bCloseByApp = value
            End Set
        End Property


        ''' <summary>
        ''' CloseByApp is True only while Close runs, so OnClosing skips SAM_Close for this close
        ''' and a later user close still asks the handlers.
        ''' </summary>
        Protected Function DestroyWindowInt() As Boolean
            ' Call the close method
            CloseByApp = True
            [Close]()
            CloseByApp = False
            Return True
        End Function

        ' Recurse the hierachy firing the destroyed message required for some controls
        Protected Sub FireDestroyMessage(ByVal frm As SalManagedForm)
            ' A form gets SAM_Destroy once: from then on it is closed, and SendMsg drops its messages.
            If frm.IsClosed Then Return
            ' Owned forms are handled first, from the last to the first, and each recursive call
            ' destroys its own owned forms before itself. The Finally block then runs even after
            ' the early Return or an exception: the form gets SAM_Destroy, then its messageable
            ' children, and finally it is marked closed.
            Try
                ' The parent form
                Dim ptrParent As Form
                Dim ctr As Integer

                ptrParent = frm
                ' Check if a form
                If ptrParent.OwnedForms.Count > 0 Then
                    ' Go through each owned form
                    For ctr = frm.OwnedForms.Count - 1 To 0 Step -1
                        Dim pChildForm As Form = frm.OwnedForms(ctr)
                        If TypeOf pChildForm Is SalManagedForm Then FireDestroyMessage(DirectCast(pChildForm, SalManagedForm))
                    Next
                End If
                ' Return inside Try still runs the Finally block, so the destroy messages are sent
                ' on the normal path too.
                Return
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalForm", "FireDestroyMessage", "Exception occurred: " & ex.Message, TraceLevel.Error)
            Finally
                ' Send a destroy message to the form to allow for clean-up processing
                SalWindows.SendMsg(frm, SalWindows.SAM_Destroy, 0, 0)
                frm.SendMsgToChildrenOfContainer(SalWindows.SAM_Destroy, 0, 0)
                frm.IsClosed = True
            End Try
        End Sub

        ' The user's close (close box, system menu) sends SAM_Close, to the handlers only, and
        ' FALSE from its actions keeps the form open. SalDestroyWindow (CloseByApp), a form already
        ' destroyed and a form whose owner is closing close without it.
        Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)
            ' The base handler runs first, so an earlier cancel by other code is still overwritten
            ' by the SAM_Close result when that message is sent.
            MyBase.OnClosing(e)
            Dim ownerForm As SalManagedForm = TryCast(Owner, SalManagedForm)
            If Not (CloseByApp OrElse IsClosed OrElse (ownerForm IsNot Nothing AndAlso ownerForm.ClosingHasBegun)) Then
                Dim result As Object = SalWindows.SendMsg(Me, SalWindows.SAM_Close, 0, 0, False)
                ' A handler that returns no value leaves the form free to close; any value that
                ' converts to FALSE cancels the close.
                e.Cancel = result IsNot Nothing AndAlso Not SalMsgUtils.ToBool(result)
            End If
            ' A cancelled close resets the flag to False, so a later attempt asks the handlers
            ' again and owned forms do not treat the owner as closing.
            ClosingHasBegun = Not e.Cancel
        End Sub

    ''' <summary>
    ''' These two are set by DrawAndPrintForm for the length of one print job and read by the
    ''' PrintPage handler and the drawing routines. Any drawing failure clears bPrintingSucceeded,
    ''' and DrawAndPrintForm returns it.
    ''' </summary>
    Private Shared formToPrint As ISalTopLevelWindow
    Private Shared bPrintingSucceeded As Boolean

    Protected Shared Function DrawAndPrintForm(ByVal frm As ISalTopLevelWindow) As Boolean
      If frm Is Nothing Then Return False
      bPrintingSucceeded = True
      formToPrint = frm
      Dim pdocToPrint As PrintDocument = SalPrinter.PrintDocument
      'here we can set the print page size
      Dim customPageSettings As PageSettings = pdocToPrint.DefaultPageSettings
      If TypeOf frm Is SalManagedForm Then
        Dim sm As SalManagedForm = CType(frm, SalManagedForm)
        ' PaperSize takes hundredths of an inch, so a PageWidth of 8.5 becomes 850 and a
        ' PageHeight of 11 becomes 1100.
        customPageSettings.PaperSize = New PaperSize("Custom", _
                                          CInt(sm.PageWidth * 100), CInt(sm.PageHeight * 100))
        pdocToPrint.PrinterSettings.MaximumPage = sm.PageCount
      End If
      ' The handler is attached only for this job and detached in Finally, so repeated prints do
      ' not stack handlers on the shared PrintDocument.
      AddHandler pdocToPrint.PrintPage, AddressOf PrintPage_Event
      Try
        ' PrintDocument.Print raises PrintPage on this thread before returning, so
        ' bPrintingSucceeded already reflects every page when it is read below.
        pdocToPrint.Print()
      Finally
        RemoveHandler pdocToPrint.PrintPage, AddressOf PrintPage_Event
      End Try
      formToPrint = Nothing
      Return bPrintingSucceeded
    End Function

    ' Custom event handler that prints the form on the page.
    Private Shared Sub PrintPage_Event(ByVal sender As Object, ByVal e As PrintPageEventArgs)
      Try
        Dim marginBounds As New Rectangle(e.MarginBounds.Location, e.MarginBounds.Size)
        ' The form's top-left corner goes at the top-left of the margin bounds; the size of the
        ' margin area is not used to clip or scale.
        Dim ptOrigin As New Point(marginBounds.X, marginBounds.Y)
        DrawForm(e.Graphics, ptOrigin)
      Catch ex As Exception
        bPrintingSucceeded = False
        SalSystem.SalTrace.WriteLine("SalManagedForm", "PrintPage_Event", "Exception occurred: " & ex.Message, TraceLevel.Error)
      End Try
    End Sub

    ' draws the form on the printed page.
    Private Shared Sub DrawForm(ByRef g As Graphics, ByVal ptOffset As Point)
      Try
        Dim [oF] As Form

        ' Handlers receive SAM_Print with the Graphics in wParam before anything is drawn, so
        ' their output lies underneath the runtime's rendering.
        SalWindows.SendMsg(formToPrint, SalWindows.SAM_Print, g, Nothing)

        [oF] = formToPrint
        Dim strCaption As String

        strCaption = [oF].Text
        ' An empty caption is measured with placeholder text so the bar keeps a normal height; the
        ' real, empty text is restored before drawing.
        If [oF].Text = String.Empty Then
          strCaption = "Sample String"
        End If

        Dim strSize As SizeF = g.MeasureString(strCaption, [oF].Font)
        ' The bar is the text height rounded to an integer plus 2 pixels, so a 13.6-pixel font
        ' height gives a 16-pixel bar.
        Dim caption_size As Integer = CInt(strSize.Height)
        strCaption = [oF].Text

        ' This code is used to print a caption on the print page
        Dim rectCaption As Rectangle = New Rectangle(ptOffset.X, ptOffset.Y, CInt([oF].Width), caption_size + 2)

        ' We don't want to draw the client control on top of the caption
        ptOffset.Offset(0, rectCaption.Height)
        ' ptOffset now points just below the caption, so the body and every control are drawn
        ' under the bar.
        g.FillRectangle(New SolidBrush([oF].BackColor), ptOffset.X, ptOffset.Y, CInt([oF].Width), CInt([oF].Height))


        ' Controls are drawn before the caption bar, so a control that reaches above the body is
        ' covered by the bar.
        DrawControls([oF], ptOffset, g)

        Dim bitmap_icon As Image = [oF].Icon

        g.FillRectangle(New SolidBrush(System.Drawing.SystemColors.ActiveCaption), rectCaption)
        If Not bitmap_icon Is Nothing Then
          ' The icon is drawn as a square as tall as the caption bar at its left end.
          g.DrawImage(bitmap_icon, rectCaption.X, rectCaption.Y, rectCaption.Height, rectCaption.Height)
        End If

        ' Text starts one bar height in, just past the icon square, and is centered vertically
        ' within the bar.
        g.DrawString(strCaption, [oF].Font, New SolidBrush(System.Drawing.SystemColors.ActiveCaptionText), rectCaption.X + rectCaption.Height, rectCaption.Y + rectCaption.Height / 2 - g.MeasureString(strCaption, [oF].Font).Height / 2)

        Dim sizeButton As System.Drawing.Size = New Size(16, 14)
        ' draw the minimize/maximize/close buttons
        Dim cbtn As Forms.CaptionButton
        If [oF].WindowState = FormWindowState.Maximized Then
          cbtn = Forms.CaptionButton.Restore
        Else
          cbtn = Forms.CaptionButton.Maximize

        End If
        ' Button tops subtract the caption height because ptOffset is already below the caption.
        ' With 16 by 14 buttons, the left edges sit 16, 33 and 49 pixels in from the form's right
        ' edge: close, then maximize or restore, then minimize.
        Forms.ControlPaint.DrawCaptionButton(g, ptOffset.X + [oF].Width - sizeButton.Width, ptOffset.Y + rectCaption.Height / 2 - sizeButton.Height / 2 - rectCaption.Height, sizeButton.Width, sizeButton.Height, Forms.CaptionButton.Close, Forms.ButtonState.Normal)
        Forms.ControlPaint.DrawCaptionButton(g, ptOffset.X + CInt([oF].Width) - sizeButton.Width * 2 - 1, ptOffset.Y + (rectCaption.Height / 2 - sizeButton.Height / 2) - rectCaption.Height, sizeButton.Width, sizeButton.Height, cbtn, Forms.ButtonState.Normal)
        Forms.ControlPaint.DrawCaptionButton(g, ptOffset.X + CInt([oF].Width) - sizeButton.Width * 3 - 1, ptOffset.Y + rectCaption.Height / 2 - sizeButton.Height / 2 - rectCaption.Height, sizeButton.Width, sizeButton.Height, Forms.CaptionButton.Minimize, Forms.ButtonState.Normal)
        ' The outline starts one caption height above ptOffset, so it encloses the caption and the
        ' body together.
        g.DrawRectangle(Pens.Black, ptOffset.X, ptOffset.Y - rectCaption.Height, CInt([oF].Width), CInt([oF].Height) + rectCaption.Height)
      Catch ex As Exception
        bPrintingSucceeded = False
        SalSystem.SalTrace.WriteLine("SalManagedForm", "DrawForm", "Exception occurred: " & ex.Message, TraceLevel.Error)
      End Try
    End Sub

    Public Sub SetToolTip(ByVal child As ISalWindow, ByVal sTip As String)
      Try
        ' Tips are set only for controls that belong to this form; anything else is ignored
        ' without an error.
        If TypeOf child Is IControl AndAlso Contains(DirectCast(child, IControl)) Then

                    Dim toolTipControl As Elmerio.TD.Runtime.Wpf.Emulation.ToolTip = GetToolTipControl()
          toolTipControl.SetToolTip(DirectCast(child, IControl), sTip)

        End If
      Catch ex As Exception
        SalSystem.SalTrace.WriteLine("SalManagedForm", "SetToolTip", ex.Message, TraceLevel.Error)

      End Try
    End Sub

    ' this is slow
        Private Function GetToolTipControl() As Elmerio.TD.Runtime.Wpf.Emulation.ToolTip
            ' The ToolTip is found by a linear scan of the components container, which is created
            ' on first use.
            If components Is Nothing Then
                components = New Container
      End If
      Dim i As Integer
      For i = 0 To components.Components.Count - 1 Step 1
                If TypeOf components.Components(i) Is Elmerio.TD.Runtime.Wpf.Emulation.ToolTip Then
                    Return DirectCast(components.Components(i), Elmerio.TD.Runtime.Wpf.Emulation.ToolTip)
                End If
      Next i

            ' When the scan finds none, a new ToolTip is constructed with components as its
            ' container.
            Return New Elmerio.TD.Runtime.Wpf.Emulation.ToolTip(components)
        End Function

    Protected Sub AdjustWPFWindowSize()
      ' The current window size becomes the initial size before the base adjustment runs.
      ' PageWidth and PageHeight fall back to these initial sizes when no page size was set.
      Me.InitialHeight = Me.WindowHeight
      Me.InitialWidth = Me.WindowWidth
      AdjustWindowSize() ' this calls the runtime method of the base class
    End Sub

    ''' <summary>
    ''' Destroy messages go out even during application exit, but FireDestroyMessage skips forms
    ''' AppQuit has already marked closed. Menu removal and the allForms cleanup are skipped once
    ''' the application has exited.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
      MyBase.OnFormClosed(e)
      FireDestroyMessage(Me)
      If m_AppExited Then
        Exit Sub
      End If
      VisMenu.RemoveMenuItems(m_imenuItem)
      allForms.Remove(Me)
    End Sub

    ' Posts a quit message to all forms.
    Public Shared Sub AppQuit()
      AppQuit(0)
    End Sub

    ' Posts a quit message to all forms - If there are no forms, then the app can exit
    Public Shared Sub AppQuit(ByVal exitCode As Integer)
      ' The flag makes a second call, for example from a SAM_Destroy handler, return at once. The
      ' loop works on a copy of allForms because handlers may close forms and shrink the live
      ' list, and Contains skips forms removed meanwhile. Each form is marked closed so
      ' FireDestroyMessage will not send SAM_Destroy again.
      If Not m_AppQuiting Then
        m_AppQuiting = True
        Dim formsArray As SalManagedForm() = allForms.ToArray
        For Each f As SalManagedForm In formsArray
          If allForms.Contains(f) Then
            SalWindows.SendMsg(f, SalWindows.SAM_Destroy, 0, 0)
            f.SendMsgToChildrenOfContainer(SalWindows.SAM_Destroy, 0, 0)
            f.IsClosed = True
          End If
        Next
        ' m_AppExited is set before Shutdown so OnFormClosed calls raised during shutdown skip
        ' their menu and list cleanup.
        m_AppExited = True
        System.Windows.Application.Current.Shutdown(exitCode)
      End If
    End Sub

    Public Shared Sub AppDisable()
      For Each f As SalManagedForm In allForms
        ' Only the base state changes; each form's requested state in mEnabled is kept for
        ' AppEnable.
        f.SetEnabled(False)
      Next
    End Sub

    Public Shared Sub AppEnable()
      For Each f As SalManagedForm In allForms
        ' A form the program disabled itself stays disabled, since each form returns to its own
        ' mEnabled value rather than to True.
        f.SetEnabled(f.mEnabled)
      Next
    End Sub

    Private Sub SetEnabled(ByVal enable As Boolean)
      ' The base property is written directly so the requested state in mEnabled is not
      ' overwritten.
      MyBase.Enabled = enable
    End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            m_imenuItem = MyBase.Menu
            ' The menu is registered with VisMenu here, once it exists; OnFormClosed removes the
            ' same object.
            VisMenu.AddMenuItems(m_imenuItem)
            ' The menu bar's Enabled when and Checked when are evaluated as it opens: a click on it,
            ' or one of its menus opening by its access key.
            Dim menuBar As MainMenu = TryCast(m_imenuItem, MainMenu)
            If menuBar IsNot Nothing Then
                ' Two routes refresh the menu bar before it shows: a mouse press on it, and any
                ' submenu opening, including one opened from the keyboard.
                AddHandler menuBar.PreviewMouseDown, Sub() DrawMenuBar()
                menuBar.AddHandler(System.Windows.Controls.MenuItem.SubmenuOpenedEvent, New RoutedEventHandler(Sub() DrawMenuBar()))
            End If
            ' Each control finds the label that the program names for it among its siblings.
            For Each ctl As IControl In AllControls
                ' Labels are bound before any SAM_Create, so create handlers already see each
                ' control's label.
                If TypeOf ctl Is ISalControl Then DirectCast(ctl, ISalControl).InitializeLabel()
            Next
            ' The form and all its children exist and are not shown yet: the children get
            ' SAM_Create, then the form.
            SendMsgToChildrenOfContainer(SalWindows.SAM_Create, 0, 0)
            SalWindows.SendMsg(Me, SalWindows.SAM_Create, 0, 0)
        End Sub

        ' Once the form shows, its child grids and embedded forms get SAM_CreateComplete, then the
        ' form; an embedded form gets it from the form that holds it.
        Protected Overrides Sub OnShown(ByVal e As EventArgs)
            MyBase.OnShown(e)
            ' An embedded form gets SAM_CreateComplete from its host's
            ' SendCreateCompleteMsgToChildren instead, so it must not send it again here.
            If IsEmbedded Then Return
            SendCreateCompleteMsgToChildren(Me, 0, 0)
            SalWindows.SendMsg(Me, SalWindows.SAM_CreateComplete, 0, 0)
        End Sub

        ' Populate the list of all the messageable controls 
    Protected Sub PopulateMessageableControlList(ByVal ctlContainer As IControl)

      Try
        ' FilledDataView crash when a timer event occurs during populate.  Run though all the controls and get their pointer. Bug save the pointer of the toolbar and put it in m_toolbar
        If m_MessageableControls Is Nothing Then
          ' The starting capacity is 32 and doubles for each of four hints: more than 32 direct
          ' controls, a first child with children, a second child with children, and a last child
          ' with children when there are more than two. For example, 40 controls with children
          ' under the first and last gives 256. It only sets the initial capacity; the list still
          ' grows past it.
          Dim controlsLength As Integer = 32
          'set to 32 because a Form has at least 40 controls at 18k/control. (That's a lot)           
          ' This was the original # necessary to load a form.

          Dim numControls As Integer = Me.Controls.Count

          If Me.Controls.Count > 32 Then
            controlsLength *= 2
          End If
          If numControls > 0 AndAlso Me.Controls(0).Controls.Count > 0 Then
            controlsLength *= 2
          End If
          If numControls > 1 AndAlso Me.Controls(1).Controls.Count > 0 Then
            controlsLength *= 2
          End If

          If numControls > 2 AndAlso Me.Controls(numControls - 1).Controls.Count > 0 Then
            controlsLength *= 2
          End If


          m_MessageableControls = New List(Of IMessageable)(controlsLength) '18k/control

        End If

        'Add static children to the messageable list
        Dim i As Integer
        Dim newChild As IControl
        For i = 0 To ctlContainer.Controls.Count - 1

          newChild = ctlContainer.Controls(i)

          ' Forms and toolbars are never added from this walk; embedded forms join through
          ' AddEmbeddedFormToMessageableControls and the toolbar's children are appended at the
          ' end.
          If Not (TypeOf (newChild) Is Form) And Not (TypeOf (newChild) Is SalToolbar) Then

            ' Tab controls and navigation bars are not walked; SendMsgToChildrenOfContainer
            ' reaches tab control children through the tab control itself, and a navigation bar
            ' passes SAM_Create and SAM_Destroy on to its panes.
            If newChild.Controls.Count > 0 AndAlso Not (TypeOf (newChild) Is SalTabControl) AndAlso Not (TypeOf (newChild) Is SalNavigationBar) Then
              ' Descendants are added before their container, so inner controls receive broadcasts
              ' such as SAM_Create before the controls that hold them.
              PopulateMessageableControlList(newChild)
            End If

            If TypeOf (newChild) Is IMessageable AndAlso IsNotAnInvalidLightweight(newChild) Then
              m_MessageableControls.Add(CType(newChild, IMessageable))
            End If
          Else
            'SalForm can only have one toolbar.
            If TypeOf (newChild) Is SalToolbar Then m_toolbar = DirectCast(newChild, SalToolbar)
          End If
        Next

        'Pick up the toolbar's children
        If ctlContainer Is Me AndAlso m_toolbar IsNot Nothing Then
          ' The toolbar section starts at the current count, after every form control. With 10
          ' form controls and a toolbar holding 3, indices 0 to 9 are the form, the index is 10,
          ' and 10 to 12 are the toolbar's children. An empty toolbar leaves the index equal to
          ' the list count.
          m_ToolbarChildrenIndex = m_MessageableControls.Count
          If m_toolbar.Controls.Count > 0 Then
            PopulateMessageableControlList(m_toolbar)
          End If
        End If

      Catch ex As Exception
        SalSystem.SalTrace.WriteLine("SalManagedForm", "PopulateMessageableControlList", "Exception occurred: " & ex.Message, TraceLevel.Error)
      End Try

    End Sub

    ''' <summary> This form is not an invalid light weight control. This should only be called by mdi and session windows that are the target of a lightweight control. </summary>
    Private Function IsNotAnInvalidLightweight(ByVal ctl As IControl) As Boolean
      Dim bIsNotAnInvalidLightWeight As Boolean = True
      ' Labels, lines and frames count as lightweight and are excluded unless statics are treated
      ' as windows.
      If Not bStaticsAsWindows AndAlso (TypeOf (ctl) Is SalLabel OrElse TypeOf (ctl) Is SalLine OrElse TypeOf (ctl) Is SalFrame) Then bIsNotAnInvalidLightWeight = False
      Return bIsNotAnInvalidLightWeight
    End Function

    ''' <summary> As added top level forms to m_MessageablsControls</summary>
    ''' <param name="ctl">The form to add.</param>
    ''' <remarks> Navbar invokes this, toobar forms get added proactively, but is necessary here to because they are not populated.</remarks>
    Friend Sub AddEmbeddedFormToMessageableControls(ByVal ctl As IControl, ByVal bFormIsEmbeddedOnToolbar As Boolean)
      Try
        ' The list is built first if needed, so the toolbar index is valid before the insert.
        If m_MessageableControls Is Nothing Then PopulateMessageableControlList(Me)
        If TypeOf (ctl) Is IMessageable Then
          If Not bFormIsEmbeddedOnToolbar Then
            ' An insert at the front shifts the toolbar section right by one; the index is bumped
            ' so it still marks the toolbar's first child, for example 10 becomes 11.
            m_MessageableControls.Insert(0, DirectCast(ctl, IMessageable))
            If m_ToolbarChildrenIndex <> -1 Then m_ToolbarChildrenIndex += 1
          Else
            If m_ToolbarChildrenIndex = -1 Then m_ToolbarChildrenIndex = 0 'just in case.
            ' A form on the toolbar is inserted where the toolbar section begins, so it is
            ' enumerated and messaged along with the toolbar's children.
            m_MessageableControls.Insert(m_ToolbarChildrenIndex, DirectCast(ctl, IMessageable))
          End If
        End If
      Catch ex As Exception
        SalSystem.SalTrace.WriteLine("SalManagedForm", "AddEmbeddedFormToMessageableControls", "Exception occurred: " & ex.Message, TraceLevel.Error)
      End Try

    End Sub

    ' Sends the specified message to all of the children controls
    Protected Function SendMsgToChildrenOfContainer(ByVal MessageNum As Long, ByVal wParam As Object, ByVal lParam As Object) As Boolean
      ' Messages go to the controls in list order, so inner controls come before their containers
      ' and the toolbar's children come last. Tab controls also pass every message except 4097 to
      ' their own children. One failing control is traced and does not stop the rest. The result
      ' is always True.
      Dim tabCntrl As SalTabControl
      Dim nChildCtrlNum, ctrlCount As Integer
      Try
        'Need to populate the messageable control list if it hasn't been done already.
        If m_MessageableControls Is Nothing Then PopulateMessageableControlList(Me)

        ' The count is fixed before the loop, so controls appended while a message is being
        ' handled are not reached by this pass.
        ctrlCount = m_MessageableControls.Count - 1

        ' Loop through all children and pass msg
        Try
          For nChildCtrlNum = 0 To ctrlCount
            Try
              SalWindows.SendMsg(m_MessageableControls(nChildCtrlNum), MessageNum, wParam, lParam)
              If TypeOf (m_MessageableControls(nChildCtrlNum)) Is IControl AndAlso _
                  TypeOf (m_MessageableControls(nChildCtrlNum)) Is SalTabControl AndAlso MessageNum <> 4097 Then
                tabCntrl = DirectCast(m_MessageableControls(nChildCtrlNum), SalTabControl)
                tabCntrl.SendMsgToChildren(MessageNum, wParam, lParam)
              End If


            Catch ex As Exception
              SalSystem.SalTrace.WriteLine("SalManagedForm", "SendMsgToChildrenOfContainer", SalWindows.GetSendMsgErrorText(m_MessageableControls(nChildCtrlNum), MessageNum) & "Exception:  " & ex.Message, TraceLevel.Error)
            End Try
          Next
        Catch ex As InvalidOperationException
          SalSystem.SalTrace.WriteLine("SalManagedForm", "SendMsgToChildrenOfContainer", "InvalidOperationException: The likely cause of this exception is that the m_MessageableControls list changed while we were looping through it (happens when a tab control adds an embedded form to its control list in its Create event handler).  The loop will be resumed.", TraceLevel.Warning)
          ' The recovery loop resumes after the failing index with a fresh count, but it has
          ' neither the tab-control forwarding nor the per-control error handling of the main
          ' loop.
          nChildCtrlNum += 1
          ctrlCount = m_MessageableControls.Count - 1
          For i As Integer = nChildCtrlNum To ctrlCount
            SalWindows.SendMsg(m_MessageableControls(i), MessageNum, wParam, lParam)
          Next
        End Try

      Catch ex As Exception
        SalSystem.SalTrace.WriteLine("SalManagedForm", "SendMsgToChildrenOfContainer", "Exception occurred: " & ex.Message, TraceLevel.Error)
      End Try
      Return True
    End Function


    ' Find the first child of the given type
    Friend Function GetFirstChildOfContainer(ByVal TypeMask As Long, ByRef foundChild As ISalWindow) As Boolean

      Dim nChildCtrlNum, ctrlCount As Integer
      Dim win As ISalWindow
      Try
        'Need to populate the messageable control list if it hasn't been done already.
        If m_MessageableControls Is Nothing Then PopulateMessageableControlList(Me)

        ' This mask value returns the recorded toolbar directly, and the result is True only if
        ' the form has one.
        If TypeMask = 2097152 Then
          foundChild = Me.m_toolbar
          Return foundChild IsNot Nothing
        End If

        ' Initialize defaults
        If Me.m_ToolbarChildrenIndex = -1 Then
          ctrlCount = m_MessageableControls.Count - 1
        Else
          ctrlCount = Me.m_ToolbarChildrenIndex - 1
        End If

        'Get first child of container
        For nChildCtrlNum = 0 To ctrlCount
          win = TryCast(m_MessageableControls(nChildCtrlNum), ISalWindow)
          If win IsNot Nothing Then
            ' A child matches when its control type shares any bit with the mask; type 8 against
            ' mask 12 gives 8, a match.
            If (win.ControlType And TypeMask) <> 0 Then
              'Child control matches the requested type, return it.
              foundChild = win
              ' The position is remembered so GetNextChildOfContainer can continue from here
              ' without searching.
              m_CurrentChildIndex = nChildCtrlNum

              Return True
            End If
            If TypeOf win Is ISalParentWindow Then
              ' The search goes into a parent window through its own GetFirstChild. The remembered
              ' index is not updated in that case, and the next lookup then finds its place by
              ' search.
              foundChild = CType(win, ISalParentWindow).GetFirstChild(TypeMask)
              If foundChild IsNot Nothing Then Return True
            End If
          End If
        Next

      Catch ex As Exception
        SalSystem.SalTrace.WriteLine("SalManagedForm", "GetFirstChildOfContainer", ex.Message, TraceLevel.Error)
      End Try

    End Function

    ''' <summary>
    ''' Continues from m_CurrentChildIndex and expects the list to exist, as
    ''' GetFirstChildOfContainer builds it. A child on a toolbar may search the whole list, toolbar
    ''' section included; other children stay before the toolbar section. When no later match
    ''' exists, or anything throws, the function returns False.
    ''' </summary>
    Friend Function GetNextChildOfContainer(ByVal curChild As ISalWindow, ByVal TypeMask As Long, ByRef foundChild As ISalWindow) As Boolean

      Dim nChildCtrlNum, ctrlCount As Integer
      Dim win As ISalWindow
      Try

        ' Initialize defaults
        If m_ToolbarChildrenIndex = -1 OrElse ChildIsOnAToolbar(curChild) Then
          ctrlCount = m_MessageableControls.Count - 1
        Else
          ctrlCount = m_ToolbarChildrenIndex - 1
        End If

        ' The remembered index is reset from curChild by a linear search when they disagree, for
        ' example after another lookup ran in between. If curChild is not found, the old index
        ' stays.
        If Not curChild Is DirectCast(m_MessageableControls(m_CurrentChildIndex), ISalWindow) Then
          For nChildCtrlNum = 0 To ctrlCount
            win = TryCast(m_MessageableControls(nChildCtrlNum), ISalWindow)
            If curChild Is win Then
              m_CurrentChildIndex = nChildCtrlNum
              Exit For
            End If
          Next
        End If

        foundChild = Nothing
        ' Loop through all children

        Do While foundChild Is Nothing AndAlso m_CurrentChildIndex < ctrlCount
          m_CurrentChildIndex += 1
          win = TryCast(m_MessageableControls(m_CurrentChildIndex), ISalWindow)
          If win IsNot Nothing AndAlso (win.ControlType And TypeMask) <> 0 Then
            'Child control matches the requested type, return it.
            If win.ControlType = 4096 OrElse Not CType(win, IControl).FindForm() Is Nothing Then
              foundChild = win
              Return True
            End If
          End If
        Loop


      Catch ex As Exception
        SalSystem.SalTrace.WriteLine("SalManagedForm", "GetNextChildOfContainer", ex.Message, TraceLevel.Error)
      End Try


    End Function

    Private Function ChildIsOnAToolbar(ByVal child As ISalWindow) As Boolean
      ' The whole parent chain is climbed, so a control nested at any depth under a toolbar counts
      ' as on it.
      If TypeOf (child) Is IControl Then
        Dim parent As IControl = (CType(child, IControl)).ParentControl
        Do While parent IsNot Nothing
          If TypeOf (parent) Is SalToolbar Then Return True
          parent = parent.ParentControl
        Loop
      End If
      Return False
    End Function

    Friend Overloads Shared Function GetFormWithFocus() As Form

      Dim frm As Form = Nothing

      Try
        For Each frm In activeForms
          ' A form counts only if it contains the focus and its active control itself holds it;
          ' the first such form in registration order is returned.
          If frm.ContainsFocus AndAlso Not (frm.ActiveControl Is Nothing) Then
            If frm.ActiveControl.Focused Then
              Return frm
            End If
          End If
        Next
        Return Nothing
      Catch ex As Exception
        SalSystem.SalTrace.WriteLine("SalManagedForm", "GetFormWithFocus", "Exception occurred: " & ex.Message, TraceLevel.Error)
        Return Nothing
      End Try

    End Function

    '** Initialize the column handlers for each child grid of this form
    Protected Function InitializeChildGrids(ByVal Container As IControl) As Boolean
      Dim ctrl As IControl
      Dim page As IControl
      Dim tabCtrl As SalTabControl
      Try

        ' Tab controls are walked page by page through TabPages, other containers through their
        ' Controls. A child grid is initialized but not searched inside. An exception returns
        ' False, and grids already reached stay initialized.
        For Each ctrl In Container.Controls()
          If TypeOf ctrl Is SalChildGrid Then
            DirectCast(ctrl, SalChildGrid).InitializeColumnHandlers()
          ElseIf TypeOf ctrl Is SalTabControl Then
            tabCtrl = CType(ctrl, SalTabControl)
            For Each page In tabCtrl.TabPages()
              InitializeChildGrids(page)
            Next
          Else
            If ctrl.Controls.Count > 0 Then
              InitializeChildGrids(ctrl)
            End If
          End If
        Next
        Return True
      Catch ex As Exception
        SalSystem.SalTrace.WriteLine("SalManagedForm", "InitializeChildGrids", "Exception occurred: " & ex.Message, TraceLevel.Error)
        Return False
      End Try
    End Function

    ' Sets the wait cursor on or off.
    Public Shared Function VisWaitCursor(ByVal flags As Long) As Boolean

      Try
        ' Any nonzero flag turns the cursor on; the counter rises only if setting it succeeded,
        ' and True is returned.
        If flags <> 0 Then
          ' Turning the cursor on

          If SetWaitCursorForAllForms(True) Then
            waitCursorCounter = waitCursorCounter + 1
          End If
          Return True
        End If
        ' Calls nest: on, on, off leaves the wait cursor up, and the second off clears it. An off
        ' at zero does nothing. Off calls return False.
        If waitCursorCounter > 0 Then
          ' check if we are leaving safely.
          waitCursorCounter = waitCursorCounter - 1
          If waitCursorCounter = 0 Then SetWaitCursorForAllForms(False)
        End If
        Return False
      Catch ex As Exception
        SalSystem.SalTrace.WriteLine("SalManagedForm", "VisWaitCursor", "Exception occurred: " & ex.Message, TraceLevel.Error)
        Return False
      End Try
    End Function

    ' Sets the wait cursor on or off.
    Friend Overloads Shared Function SetWaitCursorForAllForms(ByVal blnOn As Boolean) As Boolean
      ' The effect is application-wide, since SetWaitCursor sets the WPF Mouse override rather
      ' than a per-form cursor.
      Return SetWaitCursor(blnOn)
    End Function


    ' Iterates up the parent window hierarchy until an ISalTopLevelWindow is found,
    ' and casts it to a Form type.
    Friend Overloads Shared Function GetParentForm(ByVal window As ISalWindow) As Form
      Dim frm As ISalTopLevelWindow = Nothing
      Dim win1 As ISalWindow = Nothing
      Dim win2 As ISalWindow = Nothing
      Dim frmGetParentForm As Form = Nothing
      Try
        ' Up to three levels are tried: the window itself, its ParentForm, then that form's
        ' ParentForm. CType throws InvalidCastException for a window that is not top-level, which
        ' moves on to the next level.
        frm = CType(window, ISalTopLevelWindow)
      Catch invalidCast As InvalidCastException
        Try
          win1 = window.ParentForm
          frm = CType(win1, ISalTopLevelWindow)
        Catch invalidCast2 As InvalidCastException
          Try
            win2 = win1.ParentForm
            frm = CType(win2, ISalTopLevelWindow)
          Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalForms", "GetParentForm", "Exception occurred: " & ex.Message, TraceLevel.Error)
          End Try
        End Try

      End Try

      If (frm IsNot Nothing) Then
        ' A ParentForm of Nothing converts to Nothing without throwing, so the result is Nothing
        ' when the chain ends before a top-level window.
        frmGetParentForm = CType(frm, Form)
      End If

      Return frmGetParentForm

    End Function

    ''' <summary>
    ''' Send a message that all the contained objects in windows are created always after all controls are created
    ''' </summary>
    ''' <param name="container">Control container to which the Create Complete Message should be sent to.</param>
    Friend Overloads Shared Function SendCreateCompleteMsgToChildren(ByVal container As IControl, ByVal wParam As Object, ByVal lParam As Object) As Boolean
      ' The walk sends to descendants first, so inner grids and forms complete before the grids
      ' and forms that hold them. Only child grids and SalForms that are not MDI children receive
      ' the message. Toolbars are skipped in the loop. For a form, the toolbar gets the message
      ' after the form's other controls, before its own children.
      Dim nChildCtrlNum As Integer
      Dim childCtrl As IMessageable

      For nChildCtrlNum = 0 To container.Controls.Count - 1
        If Not TypeOf container.Controls(nChildCtrlNum) Is SalToolbar Then

          ' Send to the container's child's children first.
          If container.Controls(nChildCtrlNum).Controls.Count > 0 Then
            SendCreateCompleteMsgToChildren(container.Controls(nChildCtrlNum), wParam, lParam)
          End If

          Try
            If TypeOf container.Controls(nChildCtrlNum) Is SalChildGrid OrElse _
                (TypeOf container.Controls(nChildCtrlNum) Is SalForm AndAlso Not CType(container.Controls(nChildCtrlNum), SalForm).IsMdiChild) Then
              ' Send a create complete message to child grid
              childCtrl = CType(container.Controls(nChildCtrlNum), IMessageable)
              SalWindows.SendMsg(childCtrl, SalWindows.SAM_CreateComplete, wParam, lParam)

            End If
          Catch ex As Exception
            ' One child's failure is traced and the walk goes on to the next child.
            SalSystem.SalTrace.WriteLine("SalForms", "SendCreateCompleteMsgToChildren", "Exception occurred: " & ex.Message, TraceLevel.Error)

          End Try
        End If

      Next

      If TypeOf container Is SalManagedForm AndAlso CType(container, SalManagedForm).m_toolbar IsNot Nothing Then
        ' Send a it to the toolbar too.
        SalWindows.SendMsg(CType(container, SalManagedForm).m_toolbar, SalWindows.SAM_CreateComplete, wParam, lParam)
        SendCreateCompleteMsgToChildren(CType(container, SalManagedForm).m_toolbar, wParam, lParam)
      End If

      Return True

    End Function

    ''' <summary>
    ''' The order is: the form itself, its MDI children, its own controls and then its owned forms.
    ''' The first search that returns a window ends the lookup.
    ''' </summary>
    Protected Function FindWindowByName(ByVal windowName As String) As ISalWindow
      Dim win As ISalWindow = Nothing
      Try

        If Me.Name = windowName Then
          win = Me
          Return win
        End If

        If win Is Nothing Then
          If IsMdiContainer Then
            For Each mdiChildWindow As Form In Me.MdiChildren
              If mdiChildWindow.Name = windowName Then
                win = CType(mdiChildWindow, ISalWindow)
              End If

              ' Each MDI child is also searched with its own FindWindow, and that result decides
              ' whether the loop stops.
              win = CType(mdiChildWindow, ISalParentWindow).FindWindow(windowName)
              If win IsNot Nothing Then Exit For

            Next
          End If
        End If

        ' Are we in an MDI child?  if not, is it one of the sub controls
        ' we need to find.
        If win Is Nothing Then
          Dim ctlControl As IControl
          For Each ctlControl In Me.Controls()
            ' The check sits at the top of the loop, so the walk ends on the pass after a hit
            ' without visiting further controls.
            If win IsNot Nothing Then Exit For
            If ctlControl.Name = windowName Then
              ' We found a control that matches the window name.
              win = CType(ctlControl, ISalWindow)
            ElseIf TypeOf ctlControl Is SalChildGrid Then
              'Recursion for child grids
              win = CType(ctlControl, SalChildGrid).FindWindow(windowName)
            ElseIf ctlControl.Controls.Count > 0 Then
              ' Support other controls that may have child controls.
              win = FindWindowOfContainerControl(windowName, ctlControl)
            End If
          Next
        End If

        If win Is Nothing Then
          For Each frmChildWindow As Form In Me.OwnedForms
            win = CType(frmChildWindow, ISalParentWindow).FindWindow(windowName)
            If win IsNot Nothing Then Exit For
          Next
        End If

      Catch invEx As InvalidCastException
        ' A child that does not implement the expected interface ends the search with a trace, and
        ' whatever was found so far is returned.
        SalSystem.SalTrace.WriteLine("SalManagedForm", "FindWindowByName", "InvalidCastException occurred.", TraceLevel.Error)
      Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalManagedForm", "FindWindowByName", "Exception occurred: " & ex.Message, TraceLevel.Error)
            End Try

        Return win

    End Function

        ''' <summary>
        ''' The walk is depth first: each control is checked by name before its children are
        ''' searched, and the first hit ends every level of the recursion.
        ''' </summary>
        Friend Shared Function FindWindowOfContainerControl(ByVal windowName As String, ByVal container As IControl) As ISalWindow
            Dim win As ISalWindow = Nothing

            Try

                Dim ctlControl As IControl

                For Each ctlControl In container.Controls()

                    If ctlControl.Name = windowName Then
                        ' We found a control that matches the window name.
                        win = CType(ctlControl, ISalWindow)
                        Exit For
                    End If

                    ' Support other controls that may have child controls.
                    If ctlControl.Controls.Count > 0 Then
                        win = FindWindowOfContainerControl(windowName, ctlControl)
                    End If
                    If win IsNot Nothing Then Exit For

                Next

            Catch ex1 As InvalidCastException
                SalSystem.SalTrace.WriteLine("SalManagedForm", "FindWindowOfContainerControl", "Exception occurred: " & ex1.Message, TraceLevel.Error)

            Catch ex2 As Exception
                SalSystem.SalTrace.WriteLine("SalManagedForm", "FindWindowOfContainerControl", "Exception occurred: " & ex2.Message, TraceLevel.Error)
            End Try

            Return win

        End Function


        ''' <summary>
        ''' Buttons are collected by the name of their accelerator key; only one button per key is
        ''' kept, and the first one found wins. A button's own children are not searched, while
        ''' other controls with children are walked recursively.
        ''' </summary>
        Protected Sub PollChildrenForKeyboardAccelerators(ByVal container As IControl)
            Try

                If container IsNot Nothing Then
                    For Each pCtlChild As IControl In container.Controls()
                        If TypeOf pCtlChild Is SalButton Then
                            ' Check if it has a keyboard accelerator
                            If Not DirectCast(pCtlChild, SalButton).KeyboardAccelerator = ShortcutKey.None Then
                                ' Add it to our list of keyboard acelerators
                                If m_colAccelerators Is Nothing Then
                                    m_colAccelerators = New Collection()
                                    ' Key preview is turned on when the first accelerator is
                                    ' found, so forms without accelerators never get it.
                                    Me.KeyPreview = True
                                End If

                                Try

                                    m_colAccelerators.Add(CType(pCtlChild, SalButton), _
                                                          CType(DirectCast(pCtlChild, SalButton).KeyboardAccelerator, ShortcutKey).ToString())
                                Catch ex As ArgumentException
                                    ' There are two that map to F5, F10, or F15
                                    ' We should add the first one and allow the second one
                                    ' because this is the size of each group.
                                End Try
                            End If
                        Else

                            If pCtlChild.Controls.Count > 0 Then
                                PollChildrenForKeyboardAccelerators(pCtlChild)
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalManagedForm", "PollChildrenForKeyboarcAccelerators", "Exception occurred: " & ex.Message, TraceLevel.Error)
            End Try
        End Sub


        Friend Sub CheckKeyboardAccelerator(ByVal key As String)
            Dim btn As SalButton
            If Not m_colAccelerators Is Nothing Then
                ' Only names that start with "F" and are longer than one character are looked up,
                ' such as "F5"; a bare "F" is ignored.
                If (key.StartsWith("F") AndAlso key.Length > 1) Then
                    btn = Nothing
                    Try
                        btn = CType(m_colAccelerators.Item(key), SalButton)
                    Catch ex As ArgumentException
                        ' A missing key makes Collection.Item throw ArgumentException. The key is
                        ' then passed to the MDI frame, but only from a form that has at least one
                        ' accelerator of its own.
                        If MdiParent IsNot Nothing Then
                            If TypeOf MdiParent Is SalManagedForm Then
                                CType(MdiParent, SalManagedForm).CheckKeyboardAccelerator(key)
                            End If
                        End If
                    End Try

                    If Not btn Is Nothing Then
                        ' Simulate a click on the button that contains the control
                        SalWindows.SendMsg(btn, SalWindows.SAM_Click)
                    End If

                End If
            End If
        End Sub

        ' Defines a keyboard accelerator to toggle the focus between 2 windows
        Public Shared Function VisWinLoadAccelerator(ByVal hWndNotify As ISalWindow, _
                                                      ByVal lngMsg As Long, _
                                                      ByVal lngKeyDownState As Long, _
                                                      ByVal lngVirtualKey As Long, _
                                                      ByVal lngValue As Long) As Long
            Dim nextObj As ISalWindow = Nothing
            Dim targetObj As ISalWindow = Nothing
            Dim pForm As ISalTopLevelWindow = Nothing
            Dim retVal As Long


            Try

                ' The id is taken before the target form is resolved, so a failed attempt still
                ' uses up a number.
                m_intAcceleratorID = m_intAcceleratorID + 1
                ' The same three-level climb as GetParentForm. The original hWndNotify is passed
                ' on whichever level succeeds, and 0 is returned if none does.
                pForm = CType(hWndNotify, ISalTopLevelWindow)
                retVal = pForm.VisWinLoadAccelerator(hWndNotify, lngMsg, lngKeyDownState, lngVirtualKey, lngValue, m_intAcceleratorID)

            Catch invCast As InvalidCastException

                Try
                    nextObj = hWndNotify.ParentForm
                    pForm = CType(nextObj, ISalTopLevelWindow)
                    retVal = pForm.VisWinLoadAccelerator(hWndNotify, lngMsg, lngKeyDownState, lngVirtualKey, lngValue, m_intAcceleratorID)

                Catch invCast2 As InvalidCastException
                    Try
                        targetObj = nextObj.ParentForm
                        pForm = CType(targetObj, ISalTopLevelWindow)
                        retVal = pForm.VisWinLoadAccelerator(hWndNotify, lngMsg, lngKeyDownState, lngVirtualKey, lngValue, m_intAcceleratorID)
                    Catch ex As Exception
                        SalSystem.SalTrace.WriteLine("SalForms", "GetParentForm", "Exception occurred: " & ex.Message, TraceLevel.Error)
                    End Try
                End Try

            End Try

            Return retVal

        End Function

        ' Frees a keyboard accelerator
        Public Shared Function VisWinFreeAccelerator(ByVal intAcc As Long) As Boolean

            ' Every registered form is asked in turn, and the first one that reports the id freed
            ' ends the search. Only ArgumentException is caught; an id outside the Integer range
            ' makes CInt throw, and that exception reaches the caller.
            Try
                If Not activeForms Is Nothing Then
                    For Each frm As ISalTopLevelWindow In activeForms
                        If frm.VisWinFreeAccelerator(CInt(intAcc)) Then
                            Return True
                        End If
                    Next
                End If
            Catch  ex As ArgumentException
                SalSystem.SalTrace.WriteLine("SalForms", "VisWinFreeAccelerator", "Exception occurred: " & ex.Message, TraceLevel.Error)
            End Try

            Return False

        End Function


        ''' <summary>
        ''' Takes the first public Show whose parameter count matches and whose parameters from
        ''' index 1 on pass ShowArgsMatch; slot 0, the owner, is not checked. GetMethods returns
        ''' methods in no particular order, so with two fitting overloads either may be picked.
        ''' </summary>
        Private Shared Function FindShowMethod(ByVal form As Form, ByVal params As Object(), ByRef showMethod As System.Reflection.MethodInfo) As Boolean

            Dim i As Integer
            Dim match As Boolean = False
            For Each m As System.Reflection.MethodInfo In form.GetType().GetMethods()
                If m.Name = "Show" Then
                    Dim args As System.Reflection.ParameterInfo() = m.GetParameters()
                    If args.Length = params.Length Then
                        match = True
                        For i = 1 To params.Length - 1
                            If Not ShowArgsMatch(args(i).ParameterType, params(i)) Then
                                match = False
                            End If
                        Next

                        If match Then
                            showMethod = m
                            Exit For
                        Else
                            match = False
                        End If
                    End If
                End If
            Next

            Return match

        End Function

        Private Shared Function ShowArgsMatch(ByVal expectedType As System.Type, ByVal arg As Object) As Boolean
            ' Types match by simple name alone, so the namespace is ignored.
            If expectedType.Name = arg.GetType().Name Then
                Return True
            End If

            ' Any numeric value is accepted for an Int32, Int64 or Decimal parameter, so a Double
            ' argument satisfies an Int32 parameter.
            If IsNumeric(arg) AndAlso _
                (expectedType.Name = "Int32" OrElse expectedType.Name = "Int64" OrElse expectedType.Name = "Decimal") Then

                Return True
            End If

            Return False
        End Function


        ''' <summary>
        ''' Draws each visible child at its own position plus ptOffset, and recursion passes the
        ''' child's point on, so nested offsets add up. Each known control type is drawn with
        ''' ControlPaint primitives and text; the first exception clears bPrintingSucceeded and
        ''' skips the rest of this container.
        ''' </summary>
        Private Shared Sub DrawControls(ByVal ctl As IControl, ByVal ptOffset As Point, ByRef g As Graphics)

            Try

                Dim vc As IControl
                Dim pt As Point
                For Each vc In ctl.Controls()
                    If vc.Visible Then
                        ' Need to get the coordinate origin and then offset it with the parent's origin
                        pt = New Point(CInt(vc.Left), CInt(vc.Top))
                        pt.Offset(ptOffset.X, ptOffset.Y)
                        Dim rect As Rectangle

                        rect = New Rectangle(pt.X, pt.Y, CInt(vc.Width), CInt(vc.Height))

                        If TypeOf vc Is TextBox Then
                            ' SAM_Print is sent before the runtime draws the box, so anything a
                            ' handler draws ends up under the border and fill.
                            SalWindows.SendMsg(vc, SalWindows.SAM_Print, g, Nothing)
                            Dim sal_e As TextBox = DirectCast(vc, TextBox)

                            Forms.ControlPaint.DrawBorder(g, rect, SystemColors.Control, 2, Forms.ButtonBorderStyle.Inset, SystemColors.Control, 2, Forms.ButtonBorderStyle.Inset, SystemColors.Control, 2, Forms.ButtonBorderStyle.Inset, SystemColors.Control, 2, Forms.ButtonBorderStyle.Inset)
                            g.FillRectangle(New SolidBrush(sal_e.BackColor), pt.X + 2, pt.Y + 2, CInt(vc.Width) - 4, CInt(vc.Height) - 4)

                            ' If we are not a multiline, we only write the first line, if it fits. 
                            If Not sal_e.Multiline Then
                                Dim s As [String] = sal_e.Text
                                ' Single-line text loses one character at a time until it is
                                ' narrower than the box; text measuring 120 in a 100-pixel box is
                                ' cut until it measures under 100.
                                While g.MeasureString(s, sal_e.Font).Width >= sal_e.Width
                                    s = Strings.Left(s, s.Length - 1)
                                End While
                                g.DrawString(s, sal_e.Font, New SolidBrush(sal_e.ForeColor), CType(pt.X + 2, Single), pt.Y + sal_e.Height / 2 - g.MeasureString(s, sal_e.Font).Height / 2, New StringFormat())

                            Else
                                Dim lineheight As Integer = CInt(g.MeasureString(sal_e.Text, sal_e.Font).Height + 2)
                                Dim nOK As Integer = 1
                                ' The line count is the smallest n with n times the line height at
                                ' least the box height. With a 50-pixel box and 16-pixel lines,
                                ' 16, 32 and 48 are all under 50, so nOK ends at 4 and the last
                                ' line may be clipped.
                                While nOK * lineheight < sal_e.Height
                                    nOK = nOK + 1
                                End While
                                Dim j As Integer
                                Dim delim As Char() = {" "c}
                                Dim words As [String]() = sal_e.Text.Split(delim)
                                Dim line As Integer = 0
                                Dim sLine As String = [String].Empty
                                Dim strTextLines As [String]()

                                ' Words, split on single spaces, are added to the current line
                                ' while the line plus the next word measures under the box width
                                ' minus 2. Otherwise the line is stored and the word starts a new
                                ' one. The last word always stores the line it ends.
                                For j = 0 To words.Length - 1
                                    'if line alread have a full screen, don't add more
                                    If line > nOK Then
                                        Exit For
                                    End If
                                    ' if adding this word will extend beyond the edit area, let go.
                                    If g.MeasureString(sLine & words(j), sal_e.Font).Width < (sal_e.Width - 2) Then
                                        ' Test if we are at the last word
                                        sLine = sLine & words(j) & " "
                                        If j = words.Length - 1 Then
                                            ReDim Preserve strTextLines(line + 1)
                                            strTextLines(line) = sLine
                                        End If

                                    Else
                                        line = line + 1
                                        ReDim Preserve strTextLines(line)
                                        strTextLines(line - 1) = sLine
                                        sLine = words(j) & " "
                                        If j = words.Length - 1 Then
                                            ReDim Preserve strTextLines(line + 1)
                                            strTextLines(line) = sLine
                                        End If
                                    End If
                                Next

                                If Not strTextLines Is Nothing Then
                                    For j = 0 To nOK - 1
                                        If j = strTextLines.Length Then
                                            Exit For
                                        End If
                                        ' Each stored line is drawn one line height lower than the
                                        ' previous one, and drawing stops at nOK lines or the end
                                        ' of the array.
                                        g.DrawString(strTextLines(j), sal_e.Font, New SolidBrush(sal_e.ForeColor), pt.X + 2, pt.Y + lineheight * j, New StringFormat())
                                    Next
                                End If
                            End If

                        ElseIf TypeOf vc Is Button Then
                            SalWindows.SendMsg(vc, SalWindows.SAM_Print, g, Nothing)

                            Dim sal_pb As Button = DirectCast(vc, Button)
                            Forms.ControlPaint.DrawButton(g, pt.X, pt.Y, CInt(sal_pb.Width), CInt(sal_pb.Height), Forms.ButtonState.Normal)
                            ' The caption is centered on 86 percent of the button's size. For a
                            ' 100-pixel button with 40-pixel text, x is pt.X plus 43 minus 20,
                            ' that is pt.X plus 23.
                            g.DrawString(sal_pb.Text, sal_pb.Font, New SolidBrush(sal_pb.ForeColor), pt.X + sal_pb.Width * 0.86 / 2 - g.MeasureString(sal_pb.Text, sal_pb.Font).Width / 2, pt.Y + sal_pb.Height * 0.86 / 2 - g.MeasureString(sal_pb.Text, sal_pb.Font).Height / 2, _
                                      New StringFormat())

                        ElseIf TypeOf vc Is Label Then
                            Dim sal_l As Label = DirectCast(vc, Label)
                            Dim rf As New RectangleF(rect.X, rect.Y, rect.Width, rect.Height)
                            g.FillRectangle(New SolidBrush(sal_l.BackColor), pt.X, pt.Y, CInt(sal_l.Width), CInt(sal_l.Height))

                            If Not vc.Text = "" Then
                                Dim nLines As Integer = CInt(vc.Height / g.MeasureString(vc.Text, vc.Font).Height)
                                ' The label's text is drawn into its whole rectangle, so it wraps
                                ' and is clipped by the layout rectangle.
                                g.DrawString(sal_l.Text, sal_l.Font, New SolidBrush(sal_l.ForeColor), rf)
                            End If

                        ElseIf TypeOf vc Is GroupBox Then
                            Dim sal_g As GroupBox = DirectCast(vc, GroupBox)
                            rect = New Rectangle(pt.X, pt.Y, CInt(sal_g.Width), CInt(sal_g.Height))
                            Forms.ControlPaint.DrawLockedFrame(g, rect, True)

                            If Not sal_g.Text = String.Empty Then
                                ' Draw the label
                                Dim knockoutheight As Integer = CInt(g.MeasureString(sal_g.Text, sal_g.Font).Height)
                                Dim knockoutwidth As Integer = CInt(g.MeasureString(sal_g.Text, sal_g.Font).Width)
                                ' The back-colored patch starts 10 pixels in and is centered on
                                ' the frame's top edge, so the caption drawn at 11 pixels appears
                                ' to cut the line.
                                g.FillRectangle(New SolidBrush(sal_g.BackColor), pt.X + 10, pt.Y - CInt(knockoutheight / 2), knockoutwidth + 1, knockoutheight)
                                g.DrawString(sal_g.Text, sal_g.Font, New SolidBrush(sal_g.ForeColor), pt.X + 11, pt.Y - 5, _
                                  New StringFormat())
                            End If

                        ElseIf TypeOf vc Is RichTextBox Then
                            SalWindows.SendMsg(vc, SalWindows.SAM_Print, g, Nothing)
                            DrawRTF(CType(vc, RichTextBox), pt, g)

                        ElseIf TypeOf vc Is SalChildGrid Then
                            ' Child grids draw themselves, receiving the form being printed and
                            ' the success flag.
                            CType(vc, SalChildGrid).DrawGrid(pt, g, formToPrint, bPrintingSucceeded)

                        ElseIf TypeOf vc Is SalToolbar Then
                            Dim sal_tb As SalToolbar = DirectCast(vc, SalToolbar)
                            Dim rectTB As New Rectangle(pt.X, pt.Y, CInt(sal_tb.Width), CInt(sal_tb.Height))
                            Forms.ControlPaint.DrawButton(g, rectTB, Forms.ButtonState.Pushed)
                            g.FillRectangle(New SolidBrush(sal_tb.BackColor), pt.X, pt.Y, CInt(sal_tb.Width), CInt(sal_tb.Height))
                            g.DrawRectangle(Pens.Black, pt.X, pt.Y, CInt(sal_tb.Width), CInt(sal_tb.Height))

                        ElseIf TypeOf vc Is RadioButton Then
                            Dim sal_rb As RadioButton = DirectCast(vc, RadioButton)
                            rect = New Rectangle(pt.X, pt.Y, 12, 12)
                            Dim rbstate As Forms.ButtonState
                            If sal_rb.IsChecked Then
                                rbstate = Forms.ButtonState.Checked
                            Else
                                rbstate = Forms.ButtonState.Normal
                            End If
                            ' The 12-pixel circle is centered vertically in the control, and the
                            ' text starts 16 pixels to the right of it.
                            Forms.ControlPaint.DrawRadioButton(g, pt.X, pt.Y + vc.Height / 2 - rect.Height / 2, rect.Width, rect.Height, rbstate)
                            g.DrawString(vc.Text, vc.Font, New SolidBrush(vc.ForeColor), pt.X + 16, CInt(pt.Y + sal_rb.Height / 2 - g.MeasureString(sal_rb.Text, sal_rb.Font).Height / 2))

                        ElseIf TypeOf vc Is CheckBox Then
                            Dim sal_cb As CheckBox = DirectCast(vc, CheckBox)
                            Dim rectCb As Rectangle = New Rectangle(pt.X, pt.Y, 13, 13)
                            Dim cbState As Forms.ButtonState
                            If sal_cb.IsChecked Then
                                cbState = Forms.ButtonState.Checked
                            Else
                                cbState = Forms.ButtonState.Normal
                            End If
                            Forms.ControlPaint.DrawCheckBox(g, rectCb, cbState)
                            ' The 13-pixel box sits at the control's top-left corner, and the text
                            ' starts 17 pixels in at the same top.
                            g.DrawString(sal_cb.Text, sal_cb.Font, New SolidBrush(sal_cb.ForeColor), pt.X + 17, pt.Y)

                        ElseIf TypeOf vc Is ComboBox Then
                            SalWindows.SendMsg(vc, SalWindows.SAM_Print, g, Nothing)

                            ' Draw the rectangle and fill it in.
                            Forms.ControlPaint.DrawBorder(g, rect, SystemColors.Control, 2, Forms.ButtonBorderStyle.Inset, SystemColors.Control, 2, Forms.ButtonBorderStyle.Inset, SystemColors.Control, 2, Forms.ButtonBorderStyle.Inset, SystemColors.Control, 2, Forms.ButtonBorderStyle.Inset)
                            g.FillRectangle(New SolidBrush(vc.BackColor), pt.X + 2, pt.Y + 2, CInt(vc.Width) - 4, CInt(vc.Height) - 4)
                            ' draw text.

                            g.DrawString(vc.Text, vc.Font, New SolidBrush(vc.ForeColor), pt.X + 2, CInt(pt.Y + vc.Height / 2 - g.MeasureString(vc.Text, vc.Font).Height / 2))

                            ' draw a combodropdown
                            Forms.ControlPaint.DrawComboButton(g, pt.X + CInt(vc.Width) - 16 - 2, CInt(pt.Y + vc.Height / 2 - 8), 16, 17, Forms.ButtonState.Normal)

                        ElseIf TypeOf vc Is ListBox Then
                            Dim lstBox As ListBox = DirectCast(vc, ListBox)
                            Forms.ControlPaint.DrawBorder(g, rect, SystemColors.Control, Forms.ButtonBorderStyle.Inset)
                            g.FillRectangle(New SolidBrush(vc.BackColor), pt.X + 2, pt.Y + 2, CInt(vc.Width) - 4, CInt(vc.Height) - 4)
                            ' Item height defaults to 25 pixels for an empty list; otherwise the
                            ' first item's rendered height is used for every item.
                            Dim lbItemHeight As Integer = 25
                            Dim skipCnt As Integer = 0
                            Dim firstItem As System.Windows.Controls.ListBoxItem
                            Dim hasScrollBar As Boolean
                            Dim scrollRect As Rectangle

                            Dim i As Integer

                            'calculate the offset for top most item. hasScrollBar is true if listBox contains a vertical scroll bar
                            If lstBox.Items.Count > 0 Then
                                firstItem = DirectCast(lstBox.Items(0), System.Windows.Controls.ListBoxItem)
                                lbItemHeight = CInt(firstItem.ActualHeight)

                            End If
                            ' A scroll bar is assumed when the items plus 3 pixels exceed the
                            ' height: 5 items of 20 pixels give 103, more than a 90-pixel box.
                            If 3 + lbItemHeight * lstBox.Items.Count > lstBox.Height Then
                                hasScrollBar = True
                            End If


                            If hasScrollBar Then
                                scrollRect = New Rectangle(rect.Right - 18, rect.Top + 2, 16, 16)
                                Forms.ControlPaint.DrawScrollButton(g, scrollRect, Forms.ScrollButton.Up, Forms.ButtonState.Normal)
                                scrollRect = New Rectangle(rect.Right - 18, rect.Bottom - 18, 16, 16)
                                Forms.ControlPaint.DrawScrollButton(g, scrollRect, Forms.ScrollButton.Down, Forms.ButtonState.Normal)
                            End If

                            If lstBox.SelectedIndex >= 0 Then

                                If hasScrollBar Then
                                    ' With a scroll bar, the highlight stops 20 pixels short of
                                    ' the right edge to leave room for the scroll buttons; without
                                    ' one, it stops at the 2-pixel border.
                                    rect = New Rectangle(pt.X + 2, pt.Y + 2 + lbItemHeight * (lstBox.SelectedIndex - skipCnt), CInt(lstBox.Width) - 20, lbItemHeight)
                                Else
                                    rect = New Rectangle(pt.X + 2, pt.Y + 2 + lbItemHeight * (lstBox.SelectedIndex - skipCnt), CInt(lstBox.Width) - 4, lbItemHeight)

                                End If
                                g.FillRectangle(New SolidBrush(SystemColors.Highlight), rect)
                            End If
                            For i = skipCnt To lstBox.Items.Count - 1
                                ' Items are drawn from the first one while they fit: in a 90-pixel
                                ' box with 20-pixel items, items 0 to 3 fit (83 pixels) and the
                                ' fifth (103) stops the loop.
                                If 3 + lbItemHeight * (i - skipCnt + 1) > lstBox.Height Then
                                    Exit For
                                End If
                                If i = lstBox.SelectedIndex Then
                                    ' Items are read as VisRecord for their text; the selected one
                                    ' is drawn in the highlight text color.
                                    g.DrawString(DirectCast(lstBox.Items(i), VisRecord).Text, lstBox.Font, New SolidBrush(SystemColors.HighlightText), pt.X + 2, pt.Y + 2 + lbItemHeight * (i - skipCnt))
                                Else
                                    g.DrawString(DirectCast(lstBox.Items(i), VisRecord).Text, lstBox.Font, New SolidBrush(lstBox.ForeColor), pt.X + 2, pt.Y + 2 + lbItemHeight * (i - skipCnt))
                                End If
                            Next
                        End If
                    End If

                    ' Children are drawn after their parent, so they appear on top of it, starting
                    ' from the parent's printed position.
                    If vc.Visible AndAlso vc.Controls.Count > 0 Then
                        DrawControls(vc, pt, g)
                    End If
                Next

            Catch ex As Exception
                bPrintingSucceeded = False
                SalSystem.SalTrace.WriteLine("SalManagedForm", "DrawControls", ex.Message, TraceLevel.Error)
            End Try

        End Sub


        Private Shared Sub DrawRTF(ByVal rtc As RichTextBox, ByVal p As Point, ByRef g As Graphics)
        End Sub

        Private Shared Sub DrawGrid(ByVal grid As SalChildGrid, ByVal p As Point, ByRef g As Graphics)
        End Sub

        Private Shared Function HundredthInchToTwips(ByVal n As Integer) As Integer
            ' There are 1440 twips to an inch, so one hundredth of an inch is 14.4 twips: 850
            ' becomes 12240.
            Return Convert.ToInt32(n * 14.4)
        End Function

        Protected Sub InvokeInitializeComponent()
            Try
                ' The method is found on the runtime type, public or not. Exceptions thrown inside
                ' it arrive wrapped in TargetInvocationException and are unwrapped for
                ' HandleFatalException; any other exception reaches the caller.
                Me.GetType().GetMethod("InitializeComponent", _
                                System.Reflection.BindingFlags.Instance Or _
                                System.Reflection.BindingFlags.Public Or _
                                System.Reflection.BindingFlags.NonPublic).Invoke(Me, Nothing)

            Catch e As System.Reflection.TargetInvocationException
                'this exception is thrown when handling a load error
                Me.HandleFatalException(e.InnerException)
            End Try

        End Sub

        ''' <summary>
        ''' The error is shown to the user and its stack trace is written to the trace log; nothing
        ''' is rethrown, so the caller carries on after the alert.
        ''' </summary>
        Private Sub HandleFatalException(ByVal exc As Exception)
            Wpf.Emulation.Utils.Alert(exc.Message, "Fatal Error")
            SalSystem.SalTrace.WriteLine("SalForm", "HandleFatalException", exc.StackTrace, TraceLevel.Error)
        End Sub

        ''' <summary>
        ''' CreateWindowFromStrEx passes the caller's parameters here when it embeds a form; derived
        ''' forms override this to read them.
        ''' </summary>
        Protected Overridable Sub SetWindowParameters(ByVal winParams As Object())
            'This is intentionally empty
        End Sub

        ''' <summary>
        ''' Character positions that mark the start and end of a range, used inside
        ''' STRUCT_FORMATRANGE.
        ''' </summary>
        Public Structure STRUCT_CHARRANGE
            Public cpMin As Integer
            Public cpMax As Integer
        End Structure

        ''' <summary>
        ''' Fields are laid out in declaration order, as VB structures are sequential by default:
        ''' the two device context handles, the target and page rectangles, and then the character
        ''' range.
        ''' </summary>
        Public Structure STRUCT_FORMATRANGE
            Public hdc As IntPtr
            Public hdcTarget As IntPtr
            Public rc As STRUCT_RECT
            Public rcPage As STRUCT_RECT
            Public chrg As STRUCT_CHARRANGE
        End Structure

        ''' <summary>
        ''' Four integer edges in left, top, right, bottom order, the layout that the rectangles in
        ''' STRUCT_FORMATRANGE use.
        ''' </summary>
        Public Structure STRUCT_RECT
            Public left As Integer
            Public top As Integer
            Public right As Integer
            Public bottom As Integer
        End Structure

    End Class

End Namespace
