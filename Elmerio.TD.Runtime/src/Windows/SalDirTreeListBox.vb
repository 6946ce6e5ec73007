' A tree-view control that lists a directory's subfolders as folder nodes, loading one level at a
' time. The constructor loads two folder bitmaps into the image list, and the constants index
' them. Populate2 replaces the tree with a root node and its direct subfolders. Double-clicking a
' childless node loads that folder's subfolders beneath it and records their short names in sDirs.
' Populate2 must run first, because the double-click handler only expands nodes that already
' exist.
Option Strict Off
Option Explicit On 

Imports System.IO

Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports System.Drawing

Namespace Windows

    Public Class SalDirTreeListBox
        Inherits SalTreeView

#Region "Constant Definitions"

        ''' <summary>
        ''' Image list constants
        ''' </summary>
        Private Const CLOSED_FOLDER_BMP As Integer = 0
        ''' <summary>
        ''' These indices follow the order of the ImageList.Add calls in the constructor: fdr.bmp is
        ''' at 0 and fdrcur.bmp at 1. Each node shows image 1 while selected.
        ''' </summary>
        Private Const OPEN_FOLDER_BMP As Integer = 1

#End Region


#Region "Member Variables"


        Private m_AverageFontWidth As Integer

        Private m_hItem As Long
        Private m_nIndex As Long
        Private m_nItemFlags As Long
        Private m_nLoadCount As Long
        ''' <summary>
        ''' m_nNumItems is written by Populate2 and the double-click handler as well as by its
        ''' property, so it holds the child count of the node most recently loaded or
        ''' double-clicked.
        ''' </summary>
        Private m_nNumItems As Long


#End Region

#Region "Constructors"

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            MyBase.New()

            Dim myBM As Bitmap
            ImageList = New Collections.ObjectModel.ObservableCollection(Of Object)
            ' The bitmap comes from a manifest resource found through RootNamespaceType's
            ' namespace. MakeTransparent with no argument treats the colour of the lower-left
            ' pixel as transparent.
            myBM = New Bitmap(GetType(RootNamespaceType), "fdr.bmp")
            myBM.MakeTransparent()
            ImageList.Add(myBM)
            myBM = New Bitmap(GetType(RootNamespaceType), "fdrcur.bmp")
            myBM.MakeTransparent()
            ImageList.Add(myBM)

        End Sub

#End Region

#Region "Methods"


#Region "Shadowed Properties"

        'these item properties may be shadowed from the SalDirTreeListBox version since
        'the property needed for most of these is not available in TreeNode object

        Public Property hItem() As Long
            Get
                Return m_hItem
            End Get
            Set(ByVal Value As Long)
                m_hItem = Value
            End Set
        End Property

        Public Property nNumItems() As Long
            Get
                Return m_nNumItems
            End Get
            Set(ByVal Value As Long)
                m_nNumItems = Value
            End Set
        End Property

        Public Property nLoadCount() As Long
            Get
                Return m_nLoadCount
            End Get
            Set(ByVal Value As Long)
                m_nLoadCount = Value
            End Set
        End Property

        Public Property nItemFlags() As Long
            Get
                Return m_nItemFlags
            End Get
            Set(ByVal Value As Long)
                m_nItemFlags = Value
            End Set
        End Property

        Public Property nIndex() As Long
            Get
                ' With nothing selected this returns -1, whatever value the double-click handler
                ' last stored.
                If Not SelectedNode Is Nothing Then
                    Return m_nIndex
                Else
                    Return -1
                End If
            End Get
            Set(ByVal Value As Long)
                m_nIndex = Value
            End Set
        End Property

        ''' <summary>
        ''' The setter discards the value, so the tree always reports itself as unsorted.
        ''' </summary>
        Public Property SalSorted() As Boolean
            Get
                Return False
            End Get
            Set(ByVal Value As Boolean)
                'Do nothing
            End Set
        End Property

        ''' <summary>
        ''' Assignments are ignored, so the control always reports single selection.
        ''' </summary>
        Public Property MultipleSelection() As Boolean
            Get
                Return False
            End Get
            Set(ByVal Value As Boolean)
                'Do nothing
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Populate directory tree listbox 
        ''' </summary>
        ''' <param name="strDirectory"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Populate2(ByVal strDirectory As String) As Boolean

            Dim DirInfo1 As System.IO.DirectoryInfo
            Dim DirInfo2 As System.IO.DirectoryInfo
            Dim myDirs() As System.IO.DirectoryInfo
            Dim rootNode As TreeNode
            Dim SubNodes As TreeNode

            Try

                ' An empty or malformed path makes the DirectoryInfo constructor throw. The Catch
                ' below traces the error and returns False.
                DirInfo1 = New System.IO.DirectoryInfo(strDirectory)

                If DirInfo1.Exists Then
                    ' The old tree is cleared only once the new directory is known to exist. A
                    ' missing directory therefore leaves the previous contents showing.
                    Items.Clear()

                    ' Each node's Name holds a full path, which GetSelectedDir and the
                    ' double-click handler read back. The root also shows the full path as its
                    ' text, while each child shows only its short name.
                    rootNode = New TreeNode(DirInfo1.FullName, DirInfo1.FullName)
                    Items.Add(rootNode)
                    rootNode.ImageIndex = CLOSED_FOLDER_BMP
                    rootNode.SelectedImageIndex = OPEN_FOLDER_BMP

                    ' Only one level is read here. Deeper levels are added later by the
                    ' double-click handler.
                    myDirs = DirInfo1.GetDirectories()


                    For Each DirInfo2 In myDirs
                        SubNodes = New TreeNode(DirInfo2.FullName, DirInfo2.Name)
                        rootNode.Items.Add(SubNodes)
                        SubNodes.ImageIndex = CLOSED_FOLDER_BMP
                        SubNodes.SelectedImageIndex = OPEN_FOLDER_BMP

                    Next

                    rootNode.Expand()
                    ' For a directory with three subfolders this stores 3.
                    m_nNumItems = rootNode.Items.Count
                    Populate2 = True
                Else
                    Populate2 = False
                End If
            Catch e As Exception
                SalTrace.WriteLine("SalDirTreeListBox", "Populate", e.Message, Diagnostics.TraceLevel.Error)
                Populate2 = False
            End Try
        End Function

