Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.SalSystem


Namespace Windows
	Public Class SalTimer
		Inherits Elmerio.TD.Runtime.Wpf.Emulation.Timer

		''' <summary>
		''' Shared by all windows. It stays Nothing until the first timer is set and goes back to
		''' Nothing when the last timer is killed.
		''' </summary>
		Private Shared m_TimerArray As System.Collections.ArrayList

		Private nTimerId As Long
		Private mySalWindow As ISalWindow
		' Keep track of the window that set this timer (nec. for our multithreading solution)
		Public Const MAX_INTERVAL As Long = 65535 ' Maximum time interval is 65535 msec


		Private Sub New(ByVal Id As Long, ByVal hWnd As ISalWindow)
			nTimerId = Id
			mySalWindow = hWnd
		End Sub

		Public ReadOnly Property TimerID() As Long
			Get
				Return nTimerId
			End Get
		End Property

		''' <summary>
		''' A timer is identified by its id together with the window reference, so two windows can
		''' use the same id independently. Any exception is traced and the function returns False.
		''' </summary>
		Public Shared Function TimerSet(ByVal hWnd As ISalWindow, ByVal timerId As Long, ByVal milliSecToElapse As Long) As Boolean
			Dim fSuccess As Boolean = False
			Dim CurrentTimer As SalTimer

			Try
				' A zero or negative interval fires OnTick once, synchronously, and registers
				' nothing, so a later TimerKill for that id returns False.
				If milliSecToElapse <= 0 Then
					' support for zero duration timer..just call the function
					hWnd.OnTick(New SalTimer(timerId, hWnd), New EventArgs())
					Return True
				End If

				If m_TimerArray Is Nothing Then
					m_TimerArray = New System.Collections.ArrayList()
				End If

				' If the timer already exists, reset it and change the interval
				For Each CurrentTimer In m_TimerArray
					If CurrentTimer.nTimerId = timerId AndAlso hWnd Is CurrentTimer.mySalWindow Then
						' update the interval
						CurrentTimer.Stop()
						CurrentTimer.Interval = CInt(Math.Min(milliSecToElapse, MAX_INTERVAL))
						CurrentTimer.Start()
						fSuccess = True
					End If
				Next CurrentTimer

				If Not fSuccess Then
					' If the timer doesn't exist, create it
					CurrentTimer = New SalTimer(timerId, hWnd)
					AddHandler CurrentTimer.Tick, AddressOf hWnd.OnTick 'assign event handler

					' A new timer's interval is capped at MAX_INTERVAL: 70000 ms gives 65535 ms.
					CurrentTimer.Interval = CInt(Math.Min(milliSecToElapse, MAX_INTERVAL))
					CurrentTimer.Enabled = True
					m_TimerArray.Add(CurrentTimer)
					fSuccess = True
				End If

				Return fSuccess
			Catch e As Exception
				SalTrace.WriteLine("SalTimer", "TimerSet", e.Message, System.Diagnostics.TraceLevel.Error)
				Return False
			End Try
		End Function

		Public Shared Function TimerKill(ByVal hWnd As ISalWindow, ByVal timerId As Long) As Boolean
			Dim fSuccess As Boolean = False
			Dim CurrentTimer As SalTimer

			If m_TimerArray Is Nothing Then
				Return fSuccess
			End If

			Try
				For Each CurrentTimer In m_TimerArray
					If CurrentTimer.TimerID = timerId AndAlso hWnd Is CurrentTimer.mySalWindow Then
						RemoveHandler CurrentTimer.Tick, AddressOf hWnd.OnTick 'Detach the timer-handler
						CurrentTimer.Enabled = False
						CurrentTimer.Dispose()
						' The Exit For below is required, because continuing an ArrayList
						' enumeration after Remove throws InvalidOperationException.
						m_TimerArray.Remove(CurrentTimer)

						If m_TimerArray.Count = 0 Then
							m_TimerArray = Nothing
						End If

						fSuccess = True
						Exit For
					End If
				Next CurrentTimer

				Return fSuccess
			Catch e As Exception
				SalTrace.WriteLine("SalTimer", "TimerKill", e.Message, System.Diagnostics.TraceLevel.Error)
				Return False
			End Try
		End Function


	End Class
End Namespace
