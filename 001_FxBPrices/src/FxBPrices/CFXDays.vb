' Keeps an in-memory calendar of CFXDay entries keyed by currency and date, loaded from a
' password-protected zip archive whose entry named mEntryName holds a DataContract-serialized
' CFXDaysCollection. LoadCalendar reads the file from the storage folder when it exists there,
' otherwise from the assembly folder, swaps in the new collection, rebuilds a currency-then-date
' index and raises DaysReloaded. After a successful load, FileSystemWatchers on the chosen folder
' call LoadCalendar again when the file changes, is created or is renamed. Reads and writes of the
' collection and the index take mLock, and Add and Remove update both structures together.
Imports System.IO
Imports System.Runtime.Serialization

Namespace FxBPrices
    Public Class CFXDays
        Implements IDisposable

        ''' <summary>
        ''' The serialized file must use these element names (Days, e, k, d) or ReadObject in
        ''' LoadCalendar fails and the load is treated as empty.
        ''' </summary>
        <CollectionDataContract(Name:="Days", ItemName:="e", KeyName:="k", ValueName:="d")> _
        Public Class CFXDaysCollection
            Inherits Dictionary(Of String, CFXDay)
        End Class
        ''' <summary>
        ''' Inner level of the index: one entry per calendar date, with the time part removed by
        ''' AddToIndex.
        ''' </summary>
        Private Class DayRateByDate
            Inherits Dictionary(Of DateTime, CFXDay)
        End Class
        ''' <summary>
        ''' Outer level of the index, keyed by the upper-cased currency, so lookups ignore the
        ''' currency's case.
        ''' </summary>
        Private Class DayRatesByCurrency
            Inherits Dictionary(Of String, DayRateByDate)
        End Class


        ''' <summary>
        ''' Primary store keyed by MakeKey; the Storage property returns this same instance.
        ''' </summary>
        Private mDays As New CFXDaysCollection
        ''' <summary>
        ''' Secondary index rebuilt on every load, and kept in step by Add and Remove, so FXDay can
        ''' look up by currency and date without building keys.
        ''' </summary>
        Private mDaysByCurrency As New DayRatesByCurrency
        ''' <summary>
        ''' Guards mDays, mDaysByCurrency and the watcher fields; SyncLock is re-entrant, so
        ''' AddToIndex can lock again when called from Add.
        ''' </summary>
        Private mLock As New Object
        Private mAppWatcher As FileSystemWatcher
        Private mStorageWatcher As FileSystemWatcher
        Private ReadOnly mFileName As String = "FXCMD.fx"
        Private ReadOnly mPassword As String = "Zpx2$l6*!r4i34"
        Private ReadOnly mEntryName As String = "F01-C9-FCMD_FILE.dat"
        Private mAppPath As String = ""
        Private mStoragePath As String = ""

        ''' <summary>
        ''' UTC time of the last successful file load; it stays at the default DateTime until one
        ''' succeeds.
        ''' </summary>
        Private mDateLoaded As DateTime
        Public Event DaysReloaded()

        Public Sub New()
            Me.New(False)
        End Sub

        Public Sub New(ByVal RunFromJalrania As Boolean)
            Me.New(RunFromJalrania, "")
        End Sub

        Public Sub New(ByVal RunFromJalrania As Boolean, ByVal StoragePath As String)
            If StoragePath IsNot Nothing Then
                mStoragePath = StoragePath
            End If
            Dim myFile As Uri
            ' An empty storage path becomes the directory separator alone.
            If Right(mStoragePath, 1) <> Path.DirectorySeparatorChar Then mStoragePath += Path.DirectorySeparatorChar
            ' mAppPath is the assembly's folder plus the directory separator.
            myFile = New Uri(Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase)
            mAppPath = Path.GetDirectoryName(myFile.LocalPath) + Path.DirectorySeparatorChar
            ' Only this path loads at construction, and it throws when no days are found;
            ' otherwise the collection stays empty and no watcher exists until LoadCalendar
            ' succeeds.
            If RunFromJalrania Then
                LoadCalendar(True)
            End If
        End Sub

        Public ReadOnly Property DateDaysLoaded() As DateTime

            Get
                Return Me.mDateLoaded
            End Get

        End Property


        ''' <summary>
        ''' With bThrow False, as the watcher handlers pass it, a missing, unreadable or empty file
        ''' leaves the current days untouched.
        ''' </summary>
        Private Sub LoadCalendar(ByVal bThrow As Boolean)
            Dim filePath As String
            Dim loadedDays As CFXDaysCollection = Nothing
            Dim loadedFromStorage As Boolean = False

            Try
                ' The constructor always ends the storage path with the directory separator, so
                ' an empty path becomes one character; Len > 1 rules that case out and falls back
                ' to the application folder.
                If Len(Me.mStoragePath) > 1 AndAlso File.Exists(Me.mStoragePath & Me.mFileName) Then
                    filePath = Me.mStoragePath + Me.mFileName
                    loadedFromStorage = True
                Else
                    filePath = Me.mAppPath + Me.mFileName
                End If
                ' Any failure opening the file or the archive is swallowed by the outer Catch,
                ' leaving loadedDays Nothing.
                Using input As FileStream = File.OpenRead(filePath)
                    Using zip As New ICSharpCode.SharpZipLib.Zip.ZipFile(input)
                        zip.Password = Me.mPassword
                        For Each entry As ICSharpCode.SharpZipLib.Zip.ZipEntry In zip
                            ' If several entries had this name, each is deserialized and the last
                            ' one read wins.
                            If entry.Name = Me.mEntryName Then
                                Dim buffer(4095) As Byte
                                Using entryStream As System.IO.Stream = zip.GetInputStream(entry)
                                    Using memStream As New MemoryStream
                                        ICSharpCode.SharpZipLib.Core.StreamUtils.Copy(entryStream, memStream, buffer)
                                        memStream.Position = 0
                                        Dim al As New ArrayList
                                        ' The known-types array built from the empty ArrayList is
                                        ' empty, so only the types declared by CFXDaysCollection
                                        ' itself can be deserialized.
                                        Dim serializer As New DataContractSerializer(GetType(CFXDaysCollection), al.ToArray(GetType(Type)))
                                        Try
                                            loadedDays = CType(serializer.ReadObject(memStream), CFXDaysCollection)
                                        Catch ex As Exception
                                            loadedDays = Nothing
                                        End Try
                                    End Using
                                End Using
                            End If
                        Next
                    End Using
                End Using
            Catch ex As Exception
            End Try
            ' A collection with zero days counts as a failed load, just like a null one.
            If loadedDays IsNot Nothing AndAlso loadedDays.Count <> 0 Then
                SyncLock (mLock)
                    ' SetFileWatch only installs a watcher if the folder exists.
                    If mStorageWatcher Is Nothing AndAlso Not String.IsNullOrEmpty(mStoragePath) Then
                        SetFileWatch(mStorageWatcher, mStoragePath, mFileName)
                    End If
                    ' Whichever folder supplied the file is the one watched: a load from storage
                    ' drops the app-folder watcher, and a load from the app folder installs one if
                    ' absent.
                    If loadedFromStorage Then
                        RemoveFileWatcher(Me.mAppWatcher)
                        Me.mAppWatcher = Nothing
                    ElseIf mAppWatcher Is Nothing Then
                        SetFileWatch(mAppWatcher, mAppPath, mFileName)
                    End If
                End SyncLock

                ' The collection and index are replaced together under the lock, so FXDay never
                ' sees a new collection with an old index.
                SyncLock (mLock)
                    Me.mDays = loadedDays
                    Me.mDateLoaded = Date.UtcNow
                    Me.mDaysByCurrency = New DayRatesByCurrency
                    For Each day As CFXDay In mDays.Values
                        ' Every loaded day is marked Stored, the same as days added through Add.
                        day.Stored = True
                        AddToIndex(day)
                    Next
                End SyncLock
                ' Raised outside the lock; when triggered by a watcher this runs on the watcher's
                ' event thread, not the caller's.
                RaiseEvent DaysReloaded()
            ElseIf bThrow Then
                Throw New Exception("There are no Days in this file!")
            End If
        End Sub

        ''' <summary>
        ''' A later day with the same currency and date replaces the earlier one in the index rather
        ''' than throwing.
        ''' </summary>
        Private Sub AddToIndex(ByVal day As CFXDay)
            SyncLock (mLock)
                If (mDaysByCurrency Is Nothing) Then
                    mDaysByCurrency = New DayRatesByCurrency
                End If
                Dim byDate As DayRateByDate = Nothing
                If (Not mDaysByCurrency.TryGetValue(day.Currency.ToUpper, byDate)) Then
                    byDate = New DayRateByDate
                    mDaysByCurrency.Add(day.Currency.ToUpper, byDate)
                End If
                byDate(day.Day.Date) = day
            End SyncLock
        End Sub

        ''' <summary>
        ''' ByRef lets the caller's field receive the new watcher; any previous watcher in that
        ''' field is detached and disposed first.
        ''' </summary>
        Private Sub SetFileWatch(ByRef watcher As FileSystemWatcher, ByVal folder As String, ByVal filter As String)
            If Directory.Exists(folder) Then
                RemoveFileWatcher(watcher)
                watcher = New FileSystemWatcher
                watcher.Path = folder
                watcher.Filter = filter
                watcher.NotifyFilter = NotifyFilters.FileName Or NotifyFilters.Size Or NotifyFilters.LastWrite Or NotifyFilters.CreationTime Or NotifyFilters.Security
                AddHandler watcher.Changed, AddressOf OnFileChanged
                AddHandler watcher.Created, AddressOf OnFileCreated
                AddHandler watcher.Deleted, AddressOf OnFileDeleted
                AddHandler watcher.Disposed, AddressOf OnWatcherDisposed
                AddHandler watcher.Error, AddressOf OnWatcherError
                AddHandler watcher.Renamed, AddressOf OnFileRenamed
                watcher.EnableRaisingEvents = True
            End If
        End Sub

        ''' <summary>
        ''' Takes the watcher ByVal, so the caller must clear its own field afterwards.
        ''' </summary>
        Private Sub RemoveFileWatcher(ByVal watcher As FileSystemWatcher)
            If watcher IsNot Nothing Then
                watcher.EnableRaisingEvents = False
                RemoveHandler watcher.Changed, AddressOf OnFileChanged
                RemoveHandler watcher.Created, AddressOf OnFileCreated
                RemoveHandler watcher.Deleted, AddressOf OnFileDeleted
                RemoveHandler watcher.Disposed, AddressOf OnWatcherDisposed
                RemoveHandler watcher.Error, AddressOf OnWatcherError
                RemoveHandler watcher.Renamed, AddressOf OnFileRenamed
                watcher.Dispose()
            End If
        End Sub


        ''' <summary>
        ''' The version is kept as a pseudo-day on 1900-01-01 whose currency field is "yyyy.MM.dd"
        ''' and whose third constructor argument carries the version text, so it is saved with the
        ''' other days.
        ''' </summary>
        Public Property Version() As Version
            Get
                Dim versionDay As CFXDay = Nothing, result As New Version
                Dim key As String = MakeKey(New DateTime(1900, 1, 1), "yyyy.MM.dd")
                SyncLock (Me.mLock)
                    If (Me.mDays.TryGetValue(key, versionDay)) Then
                        ' New Version(String) throws if the stored text is not a valid version;
                        ' when the entry is absent the result is 0.0.
                        result = New Version(versionDay.HolidayName)
                    End If
                End SyncLock
                Return result
            End Get
            Set(ByVal value As Version)
                Add(New CFXDay(New DateTime(1900, 1, 1), "yyyy.MM.dd", value.ToString, False))
            End Set
        End Property

        Public ReadOnly Property Storage() As CFXDaysCollection

            Get
                SyncLock (mLock)
                    Return Me.mDays
                End SyncLock
            End Get

        End Property

        ''' <summary>
        ''' Never returns Nothing: an unknown currency or date yields a new unstored CFXDay built
        ''' with an empty third argument, which is not added to either collection.
        ''' </summary>
        Default Public ReadOnly Property FXDay(ByVal queryDate As DateTime, ByVal Currency As String) As CFXDay
            Get
                Dim result As CFXDay = Nothing
                SyncLock (mLock)
                    Dim byDate As DayRateByDate = Nothing
                    Dim found As Boolean = False
                    ' Currency must not be Nothing, since ToUpper is called on it; queryDate is
                    ' compared by date only.
                    If (Me.mDaysByCurrency.TryGetValue(Currency.ToUpper, byDate)) Then
                        If (found = False) Then
                            found = byDate.TryGetValue(queryDate.Date, result)
                        End If
                    End If
                    If (found = False) Then
                        result = New CFXDay(queryDate, Currency, "", False)
                    End If
                End SyncLock
                Return result
            End Get
        End Property

        Public Sub NotifyDaysUpdated()
            RaiseEvent DaysReloaded()
        End Sub

        ''' <summary>
        ''' Replaces any existing entry with the same key in both mDays and the index, so adding a
        ''' day twice keeps one entry.
        ''' </summary>
        Public Sub Add(ByVal newDay As CFXDay)
            SyncLock (mLock)
                ' The stored value is a new CFXDay built from newDay, not newDay itself.
                Dim storedDay As New CFXDay(newDay)
                storedDay.Stored = True
                AddToIndex(storedDay)
                Me.mDays.Item(Me.MakeKey(newDay.Day, newDay.Currency)) = storedDay
            End SyncLock
        End Sub

        ''' <summary>
        ''' Missing entries are ignored, since neither Dictionary.Remove nor the ContainsKey check
        ''' throws.
        ''' </summary>
        Public Sub Remove(ByVal Day As DateTime, ByVal Currency As String)
            SyncLock (mLock)
                Me.mDays.Remove(Me.MakeKey(Day, Currency))
                Dim byDate As DayRateByDate = Nothing
                If (Me.mDaysByCurrency.TryGetValue(Currency.ToUpper, byDate)) Then
                    If (byDate.ContainsKey(Day.Date)) Then
                        byDate.Remove(Day.Date)
                    End If
                End If

            End SyncLock
        End Sub

        ''' <summary>
        ''' Builds currency, year, two-digit month and two-digit day, so "eur" on 1900-01-01 gives
        ''' "EUR19000101"; the time of day is ignored.
        ''' </summary>
        Private Function MakeKey(ByVal Day As DateTime, ByVal Currency As String) As String
            Return Currency.ToUpper & Day.Year & Day.Month.ToString("00") & Day.Day.ToString("00")
        End Function

#Region "!Integrity"
        ''' <summary>
        ''' Change, create and rename events reload without throwing, so a partly written file just
        ''' leaves the previous days in place.
        ''' </summary>
        Private Sub OnFileChanged(ByVal source As Object, ByVal e As System.IO.FileSystemEventArgs)
            LoadCalendar(False)
        End Sub
        Private Sub OnFileCreated(ByVal source As Object, ByVal e As System.IO.FileSystemEventArgs)
            LoadCalendar(False)
        End Sub
        ''' <summary>
        ''' A deletion keeps the days already in memory.
        ''' </summary>
        Private Sub OnFileDeleted(ByVal source As Object, ByVal e As System.IO.FileSystemEventArgs)
        End Sub
        Private Sub OnWatcherDisposed(ByVal source As Object, ByVal e As System.EventArgs)
        End Sub
        Private Sub OnWatcherError(ByVal source As Object, ByVal e As System.IO.ErrorEventArgs)
        End Sub
        Private Sub OnFileRenamed(ByVal source As Object, ByVal e As System.IO.RenamedEventArgs)
            LoadCalendar(False)
        End Sub
        ''' <summary>
        ''' Set once Dispose has run, so a second call skips detaching the watchers.
        ''' </summary>
        Private disposedValue As Boolean = False ' To detect redundant calls
        ' IDisposable
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If
                ' Watchers are detached whether or not disposing is True; the fields still
                ' reference the disposed watchers afterwards.
                RemoveFileWatcher(Me.mStorageWatcher)
                RemoveFileWatcher(Me.mAppWatcher)
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Passes True and suppresses finalization; the class declares no finalizer of its own.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#End Region

    End Class


End Namespace
