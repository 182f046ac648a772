' Extends the banded grid's view options with one serializable flag, AutoSynchronizeDetailsLayout.
' PTGridDEViewInfo reads this flag to decide whether a detail view copies band and column widths
' from its parent view.
Option Strict On

Imports System.ComponentModel
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.Utils
Imports DevExpress.Utils.Controls
Imports DevExpress.Utils.Serializing

Namespace Controls

    Public Class PTGridDEBandedGridOptionsView
        Inherits BandedGridOptionsView

        ' Fields...
        Private autoSynchronizeDetailsLayout_Renamed As Boolean = False

        Public Sub New()
        End Sub

        ''' <summary>
        ''' DefaultValue(False) matches the field's initial value, so layout serialization can omit
        ''' the option when it is unchanged.
        ''' </summary>
        <XtraSerializableProperty(), DefaultValue(False)> _
        Public Overridable Property AutoSynchronizeDetailsLayout() As Boolean
            Get
                Return Me.autoSynchronizeDetailsLayout_Renamed
            End Get
            Set(ByVal value As Boolean)
                ' The change notification carries old and new values and fires only on a real
                ' change; assigning the current value does nothing.
                If Me.AutoSynchronizeDetailsLayout <> value Then
                    Dim oldValue As Boolean = Me.AutoSynchronizeDetailsLayout
                    Me.autoSynchronizeDetailsLayout_Renamed = value
                    MyBase.OnChanged(New BaseOptionChangedEventArgs("AutoSynchronizeDetailsLayout", oldValue, Me.AutoSynchronizeDetailsLayout))
                End If
            End Set
        End Property

        Public Overrides Sub Assign(ByVal options As BaseOptions)
            MyBase.Assign(options)
            Dim val As PTGridDEBandedGridOptionsView = TryCast(options, PTGridDEBandedGridOptionsView)
            If (val IsNot Nothing) Then
                ' Copies through the field rather than the property, so Assign raises no change
                ' notification for this flag. A source of another options type leaves the current
                ' value as it is.
                Me.autoSynchronizeDetailsLayout_Renamed = val.AutoSynchronizeDetailsLayout
            End If
        End Sub

    End Class

End Namespace
