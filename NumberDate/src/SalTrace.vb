Option Explicit On
Option Infer On

Imports System.IO

''' <summary>
''' The runtime's trace. WriteLine always goes to System.Diagnostics.Trace, under the event log
''' name between SalStartTrace() and SalEndTrace; between SalStartTrace(output, fileName,
''' clear) and SalEndTrace it also goes to the trace file.
''' </summary>
Public NotInheritable Class SalTrace

    Private Shared ReadOnly m_Lock As New Object()
    Private Shared m_Writer As TextWriter
    Private Shared m_UseEventLog As Boolean
    Private Shared m_EventLogName As String = "SAL Application"
    Private Shared m_ContinueOnEvent As Boolean = True

    Private Sub New()
    End Sub

    ''' <summary>
    ''' False makes a SQL error end the application after it is reported.
    ''' </summary>
    Public Shared Property ContinueOnEvent() As Boolean
        Get
            Return m_ContinueOnEvent
        End Get
        Set(ByVal value As Boolean)
            m_ContinueOnEvent = value
        End Set
    End Property

    Public Shared Sub WriteLine(ByVal className As String, ByVal functionName As String, ByVal message As String)
        WriteLine(className, functionName, message, TraceLevel.Info)
    End Sub

    Public Shared Sub WriteLine(ByVal className As String, ByVal functionName As String, ByVal message As String, ByVal level As TraceLevel)
        Dim line As String = String.Format("{0:yyyy-MM-dd HH:mm:ss.fff} {1} {2}.{3}: {4}", DateTime.Now, level, className, functionName, message)
        SyncLock m_Lock
            If m_UseEventLog Then
                Trace.WriteLine(line, m_EventLogName)
            Else
                Trace.WriteLine(line)
            End If
            If m_Writer IsNot Nothing Then
                m_Writer.WriteLine(line)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Starts the trace under the event log name.
    ''' </summary>
    Public Shared Sub SalStartTrace()
        SyncLock m_Lock
            m_UseEventLog = True
        End SyncLock
    End Sub

    ''' <summary>
    ''' Starts the trace into a file: an empty name means SalTrace.log in the temp folder, and
    ''' fileName then returns it. clear empties the file first, else lines are added at its end.
    ''' The file is the only output, whatever output asks for.
    ''' </summary>
    Public Shared Sub SalStartTrace(ByVal output As Long, ByRef fileName As String, ByVal clear As Boolean)
        If String.IsNullOrEmpty(fileName) Then
            fileName = Path.Combine(Path.GetTempPath(), "SalTrace.log")
        End If
        SyncLock m_Lock
            If m_Writer IsNot Nothing Then
                m_Writer.Dispose()
            End If
            m_Writer = TextWriter.Synchronized(New StreamWriter(fileName, Not clear) With {.AutoFlush = True})
        End SyncLock
    End Sub

    ''' <summary>
    ''' Ends both the file and the event log trace.
    ''' </summary>
    Public Shared Sub SalEndTrace()
        SyncLock m_Lock
            If m_Writer IsNot Nothing Then
                m_Writer.Dispose()
                m_Writer = Nothing
            End If
            m_UseEventLog = False
        End SyncLock
    End Sub

    Public Shared Sub SalEventLogSetName(ByVal name As String)
        SyncLock m_Lock
            m_EventLogName = name
        End SyncLock
    End Sub

End Class
