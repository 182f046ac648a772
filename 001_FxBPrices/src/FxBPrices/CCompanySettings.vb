' Puts the ICompanySettings interface over a prices exporter that holds a date-keyed collection of
' price settings. Callers can look settings up by expiry date, by month or by tenor, and can read
' or write SAM data values. Counting, enumerating, clearing and removing all lock the collection's
' SyncRoot. When an expiry lookup finds no stored entry, it builds a new settings object by
' cloning a stored one through its XML. Tenor lookups turn a tenor into an expiry date with the
' calendar taken from the company prices and then defer to that expiry lookup, while SAM values
' come from the company prices' manageable values where available and otherwise from the exporter.
Option Strict On
Imports FxBPricesExport
Imports FxBPricesInterfaces
Imports System.Xml

Namespace FxBPrices

Partial Public Class CCompanySettings
    Implements ICompanySettings, IDisposable

    Private mCompanyPrices As ICompanyPrices '  CompanyPricesPtr
    Private Calendar As IFXCalendar
    ''' <summary>
    ''' Owns the settings collection, the SAM data and the settings version, and the interface
    ''' properties and lookups read and write through it.
    ''' </summary>
    Private mSettingsData As PricesExporter
    ''' <summary>
    ''' Cached object handed out by getSettings, kept only while its exporter's version matches this
    ''' one's.
    ''' </summary>
    Private ChildSettings As CCompanySettings
    Private mSymbol As ISymbol

    ''' <summary>
    ''' Company prices may be Nothing, which leaves Calendar Nothing as well. When no exporter is
    ''' passed in, a new one is created over the company prices.
    ''' </summary>
    Friend Sub New(ByRef CompanyPrices As ICompanyPrices, ByRef CompanySetting As PricesExporter)
        mCompanyPrices = CompanyPrices
        If Not CompanyPrices Is Nothing Then Calendar = CompanyPrices.Calendar
        If CompanySetting Is Nothing Then
            mSettingsData = New PricesExporter(mCompanyPrices)
        Else
            mSettingsData = CompanySetting
        End If
    End Sub

    ''' <summary>
    ''' Example: if the cached child was built when the version was 3 and this exporter now reports
    ''' 4, the child is dropped and rebuilt from this instance; otherwise each call returns the same
    ''' object.
    ''' </summary>
    Friend Function getSettings() As ICompanySettings
        If Not ChildSettings Is Nothing AndAlso ChildSettings.mSettingsData.SettingsVersion <> mSettingsData.SettingsVersion Then
            ChildSettings = Nothing
        End If
        If ChildSettings Is Nothing Then
            ChildSettings = New CCompanySettings(Me)
        End If
        Return ChildSettings
    End Function

    ''' <summary>
    ''' Takes the symbol from the company prices when there are any, and falls back to the local
    ''' field only when there are none.
    ''' </summary>
    Private ReadOnly Property Symbol() As ISymbol
        Get
            If Not mCompanyPrices Is Nothing Then Return mCompanyPrices.Symbol
            Return mSymbol
        End Get
    End Property

    Friend Function SettingsVersion() As Integer
        Return mSettingsData.SettingsVersion
    End Function

    Friend ReadOnly Property SettingsData() As PricesExporter
        Get
            Return mSettingsData
        End Get
    End Property

    ' ICompanySettings

#Region " ICompanySettings Interface Implementation "

    ''' <summary>
    ''' These interface properties pass straight through to exporter fields whose names differ from
    ''' the interface's names.
    ''' </summary>
    Private Property iCompanyID() As Short Implements ICompanySettings.CompanyID
        Get
            Return mSettingsData._formatCode
        End Get
        Set(ByVal Value As Short)
            mSettingsData._formatCode = Value
        End Set
    End Property

    Private Property iSelectedForExportImport() As Boolean Implements ICompanySettings.OnlyExportSettingsGIDs
        Get
            Return mSettingsData._onlyExportGids
        End Get
        Set(ByVal Value As Boolean)
            mSettingsData._onlyExportGids = Value
        End Set
    End Property

    Private ReadOnly Property iCount() As Integer Implements ICompanySettings.Count
        Get
            SyncLock (CType(mSettingsData.SettingsCollection, ICollection).SyncRoot)
                Return mSettingsData.SettingsCollection.Count
            End SyncLock
        End Get
    End Property

    Friend Function GetEnumerator() As IEnumerator
        SyncLock (CType(mSettingsData.SettingsCollection, ICollection).SyncRoot)
            ' The values are copied into a new list while the lock is held, so callers can iterate
            ' without holding the lock and without seeing later changes.
            Return New List(Of IPricesSettings)(mSettingsData.SettingsCollection.Values).GetEnumerator
        End SyncLock
    End Function

    Private Function iGetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me.GetEnumerator()
    End Function

    ''' <summary>
    ''' Returns the latest EntryDate among all stored settings, or Date.MinValue when the collection
    ''' is empty.
    ''' </summary>
    Friend Function GetCurrentWeekDate() As Date
        Dim mLast As Date = Date.MinValue
        SyncLock (CType(mSettingsData.SettingsCollection, ICollection).SyncRoot)
            Dim e As IEnumerator(Of IPricesSettings) = mSettingsData.SettingsCollection.Values.GetEnumerator
            Try
                Dim mEntry As IPricesSettings
                Do While e.MoveNext
                    mEntry = e.Current
                    If mEntry.EntryDate > mLast Then mLast = mEntry.EntryDate
                Loop
            Finally
                If Not e Is Nothing Then e.Dispose()
            End Try
        End SyncLock
        Return mLast
    End Function

    Private ReadOnly Property iExpirySettingValues(ByVal ExpiryDate As Date) As IPricesSettings Implements ICompanySettings.PricesSettings
        Get
            ' An entry stored under the exact date is returned as it is; the clone path below runs
            ' only when there is none.
            Dim mReturnValue As IPricesSettings = mSettingsData(ExpiryDate)
            If mReturnValue Is Nothing Then
                Dim mex As IPricesSettings = Nothing
                SyncLock (CType(mSettingsData.SettingsCollection, ICollection).SyncRoot)

                    Dim ExSettings As IEnumerator(Of IPricesSettings) = mSettingsData.SettingsCollection.Values.GetEnumerator
                    Try
                        ' Stops at the first entry, in collection order, whose expiration is later
                        ' than the requested day. If none is later, mex is left holding the last
                        ' entry, and it stays Nothing only when the collection is empty.
                        Do While ExSettings.MoveNext
                            mex = ExSettings.Current
                            If mex.ExpirationDate > (ExpiryDate.Date) Then
                                Exit Do
                            End If
                        Loop
                    Finally
                        If Not ExSettings Is Nothing Then ExSettings.Dispose()
                    End Try
                End SyncLock
                If Not mex Is Nothing Then
                    Dim ssx As String = mex.ExportXml
                    ' The clone gets its own copy of the source's settings through ExportXml and
                    ' ImportXml, so later edits to it do not touch the stored entry.
                    mReturnValue = New CPricesSettings(mCompanyPrices, Calendar)
                    mReturnValue.ImportXml(ssx)
                    ' The new expiration is the requested day with its time dropped, plus the
                    ' value that the source settings' indexer gives for that day.
                    mReturnValue.ExpirationDate = ExpiryDate.Date + CType(mex, CPricesSettings)(ExpiryDate.Date)
                    ' The flag is set to 2 rather than 0, while the month lookup and the
                    ' counted-week lookup accept only entries whose flag is 0.
                    mReturnValue.SettingsData(SettingValueTypes.EnableEntryPrices) = 2
                End If
            End If
            Return mReturnValue
        End Get
    End Property

    Private ReadOnly Property yIndexMonth(ByVal Month As Short) As IPricesSettings Implements ICompanySettings.PricesSettings
        Get
            Dim Mreturnvalue As IPricesSettings = Nothing
            SyncLock (CType(mSettingsData.SettingsCollection, ICollection).SyncRoot)

                Dim mEntry As IPricesSettings
                Dim mDate As Date
                For Each mEntry In mSettingsData.SettingsCollection.Values
                    mDate = mEntry.ExpirationDate
                    ' Only the month is compared, not the year, so the first matching entry in
                    ' collection order wins. A month outside 1 to 12 gives Nothing.
                    If mDate.Month = Month And mEntry.SettingsData(SettingValueTypes.EnableEntryPrices) = 0 Then
                        Mreturnvalue = mEntry
                        Exit For
                    End If
                Next
            End SyncLock
            Return Mreturnvalue
        End Get
    End Property

    ''' <summary>
    ''' The lookup is resolved in one of three ways: by stepping whole weeks from a reference
    ''' setting's weekday, by counting entries, or by looking up a stored tenor or a calendar date.
    ''' All of this runs under the collection lock, which the nested calls re-enter on the same
    ''' thread.
    ''' </summary>
    Private ReadOnly Property iTenorSettings(ByVal Tenor As String, ByVal todayUTC As Date) As IPricesSettings Implements ICompanySettings.PricesSettings
        Get
            Dim mreturnvalue As IPricesSettings = Nothing
            SyncLock (CType(mSettingsData.SettingsCollection, ICollection).SyncRoot)

                If mSettingsData.SettingsCollection.Count = 0 Then
                    mreturnvalue = Nothing
                Else
                    Dim first As KeyValuePair(Of Date, IPricesSettings) = mSettingsData.SettingsCollection.First
                    ' When the first stored entry has automatic expiry calculation switched on,
                    ' the caller's date is replaced by the latest entry date from
                    ' GetCurrentWeekDate.
                    If first.Value.SettingsData(SettingValueTypes.AutomaticCalcExpiryDate) <> 0 Then
                        todayUTC = Me.GetCurrentWeekDate()
                    End If
                    Dim nExpirationWeeks As Integer = 0
                    Dim CCY1 As String = ""
                    Dim CCY2 As String = ""
                    ' If reading the symbol fails, the exception is swallowed and both currencies
                    ' stay empty strings before they are passed to the calendar.
                    Try
                        Dim s As ISymbol = Symbol
                        If Not s Is Nothing Then
                            CCY1 = s.CCY1
                            CCY2 = s.CCY2
                        End If
                    Catch ex As Exception
                    End Try
                    If Right(Tenor, 2).Equals("") Then
                        ' The week count is whatever precedes the last two characters of the
                        ' tenor.
                        nExpirationWeeks = CInt(Tenor.Substring(0, Tenor.Length - 2))
                        ' A nested tenor lookup supplies the reference setting, and only its
                        ' expiration weekday is used.
                        Dim Tom As IPricesSettings = Me.iTenorSettings("", todayUTC)
                        If Not Tom Is Nothing Then
                            Dim newExpDate As Date = Calendar.ExpiryDate(todayUTC, "", CCY1, CCY2)
                            newExpDate = newExpDate.Date
                            ' The calendar date is moved forward a day at a time until its weekday
                            ' matches the reference's. Example: from a Monday to a reference
                            ' Thursday takes three steps.
                            Do While newExpDate.DayOfWeek <> Tom.ExpirationDate.DayOfWeek
                                newExpDate = newExpDate.AddDays(1)
                            Loop
                            ' For a week count of 3, the date moves on by (3 - 1) * 7 = 14 days,
                            ' so the first week is the matched day itself.
                            If nExpirationWeeks > 1 Then newExpDate = newExpDate.AddDays(CDbl((nExpirationWeeks - 1) * 7))
                            mreturnvalue = Me.iExpirySettingValues(newExpDate)
                        End If
                    ElseIf Right(Tenor, 2).Equals("") Then
                        Dim mCurrentWeek As Integer = 0
                        ' The n-th entry with flag 0, in collection order, is returned, so entries
                        ' marked 2 or any other non-zero value are skipped when counting. If fewer
                        ' than n entries qualify, the result is Nothing.
                        nExpirationWeeks = CInt(Tenor.Substring(0, Tenor.Length - 2))
                        For Each ps As IPricesSettings In mSettingsData.SettingsCollection.Values
                            If ps.SettingsData(SettingValueTypes.EnableEntryPrices) = 0 Then
                                mCurrentWeek += 1
                                If mCurrentWeek = nExpirationWeeks Then
                                    mreturnvalue = ps
                                    Exit For
                                End If
                            End If
                        Next
                    Else
                        ' A stored entry keyed by the tenor comes first. Only when there is none
                        ' is the date worked out from the calendar, which settings without company
                        ' prices lack: they give Nothing.
                        mreturnvalue = mSettingsData(Tenor)
                        If mreturnvalue Is Nothing AndAlso Calendar IsNot Nothing Then
                            Dim tenorExpDate As Date = Calendar.ExpiryDate(todayUTC, Tenor, CCY1, CCY2)
                            mreturnvalue = Me.iExpirySettingValues(tenorExpDate)
                            ' The requested tenor is recorded on whichever settings object the
                            ' expiry lookup returned, whether it was stored or cloned.
                            CType(mreturnvalue, CPricesSettings).Tenor = Tenor
                        End If
                    End If
                End If
            End SyncLock
            Return mreturnvalue
        End Get
    End Property

    Private Sub AddSetting(ByVal pSettings As IPricesSettings) Implements ICompanySettings.Add
        ' The settings object is stored under its own ExpirationDate through the exporter's date
        ' indexer.
        mSettingsData(pSettings.ExpirationDate) = pSettings
    End Sub
    Private Property SamGID() As String Implements ICompanySettings.SamGID
        Get
            Return mSettingsData._text
        End Get
        Set(ByVal Value As String)
            mSettingsData._text = Value
        End Set
    End Property

    Private Property iSymbol() As String Implements ICompanySettings.Symbol
        Get
            Return mSettingsData._title
        End Get
        Set(ByVal Value As String)
            mSettingsData._title = Value
        End Set
    End Property

    Private Property iXMLFormat() As FxBXMLFormat Implements ICompanySettings.XMLFormat
        Get
            Return mSettingsData._xmlFormat
        End Get
        Set(ByVal Value As FxBXMLFormat)
            mSettingsData._xmlFormat = Value
        End Set
    End Property

    Private Function iExportXML() As String Implements ICompanySettings.ExportXml
        Dim xDoc As XmlDocument
        xDoc = New XmlDocument
        ' The XML node is built into a new, empty XmlDocument, and only its outer XML text is
        ' returned.
        Return mSettingsData.BuildXmlNode(xDoc, False).OuterXml
    End Function

    Private Function iExportXMLDiff(ByVal CompanySettings As ICompanySettings) As String Implements ICompanySettings.ExportXmlDiff
        ' The argument is cast to CCompanySettings, so any other ICompanySettings implementation
        ' raises an InvalidCastException here.
        Return mSettingsData.ExportToXml((CType(CompanySettings, CCompanySettings)).mSettingsData).OuterXml
    End Function
    Private Function iGetSamData(ByVal samType As SAMDataValues) As Double Implements ICompanySettings.GetSAMData
        Return getSAMDataValue(samType, False)
    End Function

    Public Function _getSAMData(ByVal samType As SAMDataValues, ByVal currentManageableValue As Boolean) As Double
        Return getSAMDataValue(samType, currentManageableValue)
    End Function

    ''' <summary>
    ''' Types that read a manageable value return it when it is present, and otherwise fall through
    ''' to the exporter's stored value. Any exception not handled inside a branch ends in the outer
    ''' catch and gives 0.
    ''' </summary>
    Private Function getSAMDataValue(ByVal samType As SAMDataValues, ByVal currentManageableValue As Boolean) As Double
        Dim mrv As Double
        Dim spec As Boolean
        Dim mgid As String
        Dim s As ISymbol
        Try
            Dim mcp As CCompanyPrices = TryCast(mCompanyPrices, CCompanyPrices)
            spec = False
            mgid = Nothing
            s = Nothing
            ' Manageable values are used only when the caller does not ask for the current
            ' manageable value and the company prices can supply a SAM GID and symbol. The public
            ' _getSAMData with True therefore reads stored values for every type except open
            ' position value.
            If Not currentManageableValue Then
                If Not mcp Is Nothing AndAlso mcp.TryGetSamGid(mgid, s, False) Then spec = True
            End If
            If samType = SAMDataValues.CalculatedAvailableCash Then
                If spec Then
                    Try
                        mrv = mcp.GetManageableValue(mgid, s, "<<", "", Double.MinValue, New Date(9999, 9, 9))
                        ' Double.MinValue is the default handed to the lookup, so receiving it
                        ' back, or NaN, means no manageable value and control falls through to the
                        ' stored value.
                        If (Not Double.IsNaN(mrv) And mrv > Double.MinValue) Then Return mrv
                    Catch
                    End Try
                End If
            ElseIf samType = SAMDataValues.CalculatedUsedMargin Then
                If spec Then
                    mrv = mcp.GetManageableValue(mgid, s, "", "", Double.MinValue, New Date(9999, 9, 9))
                    ' Used margin is taken from the manageable value only when it is positive. An
                    ' exception here is not caught locally, so it gives 0 rather than the stored
                    ' value.
                    If mrv > 0 Then Return mrv
                End If
            ElseIf samType = SAMDataValues.Equity Then
                If spec Then
                    ' When the manageable flag equals 1, equity is reported as 0 without reading
                    ' the value.
                    If mcp.GetManageableFlag(mgid, s, "<<", "", Integer.MinValue) = 1 Then Return 0
                    mrv = mcp.GetManageableValue(mgid, s, "<<", "", Double.MinValue, New Date(9999, 9, 9))
                    If mrv <> Double.MinValue Then Return mrv
                End If
            ElseIf samType = SAMDataValues.FreeMargin Then
                If spec Then
                    If mcp.GetManageableFlag(mgid, s, "<<", "", Integer.MinValue) = 1 Then Return 0
                    mrv = mcp.GetManageableValue(mgid, s, "<<", "", Double.MinValue, New Date(9999, 9, 9))
                    If mrv <> Double.MinValue Then Return mrv
                End If
            ElseIf samType = SAMDataValues.OpenPositionvalue Then
                Try
                    ' Open position value is read without checking spec, and it never falls back
                    ' to the stored value. If there are no CCompanyPrices or the read fails, the
                    ' result is 0.
                    mrv = mcp.GetManageableValue(mgid, s, "<<", "", Double.MinValue, New Date(9999, 9, 9))
                    If (Not Double.IsNaN(mrv) And mrv > Double.MinValue) Then Return mrv
                    Return 0
                Catch
                    Return 0
                End Try
            End If
            mrv = mSettingsData.GetDataValue(samType)
        Catch
            mrv = 0
        End Try
        Return mrv
    End Function
    Private Sub iImportXML(ByVal Xml As String) Implements ICompanySettings.ImportXml
        ' Import and merge call the same exporter method and differ only in the Boolean flag they
        ' pass.
        mSettingsData.ImportXml(Xml, True)
    End Sub

    Private Sub iImportXMLMerge(ByVal Xml As String) Implements ICompanySettings.ImportXmlMerge
        mSettingsData.ImportXml(Xml, False)
    End Sub
    Private Sub SetSAMData(ByVal samType As SAMDataValues, ByVal newValue As Double) Implements ICompanySettings.setSAMData
        ' Open position value cannot be set, which matches the read side, where it comes only from
        ' the company prices and never from stored data.
        If samType = SAMDataValues.OpenPositionvalue Then
            Throw New Exception("")
        Else
            mSettingsData.SetDataValue(samType, newValue)
        End If
    End Sub
    Public Sub ClearSettings() Implements ICompanySettings.Clear
        SyncLock (CType(mSettingsData.SettingsCollection, ICollection).SyncRoot)
            mSettingsData.SettingsCollection.Clear()
        End SyncLock
    End Sub
    Friend Sub DeleteExpiry(ByVal ExpiryDate As Date)
        SyncLock (CType(mSettingsData.SettingsCollection, ICollection).SyncRoot)
            ' The key has its time part dropped, so only an entry stored under a midnight key of
            ' that day is removed.
            mSettingsData.SettingsCollection.Remove(ExpiryDate.Date)
        End SyncLock
    End Sub
#End Region ' ICompanySettings Interface Implementation

#Region " Other members "

#Region "iDisposable Support"
    ''' <summary>
    ''' Makes repeated Dispose calls do nothing after the first.
    ''' </summary>
    Private Disposedvalue As Boolean = False ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.Disposedvalue Then
            If disposing Then
                ' The exporter is disposed even when it came in through the constructor rather
                ' than being created here, so anything else that shares it loses it too.
                mSettingsData.Dispose()
            End If

            mCompanyPrices = Nothing
        End If
        Me.Disposedvalue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region ' other members
End Class ' CompanySettings
End Namespace