#Region "Wrapper Methods"

        Public Function GetSelectedDir() As String
            If Not SelectedNode Is Nothing Then
                ' A node named C:\Data\Logs yields "C:\DATA\LOGS\". With no selection the result
                ' is an empty string.
                Return SelectedNode.Name.ToUpper() + "\"
            End If
            Return String.Empty
        End Function

        Friend Sub SalDirTreeListBox_DoubleClicked()
            Dim firstNode As TreeNode
            Dim DirInfo1 As System.IO.DirectoryInfo
            Dim Index As Integer
            Dim myDirs() As DirectoryInfo
            Dim dir As DirectoryInfo
            Dim SubNodes As TreeNode
            
            Try
                If Not SelectedNode Is Nothing Then
                    firstNode = SelectedNode
                    m_nIndex = FindNodeIdx(firstNode)
                    m_nNumItems = firstNode.Items.Count

                    ' sDirs is emptied on every double-click. For a node that was already loaded
                    ' it stays empty, because the loop below does not run.
                    sDirs.Clear()
                    ' Only childless nodes are loaded, so double-clicking again adds no duplicate
                    ' children. A folder with no subfolders is rescanned on every double-click.
                    If m_nNumItems = 0 Then
                        DirInfo1 = New System.IO.DirectoryInfo(firstNode.Name)
                        If DirInfo1.Exists Then
                            myDirs = DirInfo1.GetDirectories
                            Index = 0
                            For Each dir In myDirs
                                SubNodes = New TreeNode(dir.FullName, dir.Name)
                                firstNode.Items.Add(SubNodes)
                                SubNodes.ImageIndex = CLOSED_FOLDER_BMP
                                SubNodes.SelectedImageIndex = OPEN_FOLDER_BMP

                                ' sDirs receives short names at indices 0, 1, 2 and so on, in the
                                ' same order as the child nodes just added.
                                Me.sDirs(Index) = dir.Name
                                Index += 1
                            Next
                            firstNode.Expand()

                        End If
                    End If
                End If

            Catch e As Exception
                ' Failures such as denied folder access are traced and swallowed. Any children
                ' added before the failure stay in the tree, and their names stay in sDirs.
                SalTrace.WriteLine("SalDirTreeListBox", "DoubleClicked", e.Message, Diagnostics.TraceLevel.Error)
            End Try
        End Sub
#End Region

#End Region

#Region "Public Member variables"

        '------------------------------------------------------------------------------

        ''' <summary>
        ''' Array (by path) containing the list of subdirectories of the current directory
        ''' </summary>
        ''' <remarks></remarks>
        Public sDirs As SalArray(Of String) = New SalArray(Of String)

        ''' <summary>
        ''' Array containing the flags for a directory. These flags include the hidden,
        ''' Archive, System, Etc. flags. These flags must be Bit Exposed
        ''' </summary>
        ''' <remarks></remarks>
        Public nFlags As SalNumericArray(Of Long) = New SalNumericArray(Of Long)

        ''' <summary>
        ''' Array that contains the value associated with a directory. This array
        ''' exists so that applications can associate a value with each directory.
        ''' Typically, applications find this useful in describing the current directory
        ''' whereas SAL's list boxes use the hItem event parameter.
        ''' </summary>
        ''' <remarks></remarks>
        Public nValues As SalNumericArray(Of Long) = New SalNumericArray(Of Long)

        '------------------------------------------------------------------------------

#End Region

    End Class

End Namespace
