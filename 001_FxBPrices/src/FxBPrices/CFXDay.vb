' Represents one currency's calendar day, with holiday flags, a volume weight and an additive
' weight modifier, serialized under short data-contract names. A volume weight at or below -998
' (the constructors default to -999) means unset, and VolWeight then falls back to 1 on a good
' business day and 0 otherwise. Defaults are reset before deserialization, so members absent from
' the data keep them.
Imports System.Runtime.Serialization

Namespace FxBPrices
<Serializable(), DataContract()> _
Public Class CFXDay
    <DataMember(EmitDefaultValue:=False, Name:="d")> Public Day As Date
    <DataMember(EmitDefaultValue:=False, Name:="c")> Public Currency As String
    <DataMember(EmitDefaultValue:=False, Name:="hn")> Public HolidayName As String
    <DataMember(EmitDefaultValue:=False, Name:="h")> Public IsHoliday As Boolean
    <DataMember(Name:="vw")> Private m_volWeight As Double
    <DataMember(EmitDefaultValue:=False, Name:="vwm")> Private m_addVolWeight As Double
    ''' <summary>
    ''' Not a data member, so it is not serialized and reads False after deserialization.
    ''' </summary>
    Private m_stored As Boolean

    <OnDeserializing()> Private Sub OnDeserializingMethod(ByVal context As System.Runtime.Serialization.StreamingContext)
        SetDefaults()
    End Sub
    Private Sub SetDefaults()
        HolidayName = ""
        IsHoliday = False
        m_volWeight = -999
        m_addVolWeight = 0
    End Sub
    Public Sub New(ByVal Day As Date, ByVal Ccy As String, ByVal HolidayName As String, ByVal IsHolidays As Boolean)
        Me.New(Day, Ccy, HolidayName, IsHolidays, -999, 0)
    End Sub

    Public Sub New(ByVal Right As CFXDay)
        ' Copies the raw field rather than VolWeight, so an unset marker stays unset instead of
        ' becoming the 0 or 1 fallback.
        Me.New(Right.Day, Right.Currency, Right.HolidayName, Right.IsHoliday, Right.m_volWeight, Right.VolWeightModifier)
        Me.Stored = Right.Stored
    End Sub

    Public Sub New(ByVal Day As Date, ByVal Ccy As String, ByVal HolidayName As String, ByVal IsHolidays As Boolean, ByVal volWeight As Double, ByVal VolWeightModifier As Double)
        Me.m_stored = False
        Me.SetDefaults()
        Me.Day = Day
        Me.Currency = Ccy
        Me.HolidayName = HolidayName
        Me.IsHoliday = IsHolidays
        Me.m_volWeight = volWeight
        Me.m_addVolWeight = VolWeightModifier
    End Sub

    Public Property VolWeightModifier() As Double
        Get
            Return Me.m_addVolWeight
        End Get
        Set(ByVal Value As Double)
            Me.m_addVolWeight = Value
        End Set
    End Property

    Public Property VolWeight() As Double
        Get
            ' For example, -999 on a non-holiday Wednesday yields 1 and on a Saturday yields 0,
            ' while any value above -998, including 0, is returned unchanged.
            If m_volWeight <= -998 Then
                Return If(GoodBusinessDay, 1, 0)
            End If
            Return m_volWeight
        End Get
        Set(ByVal Value As Double)
            m_volWeight = Value
        End Set
    End Property
    Public ReadOnly Property GoodBusinessDay() As Boolean
        Get
            Dim _r As Boolean = False
            ' A day counts only when it is neither flagged as a holiday nor a Saturday or Sunday.
            If Not IsHoliday And Day.DayOfWeek <> DayOfWeek.Saturday And Day.DayOfWeek <> DayOfWeek.Sunday Then _r = True
            Return _r
        End Get
    End Property
    Public Property Stored() As Boolean
        Get
            Return m_stored
        End Get
        Set(ByVal Value As Boolean)
            m_stored = Value
        End Set
    End Property
End Class
End Namespace
