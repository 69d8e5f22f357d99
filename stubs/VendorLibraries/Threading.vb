' Stand-in for the maker's ThreadManager (RenleTro.Threading, NorthernApex.Threading): one
' implementation, a worker thread that runs ThreadMain until its exit event is set.
Imports System.Threading

Namespace RenleTro.Threading
  Public MustInherit Class ThreadManager
    Protected ReadOnly mExitThreadEvent As New ManualResetEvent(False)
    Private mThread As Thread

    Public MustOverride ReadOnly Property Name As String

    Protected MustOverride Sub ThreadMain()

    ''' <summary>Set when the thread is asked to stop.</summary>
    Protected ReadOnly Property ShutdownRequest As WaitHandle
      Get
        Return mExitThreadEvent
      End Get
    End Property

    Public Sub Start()
      mExitThreadEvent.Reset()
      mThread = New Thread(AddressOf ThreadMain) With {.Name = Name, .IsBackground = True}
      mThread.Start()
    End Sub

    ''' <summary>
    ''' Asks every manager to stop, then waits up to TimeoutMS for each; a thread still running
    ''' after that is aborted. Nothing entries are skipped.
    ''' </summary>
    Public Shared Sub StopThreads(TimeoutMS As Integer, Managers() As ThreadManager)
      For Each manager As ThreadManager In Managers
        If manager IsNot Nothing Then manager.mExitThreadEvent.Set()
      Next
      For Each manager As ThreadManager In Managers
        If manager IsNot Nothing AndAlso manager.mThread IsNot Nothing AndAlso manager.mThread IsNot Thread.CurrentThread Then
          If Not manager.mThread.Join(TimeoutMS) Then manager.mThread.Abort()
        End If
      Next
    End Sub
  End Class
End Namespace

Namespace NorthernApex.Threading
  Public MustInherit Class ThreadManager
    Inherits RenleTro.Threading.ThreadManager
  End Class
End Namespace

Namespace NorthernApex.Utility
  ''' <summary>Declared by SystemManager for its event queue, which nothing fills yet.</summary>
  Public Class BlockingQueue(Of T)
  End Class
End Namespace
