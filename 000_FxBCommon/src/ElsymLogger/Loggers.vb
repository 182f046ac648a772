Imports System.IO
Imports System.Threading

Namespace ElsymLogger

    ''' <summary>
    ''' How important a log entry is. Members that stand on one line are spellings of one value.
    ''' </summary>
    Public Enum LogLevel
        Info
        Normal
        NOTICE
        HIGH
        ERR
        [Error] = ERR
        Critical
        VeryImportantForUsers
    End Enum

    ''' <summary>
    ''' Appends entries to a log file (the program passes a path in its data folder). Writes from
    ''' several threads are serialized; Dispose closes the file.
    ''' </summary>
    Public Class GenericLogger
        Implements IDisposable

        Private ReadOnly _lock As New Object
        Private _writer As StreamWriter

        Public Sub New(logFilePath As String)
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(logFilePath)))
            _writer = New StreamWriter(logFilePath, True) With {.AutoFlush = True}
        End Sub

        ''' <summary>
        ''' Writes one line: UTC time, level, text. Entries after Dispose are dropped.
        ''' </summary>
        Protected Sub Write(level As LogLevel, text As String)
            SyncLock _lock
                If _writer Is Nothing Then Return
                _writer.WriteLine("{0:yyyy-MM-dd HH:mm:ss.fff} {1} {2}", Date.UtcNow, level, text)
            End SyncLock
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            SyncLock _lock
                If _writer IsNot Nothing Then _writer.Dispose()
                _writer = Nothing
            End SyncLock
        End Sub

    End Class

    ''' <summary>
    ''' The logger the libraries write to: each entry carries the id of the thread that wrote it.
    ''' </summary>
    Public Class ThreadLogger
        Inherits GenericLogger

        Public Sub New(logFilePath As String)
            MyBase.New(logFilePath)
        End Sub

        ''' <summary>
        ''' Logs what the caller is doing; notify marks an entry meant for the user.
        ''' </summary>
        Public Sub SetState(message As String, level As LogLevel, notify As Boolean)
            Write(level, String.Format("[{0}]{1} {2}", Thread.CurrentThread.ManagedThreadId, If(notify, " (notify)", ""), message))
        End Sub

        Public Sub WriteExceptionEntry(message As String, ex As Exception, level As LogLevel)
            Write(level, String.Format("[{0}] {1}: {2}", Thread.CurrentThread.ManagedThreadId, message, ex))
        End Sub

    End Class

    ''' <summary>
    ''' Times the steps of a job: Mark(tag) books the time since the previous mark (or since
    ''' creation) under the tag; AllTagStats lists each tag's total and count.
    ''' </summary>
    Public Class Benchmarker

        Private ReadOnly _watch As Stopwatch = Stopwatch.StartNew()
        Private _last As TimeSpan = TimeSpan.Zero
        Private ReadOnly _tags As New List(Of String)
        Private ReadOnly _totals As New Dictionary(Of String, TimeSpan)
        Private ReadOnly _counts As New Dictionary(Of String, Integer)

        Public Sub Mark(tag As String)
            Dim now As TimeSpan = _watch.Elapsed
            If Not _totals.ContainsKey(tag) Then
                _tags.Add(tag)
                _totals(tag) = TimeSpan.Zero
                _counts(tag) = 0
            End If
            _totals(tag) += now - _last
            _counts(tag) += 1
            _last = now
        End Sub

        ''' <summary>
        ''' For example "ClearCache 0.4ms/2, RemoveLocal 1.2ms/1".
        ''' </summary>
        Public Function AllTagStats() As String
            Return String.Join(", ", _tags.Select(Function(t) String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1:0.0}ms/{2}", t, _totals(t).TotalMilliseconds, _counts(t))))
        End Function

    End Class

End Namespace
