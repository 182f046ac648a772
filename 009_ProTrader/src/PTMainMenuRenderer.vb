''' <summary>
''' Paints menu item text from the style's color table and fonts, picking the top-level or drop-down
''' text color by where the item sits.
''' </summary>
Friend Class PTMainMenuRenderer
	Inherits ToolStripProfessionalRenderer

	Private ReadOnly m_style As workspace.PTMainMenuStyle

	Public Sub New(mainMenuStyle As workspace.PTMainMenuStyle)
		MyBase.New(mainMenuStyle.colorTable)

		m_style = mainMenuStyle
	End Sub

	Protected Overrides Sub OnRenderItemText(ByVal e As ToolStripItemTextRenderEventArgs)
		Dim color As System.Drawing.Color = m_style.itemFont.foreColor.ToColor()
		If Not e.Item.IsOnDropDown Then
			color = m_style.font.foreColor.ToColor()
		End If
		' Checked last so the selected color wins over both placement colors.
		If e.Item.Selected OrElse e.Item.Pressed Then
			color = m_style.itemSelectedForeColor.ToColor()
		End If
		e.TextFont = m_style.itemFont.ToFont()
		e.TextColor = color
		MyBase.OnRenderItemText(e)
	End Sub

End Class
