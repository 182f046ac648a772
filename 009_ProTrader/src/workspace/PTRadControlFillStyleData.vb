' Holds one fill description for a Telerik control: a font, four back colours and optional
' gradient settings. Instances can be copied and compared through the IPTWorkspaceItem contract,
' with SetFrom and CopyTo as mirror images and IsEqual checking the same fields. The gradient
' settings are nullable, so an unset value can be told apart from a set one.
Imports Telerik.WinControls

Namespace workspace
    Public Class PTRadControlFillStyleData
        Implements IPTWorkspaceItem(Of PTRadControlFillStyleData)

        Public font As PTXmlFont
        Public backColor As PTXmlColor
        Public backColor2 As PTXmlColor
        Public backColor3 As PTXmlColor
        Public backColor4 As PTXmlColor
        ''' <summary>
        ''' Nothing in any of these nullable fields means "not set", and the Initialize methods of
        ''' the style classes fill those gaps.
        ''' </summary>
        Public gradientStyle As GradientStyles?
        Public numberOfColors As Integer?
        Public gradientAngle As Single?
        Public gradientPercentage As Single?
        Public gradientPercentage2 As Single?

        ''' <summary>
        ''' Font and colour fields are copied as references, so afterwards both objects share the
        ''' same PTXmlFont and PTXmlColor instances, and a change made inside one of them shows
        ''' through both. The nullable gradient values are copied by value. The ByRef parameter is
        ''' never reassigned.
        ''' </summary>
        Public Sub SetFrom(ByRef source As PTRadControlFillStyleData) Implements IPTWorkspaceItem(Of PTRadControlFillStyleData).SetFrom
            With source
                Me.font = .font
                Me.backColor = .backColor
                Me.backColor2 = .backColor2
                Me.backColor3 = .backColor3
                Me.backColor4 = .backColor4
                Me.gradientStyle = .gradientStyle
                Me.numberOfColors = .numberOfColors
                Me.gradientAngle = .gradientAngle
                Me.gradientPercentage = .gradientPercentage
                Me.gradientPercentage2 = .gradientPercentage2
            End With
        End Sub

        ''' <summary>
        ''' This is the same field-for-field copy as SetFrom in the opposite direction, and it
        ''' shares the font and colour instances in the same way.
        ''' </summary>
        Public Sub CopyTo(ByRef target As PTRadControlFillStyleData) Implements IPTWorkspaceItem(Of PTRadControlFillStyleData).CopyTo
            With target
                .font = Me.font
                .backColor = Me.backColor
                .backColor2 = Me.backColor2
                .backColor3 = Me.backColor3
                .backColor4 = Me.backColor4
                .gradientStyle = Me.gradientStyle
                .numberOfColors = Me.numberOfColors
                .gradientAngle = Me.gradientAngle
                .gradientPercentage = Me.gradientPercentage
                .gradientPercentage2 = Me.gradientPercentage2
            End With
        End Sub

        ''' <summary>
        ''' The method stops at the first difference it finds. The font and colour checks call
        ''' ToFont or ToColor on toObj's members and IsEqual on this object's, so every font and
        ''' colour field must be set on both sides, as the style classes' Initialize methods
        ''' arrange.
        ''' </summary>
        Public Function IsEqual(ByRef toObj As PTRadControlFillStyleData) As Boolean Implements IPTWorkspaceItem(Of PTRadControlFillStyleData).IsEqual
            If toObj Is Nothing Then
                Return False
            End If

            If Object.ReferenceEquals(Me, toObj) Then
                Return True
            End If

            If Not Me.font.IsEqual(toObj.font.ToFont) Then
                Return False
            End If

            If Not Me.backColor.IsEqual(toObj.backColor.ToColor) Then
                Return False
            End If

            If Not Me.backColor2.IsEqual(toObj.backColor2.ToColor) Then
                Return False
            End If

            If Not Me.backColor3.IsEqual(toObj.backColor3.ToColor) Then
                Return False
            End If

            If Not Me.backColor4.IsEqual(toObj.backColor4.ToColor) Then
                Return False
            End If

            ' Nullable.Equals treats two unset values as equal, and an unset value against a set
            ' one as unequal.
            If Not Nullable.Equals(Me.gradientStyle, toObj.gradientStyle) Then
                Return False
            End If

            If Not Nullable.Equals(Me.numberOfColors, toObj.numberOfColors) Then
                Return False
            End If

            If Not Nullable.Equals(Me.gradientAngle, toObj.gradientAngle) Then
                Return False
            End If

            If Not Nullable.Equals(Me.gradientPercentage, toObj.gradientPercentage) Then
                Return False
            End If

            If Not Nullable.Equals(Me.gradientPercentage2, toObj.gradientPercentage2) Then
                Return False
            End If

            Return True
        End Function
    End Class
End Namespace
