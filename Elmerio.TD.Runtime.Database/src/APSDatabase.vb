' Tracks database connections for reuse and carries SQL error details to message handlers.
' PreviousConnection records an earlier connection's database, user, connect string and provider.
' SalConnectionCollection holds open SalConnection objects and finds a reusable one by key.
' SqlErrorMsgEventArgs pairs a SQL handle with an error number and position when a message is
' raised.
Option Explicit On
Option Infer Off

Imports System
Imports System.Data
Imports System.Data.Common

''' <summary>
''' Container for previous created database connection information
''' </summary>
Friend Structure PreviousConnection
    Public myDatabase As String
    Public myUser As String
    Public myConnectString As String
    Public myProvider As ProviderType

    Public Sub New(ByVal newDatabase As String, ByVal newUser As String, ByVal newConnectString As String, ByVal newProvider As ProviderType)
        ' Database and user are stored upper-cased and trimmed, so " db " and "DB" give the same
        ' value, while the connect string is kept exactly as passed.
        myDatabase = newDatabase.ToUpper().Trim()
        myUser = newUser.ToUpper().Trim()
        myConnectString = newConnectString
        myProvider = newProvider
    End Sub
End Structure

''' <summary>
''' Perform maintenance of the list of open connections
''' </summary>
''' <remarks>Uses the internal list of the System.Collections.CollectionBase;
''' each entry is a SalConnection object
''' </remarks>
Friend Class SalConnectionCollection
    Inherits CollectionBase


    Public Sub Add(ByVal aConnection As SalConnection)
        List.Add(aConnection)
    End Sub

    Default Public ReadOnly Property Item(ByVal strKey As String) As SalConnection
        Get
            ' Returns the first match in list order, or Nothing. Session-handle connections match
            ' only on their exact ConnectionKey. Others qualify only with no data reader and not
            ' reserved, matching case-insensitively on Database, User, Password and currentSqlUDL
            ' joined, so "Sales", "ann", "pw", "u1" matches key "SALESANNPWU1".
            For Each oConn As SalConnection In List
                If oConn.IsSessionHandle Then
                    If oConn.ConnectionKey = strKey Then Return oConn
                Else
                    If Not (oConn.HasDataReader) AndAlso Not oConn.Reserved Then
                        If String.Compare(oConn.Database & oConn.User & oConn.Password & oConn.currentSqlUDL, strKey, True) = 0 Then
                            Return oConn
                        End If
                    End If
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Closes the connection if it is open and removes it from the list
    ''' </summary>
    Public Sub Remove(ByVal aConnection As SalConnection)
        If List.Contains(aConnection) Then
            If aConnection.Connection.State = ConnectionState.Open Then
                ' A failure while closing is swallowed so the entry is still removed, and a
                ' connection not in the list is left alone.
                Try
                    aConnection.Connection.Close()
                Catch
                    ' ignore!

                End Try
            End If
            List.Remove(aConnection)
        End If
    End Sub

End Class

''' <summary>
'''  SqlErrorMsgEventArgs extends WindowsMsgEventArgs by
'''  adding information specific to sql commands.
''' </summary>
<Serializable()> _
Public Class SqlErrorMsgEventArgs
    Inherits Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs

    Private m_DBHandle As SqlHandle
    Private m_ErrorNum As Long
    Private m_ErrorPos As Long

    Public Sub New(ByVal myMessage As Integer, ByVal objDBHandle As SqlHandle, ByVal myErrorNum As Long, ByVal myErrorPos As Long)
        ' The base value packs error number and position through VisNumberMakeLong, and both are
        ' also kept separately for the properties below.
        MyBase.New(myMessage, objDBHandle, Elmerio.TD.Runtime.SalSystem.SalNumber.VisNumberMakeLong(myErrorNum, myErrorPos))
        m_DBHandle = objDBHandle
        m_ErrorNum = myErrorNum
        m_ErrorPos = myErrorPos
    End Sub

    Public ReadOnly Property ErrorNum() As Long
        Get
            Return m_ErrorNum
        End Get
    End Property

    Public ReadOnly Property ErrorPos() As Long
        Get
            Return m_ErrorPos
        End Get
    End Property

    Public ReadOnly Property ErrorSqlHandle() As SqlHandle
        Get
            Return m_DBHandle
        End Get
    End Property

End Class
