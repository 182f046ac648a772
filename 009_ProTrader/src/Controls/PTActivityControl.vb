' Shows a network activity indicator by cycling frames from an ImageList on a background STA
' thread. Callers report traffic through TrafficStarts and TrafficEnds, which time each traffic
' kind in a private PTInterval accumulator. On each refresh tick the thread asks the accumulator
' which kind dominated since the last tick, steps through that kind's frame range, posts the frame
' to the UI thread and resets the totals. The frame indexes should be set before StartAnimation,
' because the thread reads the ranges once when it starts.
Namespace Controls
Partial Public Class PTActivityControl

#Region " Private Types "

    ''' <summary>
    ''' Keeps a start time and an accumulated tick total for each traffic kind. Reset clears only
    ''' the totals, so a span still open across a reset is counted in full when it ends: a download
    ''' started at 0 ms, reset at 500 ms and ended at 700 ms adds 700 ms.
    ''' </summary>
    Private Class PTInterval

        Private mTimeNone As Long
        Private mTimeDownloading As Long
        Private mTimeUploading As Long
        Private mTimeUploadingDownloading As Long

        Private mStartedNone As Date
        Private mStartedDown As Date
        Private mStartedUp As Date
        Private mStartedUpDown As Date

        ''' <summary>
        ''' A second Started for the same kind overwrites the earlier start time.
        ''' </summary>
        Public Sub Started(ByVal traffic As Base.PTInternet.PTTraffic)
            Select Case traffic
                Case Base.PTInternet.PTTraffic.none
                    mStartedNone = Now

                Case Base.PTInternet.PTTraffic.downloading
                    mStartedDown = Now

                Case Base.PTInternet.PTTraffic.uploading
                    mStartedUp = Now

                Case Base.PTInternet.PTTraffic.uploadingDownloading
                    mStartedUpDown = Now

            End Select

        End Sub
        Public Sub Ended(ByVal traffic As Base.PTInternet.PTTraffic)

            Dim time As Date = Now
            Select Case traffic
                Case Base.PTInternet.PTTraffic.none
                    ' Elapsed time is counted in Date ticks of 100 ns each.
                    mTimeNone += (time.Ticks - mStartedNone.Ticks)

                Case Base.PTInternet.PTTraffic.downloading
                    mTimeDownloading += (time.Ticks - mStartedDown.Ticks)

                Case Base.PTInternet.PTTraffic.uploading
                    mTimeUploading += (time.Ticks - mStartedUp.Ticks)

                Case Base.PTInternet.PTTraffic.uploadingDownloading
                    mTimeUploadingDownloading += (time.Ticks - mStartedUpDown.Ticks)
            End Select

        End Sub
        Public Sub Reset()

            mTimeNone = 0
            mTimeDownloading = 0
            mTimeUploading = 0
            mTimeUploadingDownloading = 0

        End Sub

        ''' <summary>
        ''' Any combined upload/download time wins outright. Otherwise downloading must strictly
        ''' exceed uploading, so a 300 ms tie goes to uploading. The time spent with no traffic is
        ''' never consulted.
        ''' </summary>
        Public Function GetMostActive() As Base.PTInternet.PTTraffic

            If mTimeUploadingDownloading > 0 Then Return Base.PTInternet.PTTraffic.uploadingDownloading
            If mTimeDownloading = 0 And mTimeUploading = 0 Then Return Base.PTInternet.PTTraffic.none
            If mTimeDownloading > mTimeUploading Then Return Base.PTInternet.PTTraffic.downloading
            Return Base.PTInternet.PTTraffic.uploading

        End Function
    End Class

#End Region

#Region " Initialization "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        InitializeActivityControl()
    End Sub

#End Region

#Region " Private members "

    ''' <summary>
    ''' Indexes into the image list; each First/Last pair is an inclusive frame range.
    ''' </summary>
    Private mIndexNone As Integer
    Private mIndexDownloadFirst As Integer
    Private mIndexDownloadLast As Integer
    Private mIndexUploadFirst As Integer
    Private mIndexUploadLast As Integer
    Private mIndexUploadDownloadFirst As Integer
    Private mIndexUploadDownloadLast As Integer
    ''' <summary>
    ''' Milliseconds between ticks; a value of zero or less is replaced with 500 when the thread
    ''' starts.
    ''' </summary>
    Private mRefreshRate As Integer
    Private mTrafficType As Base.PTInternet.PTTraffic
    Private mThread As System.Threading.Thread
    ''' <summary>
    ''' Kept so StartAnimation can build a fresh thread over the same method.
    ''' </summary>
    Private mThreadMethod As System.Threading.ThreadStart
    ''' <summary>
    ''' Loop flag read by the worker thread once per tick.
    ''' </summary>
    Private mRunning As Boolean
    Private mImageList As New ImageList
    Private mCurrentIndex As Integer
    Private mInterval As New PTInterval
    ''' <summary>
    ''' ValidateIndex reports problems only when this is set.
    ''' </summary>
    Private mMsgBox As EvtaTro.ProTrader.Model.Interfaces.IMessageBox
#End Region

#Region " Public Properties "

    Public Property indexNone() As Integer
        Get
            Return mIndexNone
        End Get
        Set(ByVal Value As Integer)
            mIndexNone = Value
        End Set
    End Property
    Public Property indexDonwloadFirst() As Integer
        Get
            Return mIndexDownloadFirst
        End Get
        Set(ByVal Value As Integer)
            mIndexDownloadFirst = Value
        End Set
    End Property
    Public Property indexDonwloadLast() As Integer
        Get
            Return mIndexDownloadLast
        End Get
        Set(ByVal Value As Integer)
            mIndexDownloadLast = Value
        End Set
    End Property
    Public Property indexUploadFirst() As Integer
        Get
            Return mIndexUploadFirst
        End Get
        Set(ByVal Value As Integer)
            mIndexUploadFirst = Value
        End Set
    End Property
    Public Property indexUploadLast() As Integer
        Get
            Return mIndexUploadLast
        End Get
        Set(ByVal Value As Integer)
            mIndexUploadLast = Value
        End Set
    End Property
    Public Property indexUploaDownloadFirst() As Integer
        Get
            Return mIndexUploadDownloadFirst
        End Get
        Set(ByVal Value As Integer)
            mIndexUploadDownloadFirst = Value
        End Set
    End Property
    Public Property indexUploadDonwloadLast() As Integer
        Get
            Return mIndexUploadDownloadLast
        End Get
        Set(ByVal Value As Integer)
            mIndexUploadDownloadLast = Value
        End Set
    End Property
    Public Property refreshRate() As Integer
        Get
            Return mRefreshRate
        End Get
        Set(ByVal Value As Integer)
            mRefreshRate = Value
        End Set
    End Property

#End Region

#Region " Public Methods "

    Public Sub StartAnimation()
        mRunning = True
        ' The thread is first created in the constructor. A Thread can be started only once, so a
        ' thread that has already run is replaced by a new one.
        If (mThread.ThreadState And System.Threading.ThreadState.Unstarted) = 0 Then
            mThread = New System.Threading.Thread(mThreadMethod)
            mThread.SetApartmentState(System.Threading.ApartmentState.STA)
            mThread.Name = "ProTrader.ActivityIndicator"
        End If
        mThread.Start()
    End Sub
    ''' <summary>
    ''' Clears the loop flag and aborts the worker. The aborted thread is no longer Unstarted, so
    ''' the next StartAnimation builds a new one.
    ''' </summary>
    Public Sub StopAnimation()
        mRunning = False
        mThread.Abort()
    End Sub
    Public Sub SetImages(ByRef images As ImageList)
        mImageList = images
    End Sub

    ''' <summary>
    ''' The worker reads mTrafficType only once, at thread start, to seed its previous-kind value;
    ''' the frame choice comes from the accumulator.
    ''' </summary>
    Public Sub TrafficStarts(ByVal traffic As Base.PTInternet.PTTraffic)
        mTrafficType = traffic
        mInterval.Started(traffic)
    End Sub
    Public Sub TrafficEnds(ByVal traffic As Base.PTInternet.PTTraffic)
        mTrafficType = Base.PTInternet.PTTraffic.none
        mInterval.Ended(traffic)
    End Sub

#End Region

#Region " Private Methods "

    Private Sub InitializeActivityControl()

        ' Creates the first worker thread, which StartAnimation reuses while it is still
        ' unstarted.
        mThreadMethod = New System.Threading.ThreadStart(AddressOf ActivityThreadMethod)
        mThread = New System.Threading.Thread(mThreadMethod)

        mThread.SetApartmentState(System.Threading.ApartmentState.STA)
        mThread.Name = "ProTrader.ActivityIndicator"

        Text = ""
        BackgroundImage = Nothing
        mInterval.Reset()

    End Sub
    ''' <summary>
    ''' Runs on the UI thread, called directly or posted through BeginInvoke by the worker.
    ''' </summary>
    Private Sub ShowFrame(ByVal frame As System.Drawing.Image)
        BackgroundImage = Nothing
        BackgroundImage = frame
    End Sub
    ''' <summary>
    ''' Only reports indexes that are negative or past the image count. The thread keeps running,
    ''' and a bad index then fails when the image is fetched.
    ''' </summary>
    Private Sub ValidateIndex(ByVal index As Integer, ByVal name As String)

        If index < 0 AndAlso mMsgBox IsNot Nothing Then
            mMsgBox.DebugMsg(Nothing, "PTActivityControl: index '" & name & "' is not defined")
        End If
        If index >= mImageList.Images.Count AndAlso mMsgBox IsNot Nothing Then
            mMsgBox.DebugMsg(Nothing, "PTActivityControl: invalid value '" & index & "' for " & name)
        End If

    End Sub
    Private Sub ActivityThreadMethod()

        Dim currentIndex As Integer = -1
        Dim last As Integer
        Dim first As Integer
        Dim count As Integer
        Dim lastIndex As Integer
        Dim i As Base.PTInternet.PTTraffic
        Dim iMostTraffic As Base.PTInternet.PTTraffic

        ' These compute frame counts, not indexes: count for downloading, first for uploading and
        ' last for combined traffic. For example, downloadFirst 1 and downloadLast 4 give count 4.
        count = (mIndexDownloadLast - mIndexDownloadFirst) + 1
        first = indexUploadLast - mIndexUploadFirst + 1
        last = indexUploadDonwloadLast - mIndexUploadDownloadFirst + 1

        ValidateIndex(mIndexNone, "none")
        ValidateIndex(mIndexDownloadFirst, "downloadFirst")
        ValidateIndex(mIndexDownloadLast, "downloadLast")
        ValidateIndex(mIndexUploadFirst, "uploadFirst")
        ValidateIndex(mIndexUploadLast, "uploadLast")
        ValidateIndex(mIndexUploadDownloadFirst, "uploadDownloadFirst")
        ValidateIndex(mIndexUploadDownloadLast, "uploadDownloadLast")

        lastIndex = -1
        iMostTraffic = mTrafficType : i = mTrafficType
        If mRefreshRate <= 0 Then mRefreshRate = 500

        While mRunning

            ' The decision covers only the time since the Reset at the end of the previous tick.
            iMostTraffic = mInterval.GetMostActive()

            ' A change of traffic kind restarts the frame cycle. After the increment, the first
            ' frame shown is First+1: with download frames 1 to 4 the sequence is 2, 3, 4, then
            ' lastIndex 4 wraps to 0, giving frame 1.
            If i <> iMostTraffic Then
                lastIndex = 0
            End If
            lastIndex += 1

            Select Case iMostTraffic
                Case Base.PTInternet.PTTraffic.none
                    mCurrentIndex = mIndexNone

                Case Base.PTInternet.PTTraffic.downloading
                    If lastIndex >= count Then
                        lastIndex = 0
                    End If
                    mCurrentIndex = mIndexDownloadFirst + lastIndex

                Case Base.PTInternet.PTTraffic.uploadingDownloading
                    If lastIndex >= last Then
                        lastIndex = 0
                    End If
                    mCurrentIndex = mIndexUploadDownloadFirst + lastIndex

                Case Else
                    If lastIndex >= first Then
                        lastIndex = 0
                    End If
                    mCurrentIndex = mIndexUploadFirst + lastIndex

            End Select

            ' The frame is redrawn only when the index changes, so a steady no-traffic state posts
            ' nothing.
            If currentIndex <> mCurrentIndex Then

                If InvokeRequired Then
                    ' BeginInvoke posts the frame to the UI thread without blocking the worker.
                    BeginInvoke(New Action(Of System.Drawing.Image)(AddressOf ShowFrame), mImageList.Images(mCurrentIndex))
                Else
                    ShowFrame(mImageList.Images(mCurrentIndex))
                End If

            End If

            i = iMostTraffic : currentIndex = mCurrentIndex
            ' Clears the totals so the next tick judges a fresh period.
            mInterval.Reset()

            System.Threading.Thread.Sleep(mRefreshRate)

        End While

    End Sub

#End Region

End Class
End Namespace
