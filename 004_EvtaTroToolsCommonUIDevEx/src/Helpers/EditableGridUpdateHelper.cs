using System;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Grid;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
	// This class is used to pause data updates on a grid and then resume data updates.
	// Refreshing can be disruptive to the GUI especially if someone is in the middle
	// of an edit operation.  The updates will be suspended at construction and then
	// after the using statement is exited it will resume updating the grid data.
	//
	// Example of usage inside update call....
	//
	// using ( EditableGridUpdateHelper helper = new EditableGridUpdateHelper( myGridView ) )
	// {
	//	 // Update the data on the grid
	//	 myGridView.BestFitColumns();	 
	// }

	public class EditableGridUpdateHelper : IDisposable
	{
		private readonly GridView m_GridView;
		private readonly bool m_IsEditorShown;
		private readonly GridColumn m_FocusedColumn;
		private readonly int m_FocusedRow;
		
		public EditableGridUpdateHelper(GridView gridView)
		{
			m_GridView = gridView;
			m_IsEditorShown = m_GridView.IsEditing;
			m_FocusedColumn = m_GridView.FocusedColumn;
			m_FocusedRow = m_GridView.FocusedRowHandle;
			// Focus and edit state are captured before BeginDataUpdate, since the refresh may
			// close the editor and move focus.
			m_GridView.BeginDataUpdate();
		}

		public void Dispose()
		{
			m_GridView.EndDataUpdate();
			// The editor is reopened only if one was open at construction, on the same column and
			// row handle.
			if (m_IsEditorShown)
			{
				m_GridView.FocusedColumn = m_FocusedColumn;
				m_GridView.FocusedRowHandle = m_FocusedRow;
				m_GridView.ShowEditor();
			}
		}
	}
}
