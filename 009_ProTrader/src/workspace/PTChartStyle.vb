' Holds the colours and fonts used to draw a chart, as public PTXmlFont and PTXmlColor fields.
' Initialize fills only the fields that are still Nothing, so values already assigned are kept.
' Reset calls Initialize first, so every field exists, and then overwrites each one in place with
' SetFrom. Reset therefore keeps the same objects and changes their contents, and its defaults
' match the ones Initialize creates.
Imports System.Xml.Serialization
Imports System.Drawing
Imports System.Windows.Forms

Namespace workspace

Public Class PTChartStyle

    Implements IPTStyle
    ''' <summary>
    ''' Title and axis fonts each carry their own foreColor, which Initialize checks apart from the
    ''' font itself.
    ''' </summary>
    Public titleFont As PTXmlFont
    Public axisFont As PTXmlFont
    Public backgroundTopGradientColor As PTXmlColor
    Public backgroundBottomGradientColor As PTXmlColor
    Public plotAreaColor As PTXmlColor
    Public gridLineColor As PTXmlColor
    Public zeroLineColor As PTXmlColor
    Public constantLineColor As PTXmlColor
    Public oneSigmaStripColor As PTXmlColor
    Public twoSigmaStripColor As PTXmlColor
    Public threeSigmaStripColor As PTXmlColor

    ''' <summary>
    ''' Initialize.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize

        ' initialize font title 
        If (titleFont Is Nothing) Then
            titleFont = New PTXmlFont()
            ' The temporary Font is used only as a source for SetFrom, and Using disposes it once
            ' its settings are copied.
            Using defaultFont As New Font("Arial", 10)
                titleFont.SetFrom(defaultFont)
            End Using
        End If

        ' This check is kept apart from the one above, so a font that already exists but has no
        ' colour still gets black text.
        If (titleFont.foreColor Is Nothing) Then
            titleFont.foreColor = New PTXmlColor(Color.Black)
        End If

        ' initialize font axis
        If (axisFont Is Nothing) Then
            axisFont = New PTXmlFont()
            Using defaultFont As New Font("Arial", 10)
                axisFont.SetFrom(defaultFont)
            End Using
        End If

        If (axisFont.foreColor Is Nothing) Then
            axisFont.foreColor = New PTXmlColor(Color.Black)
        End If

        If (backgroundTopGradientColor Is Nothing) Then
            Me.backgroundTopGradientColor = New PTXmlColor(Color.White)
        End If

        If (backgroundBottomGradientColor Is Nothing) Then
            Me.backgroundBottomGradientColor = New PTXmlColor(Color.White)
        End If

        If (plotAreaColor Is Nothing) Then
            Me.plotAreaColor = New PTXmlColor(Color.White)
        End If

        If (gridLineColor Is Nothing) Then
            ' Unlike the other defaults, the grid line colour is given as four numeric components;
            ' Reset writes the same four values.
            Me.gridLineColor = New PTXmlColor(255, 198, 208, 218)
        End If

        If (zeroLineColor Is Nothing) Then
            Me.zeroLineColor = New PTXmlColor(Color.Black)
        End If

        If (constantLineColor Is Nothing) Then
            Me.constantLineColor = New PTXmlColor(Color.Black)
        End If

        If (oneSigmaStripColor Is Nothing) Then
            Me.oneSigmaStripColor = New PTXmlColor(Color.Beige)
        End If

        If (twoSigmaStripColor Is Nothing) Then
            Me.twoSigmaStripColor = New PTXmlColor(Color.LightGray)
        End If

        If (threeSigmaStripColor Is Nothing) Then
            Me.threeSigmaStripColor = New PTXmlColor(Color.Bisque)
        End If


    End Sub

    ''' <summary>
    ''' Reset.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset

        ' Initialize must run first, because every SetFrom call below would fail on a field that
        ' is still Nothing.
        Initialize()
        ' A new Font is built for each copy and disposed at once, so Reset keeps no Font object of
        ' its own.
        Using defaultFont As New Font("Arial", 10)
            Me.titleFont.SetFrom(defaultFont)
        End Using
        Me.titleFont.foreColor.SetFrom(Color.Black)
        Using defaultFont As New Font("Arial", 10)
            Me.axisFont.SetFrom(defaultFont)
        End Using
        Me.axisFont.foreColor.SetFrom(Color.Black)
        Me.backgroundTopGradientColor.SetFrom(Color.White)
        Me.backgroundBottomGradientColor.SetFrom(Color.White)
        Me.plotAreaColor.SetFrom(Color.White)
        Me.gridLineColor.SetFrom(255, 198, 208, 218)
        Me.zeroLineColor.SetFrom(Color.Black)
        Me.constantLineColor.SetFrom(Color.Black)
        Me.oneSigmaStripColor.SetFrom(Color.Beige)
        Me.twoSigmaStripColor.SetFrom(Color.LightGray)
        Me.threeSigmaStripColor.SetFrom(Color.Bisque)


    End Sub


End Class

End Namespace
