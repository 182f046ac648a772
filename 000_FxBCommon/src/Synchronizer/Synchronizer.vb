Imports System.Threading

Namespace Synchronizer

    Public Enum SecurityOptions
        None
    End Enum

    Public Enum CompressionOptions
        None
    End Enum

    ''' <summary>
    ''' A client of a remoting server (see FxBRemotingClient).
    ''' </summary>
    Public Interface IRemotingClient
        Inherits IDisposable
        ''' <summary>
        ''' Connects to the first of the urls that answers; throws when none does.
        ''' </summary>
        Sub Connect(urls As List(Of Uri), timeoutMilliseconds As Integer, security As SecurityOptions, compression As CompressionOptions, sessionId As String)
    End Interface

    ''' <summary>
    ''' Runs work items on the thread pool. Items queued as sequential with the same name and
    ''' description run one after another in the order queued; the others run as the pool takes
    ''' them. A failing item is reported to Trace and does not stop the items after it. After
    ''' Dispose, waiting and new items are dropped.
    ''' </summary>
    Public Class FxBThreadPoolSchedulerCollection
        Implements IDisposable

        Private ReadOnly _queues As New Dictionary(Of String, Queue(Of KeyValuePair(Of WaitCallback, Object)))
        Private _disposed As Boolean

        ''' <summary>
        ''' The factory the caller hands in is not needed to run the items and is not kept.
        ''' </summary>
        Public Sub New(factory As Object)
        End Sub

        Public Sub QueueUserWorkItem(name As String, description As String, callback As WaitCallback, state As Object, sequential As Boolean)
            If Not sequential Then
                If Not _disposed Then ThreadPool.QueueUserWorkItem(Sub() Run(name, callback, state))
                Return
            End If
            Dim key As String = name & vbNullChar & description
            SyncLock _queues
                If _disposed Then Return
                Dim queue As Queue(Of KeyValuePair(Of WaitCallback, Object)) = Nothing
                If _queues.TryGetValue(key, queue) Then
                    queue.Enqueue(New KeyValuePair(Of WaitCallback, Object)(callback, state))
                    Return
                End If
                queue = New Queue(Of KeyValuePair(Of WaitCallback, Object))
                queue.Enqueue(New KeyValuePair(Of WaitCallback, Object)(callback, state))
                _queues(key) = queue
            End SyncLock
            ThreadPool.QueueUserWorkItem(Sub() Drain(name, key))
        End Sub

        ''' <summary>
        ''' Runs the items of one sequential queue; the queue is removed once empty, so the next
        ''' item queued starts a new drain.
        ''' </summary>
        Private Sub Drain(name As String, key As String)
            Do
                Dim item As KeyValuePair(Of WaitCallback, Object)
                SyncLock _queues
                    Dim queue As Queue(Of KeyValuePair(Of WaitCallback, Object)) = Nothing
                    If Not _queues.TryGetValue(key, queue) Then Return
                    If queue.Count = 0 OrElse _disposed Then
                        _queues.Remove(key)
                        Return
                    End If
                    item = queue.Dequeue()
                End SyncLock
                Run(name, item.Key, item.Value)
            Loop
        End Sub

        Private Shared Sub Run(name As String, callback As WaitCallback, state As Object)
            Try
                callback(state)
            Catch ex As Exception
                Trace.WriteLine(name & ": " & ex.ToString())
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            SyncLock _queues
                _disposed = True
                _queues.Clear()
            End SyncLock
        End Sub

    End Class

End Namespace
