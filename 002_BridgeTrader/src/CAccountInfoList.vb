' Loads account records from an XML stream into a table keyed by person number, and hands that
' table out. LoadFromXml clears the table under its SyncRoot lock, then finds account elements. It
' gathers each account's fields into a string dictionary, either from attributes or from child
' elements, and passes the dictionary to ParseAccount, which builds the struct. GetAccounts
' returns the same live table instance.
Option Strict On
Imports BridgeTraderInterfaces
Imports System.Xml

Public Class CAccountInfoList
    Private _listAccounts As Hashtable = New Hashtable()

    ''' <summary>
    ''' Returns False only for a null reader. An exception while reading an account is wrapped and
    ''' rethrown, which leaves the table cleared and perhaps only partly filled.
    ''' </summary>
    Friend Function LoadFromXml(ByRef reader As XmlReader) As Boolean
        Dim doc As New XmlDocument()
        If reader Is Nothing Then
            Return False
        End If
        reader.MoveToContent()

        SyncLock _listAccounts.SyncRoot
            ' Clearing inside the lock makes each load replace every earlier account rather than
            ' merge with them.
            _listAccounts.Clear()
            Dim vals As Dictionary(Of String, String)
            Dim acc As accountInfoStruct
            While reader.Read()
                Try
                    If reader.IsStartElement() Then
                        If reader.Name = t(Of String)(3464172500UI) OrElse reader.Name = w(Of String)(1712528574UI) Then
                            vals = New Dictionary(Of String, String)
                            ' When the element has the name checked here, its fields come from
                            ' attributes; otherwise they come from child elements.
                            If reader.Name = v(Of String)(4202730568UI) Then
                                While reader.MoveToNextAttribute()
                                    vals.Add(reader.Name, reader.Value)
                                End While
                            Else
                                ' The fields end at the account's end tag; the next account follows.
                                While reader.Read() AndAlso reader.MoveToContent() <> XmlNodeType.EndElement
                                    If reader.IsStartElement() Then
                                        vals.Add(reader.Name, reader.ReadString())
                                    End If
                                End While
                            End If
                            acc = ParseAccount(vals)
                            ' Assigning through the indexer overwrites an existing key, whereas
                            ' Add would throw. So two accounts with person number 7 leave only the
                            ' second one.
                            _listAccounts(acc.PersonNumber) = acc
                        End If
                    End If
                Catch ex As Exception
                    Throw New Exception(v(Of String)(1669627380UI), ex)
                End Try
            End While
        End SyncLock

        Return True
    End Function

    ''' <summary>
    ''' Starts from defaults, so a missing key keeps its default: Multiplier 1, the other numbers 0,
    ''' flags False. Each field accepts either of two key names, and unknown keys are ignored. CInt
    ''' and CBool throw on text they cannot convert.
    ''' </summary>
    Private Shared Function ParseAccount(ByVal dic As Dictionary(Of String, String)) As BridgeTraderInterfaces.accountInfoStruct
        Dim s As BridgeTraderInterfaces.accountInfoStruct
        s.PersonNumber = 0
        s.IsErrorAccount = False
        s.GroupNumber = 0
        s.Multiplier = 1
        s.PersonLevel = 0
        s.PersonType = 0
        s.OfficeNumber = 0
        s.IsDemoAccount = False
        s.RestrictedAccess = (New String() {w(Of String)(3083475492UI)}).ToList()

        For Each val As KeyValuePair(Of String, String) In dic
            Select Case val.Key
                Case w(Of String)(876101168UI), t(Of String)(897609457UI)
                    s.PersonNumber = CInt(val.Value)
                Case x(Of String)(2099516581UI), u(Of String)(1126605985UI)
                    s.IsErrorAccount = CBool(val.Value)
                Case w(Of String)(277301700UI), v(Of String)(4099814118UI)
                    s.GroupNumber = CInt(val.Value)
                Case t(Of String)(1933944500UI), v(Of String)(1566710930UI)
                    s.Multiplier = CInt(val.Value)
                Case x(Of String)(3801734790UI), t(Of String)(1369748088UI)
                    s.PersonLevel = CInt(val.Value)
                Case v(Of String)(1018246060UI), v(Of String)(137314006UI)
                    s.PersonType = CInt(val.Value)
                Case v(Of String)(1016551929UI), w(Of String)(3472684417UI)
                    s.OfficeNumber = CInt(val.Value)
                Case w(Of String)(1309757820UI), v(Of String)(3661042222UI)
                    s.IsDemoAccount = CBool(val.Value)
                Case v(Of String)(356699954UI), u(Of String)(3358282312UI)
                    ' The new list drops the default entry. Splitting "a,b" gives two entries, and
                    ' an empty value gives one empty string.
                    s.RestrictedAccess = New List(Of String)
                    Try
                        s.RestrictedAccess.AddRange(val.Value.Split(","c))
                    Catch
                    End Try
            End Select
        Next

        Return s
    End Function

    ''' <summary>
    ''' The lock covers only the return. The caller gets the live table, which a later LoadFromXml
    ''' clears and refills.
    ''' </summary>
    Public Function GetAccounts() As Hashtable
        SyncLock _listAccounts.SyncRoot
            Return _listAccounts
        End SyncLock
    End Function
End Class
