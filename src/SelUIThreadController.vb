' Runs an ISelThreadExecutable either on a new thread or directly on the caller's thread. It
' remembers the last started thread so DisposeAll can abort it.
Option Strict On
Option Explicit On 

Imports System.Threading

Friend Class SelUIThreadController
  Private Shared pDummy As New Dummy
  Private Shared pThread As Thread

  Public Sub New()
  End Sub

  ''' <summary>
  ''' With iUseThread True the call returns right after starting the thread; with False it returns
  ''' only after Execute has finished.
  ''' </summary>
  Friend Shared Sub ExecuteInSeparateThread(ByVal iExecuteClass As ISelThreadExecutable, Optional ByVal iUseThread As Boolean = True)
    If iUseThread Then
      ExecuteWithThread(iExecuteClass)
    Else
      ExecuteWithOutThread(iExecuteClass)
    End If
  End Sub

  Private Shared Sub ExecuteWithThread(ByVal iExecuteClass As ISelThreadExecutable)
    Try
      ' The shared lock serializes thread creation and start, so pThread is replaced by one caller
      ' at a time. Any exception here is dropped, and the lock is still released.
      Monitor.Enter(pDummy)
      pThread = New Thread(AddressOf iExecuteClass.Execute)
      pThread.Name = "SelectorThread"
      pThread.Start()
    Catch ex As Exception
    Finally
      Monitor.Exit(pDummy)
    End Try
  End Sub

  Private Shared Sub ExecuteWithOutThread(ByVal iExecuteClass As ISelThreadExecutable)
    iExecuteClass.Execute()
  End Sub

  ''' <summary>
  ''' Only the thread held in pThread, the most recently started one, is aborted, and the field is
  ''' cleared even if Abort throws.
  ''' </summary>
  Friend Shared Sub DisposeAll()
    If Not pThread Is Nothing Then
      Try
        pThread.Abort()
      Catch ex As Exception
      Finally
        pThread = Nothing
      End Try
    End If
  End Sub

  Public Class Dummy
    Private pDummy As String = "Dummy"
  End Class
End Class
