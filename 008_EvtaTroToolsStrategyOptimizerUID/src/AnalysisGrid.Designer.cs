namespace EvtaTro.Tools.StrategyOptimizer.UI.DevEx.Controls
{
    partial class AnalysisGrid
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Grid control
        /// </summary>
        private Common.UI.DevEx.Controls.PTGridControl gridControl;
        private Common.UI.DevEx.Controls.PTToolGridView gridView;
        private Common.UI.DevEx.Controls.PTToolGridView gridView3;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnUnderlying;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnValue1;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnValue2;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnValue3;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnValue4;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnValue5;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnValue6;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnValue7;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnValue8;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnValue9;

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.gridControl = new Common.UI.DevEx.Controls.PTGridControl();
            this.gridView = new Common.UI.DevEx.Controls.PTToolGridView();
            this.gridColumnUnderlying = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnValue1 = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnValue2 = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnValue3 = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnValue4 = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnValue5 = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnValue6 = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnValue7 = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnValue8 = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnValue9 = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridView3 = new Common.UI.DevEx.Controls.PTToolGridView();
            ((System.ComponentModel.ISupportInitialize)(this.gridControl)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridView)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridView3)).BeginInit();
            this.SuspendLayout();
            // 
            // gridControl
            // 
            this.gridControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridControl.Location = new System.Drawing.Point(0, 0);
            this.gridControl.MainView = this.gridView;
            this.gridControl.Name = "grTable";
            this.gridControl.Size = new System.Drawing.Size(567, 333);
            this.gridControl.TabIndex = 1;
            this.gridControl.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.gridView,
            this.gridView3});
            // 
            // gridView
            // 
            this.gridView.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.gridColumnUnderlying,
            this.gridColumnValue1,
            this.gridColumnValue2,
            this.gridColumnValue3,
            this.gridColumnValue4,
            this.gridColumnValue5,
            this.gridColumnValue6,
            this.gridColumnValue7,
            this.gridColumnValue8,
            this.gridColumnValue9});
            this.gridView.GridControl = this.gridControl;
            this.gridView.Name = "analysisTableGraphView";
            this.gridView.OptionsView.ShowGroupPanel = false;
            this.gridView.OptionsView.ColumnAutoWidth = true;
            this.gridView.OptionsView.RowAutoHeight = false;
            // 
            // gridColumnUnderlying
            // 
            this.gridColumnUnderlying.FieldName = "Underlying";
            this.gridColumnUnderlying.Name = "gridColumnUnderlying";
            this.gridColumnUnderlying.Visible = true;
            this.gridColumnUnderlying.VisibleIndex = 0;
            // 
            // gridColumnValue1
            // 
            this.gridColumnValue1.Caption = "Value 1";
            this.gridColumnValue1.FieldName = "Value1";
            this.gridColumnValue1.Name = "gridColumnValue1";
            this.gridColumnValue1.Visible = true;
            this.gridColumnValue1.VisibleIndex = 1;
            // 
            // gridColumnValue2
            // 
            this.gridColumnValue2.Caption = "Value 2";
            this.gridColumnValue2.FieldName = "Value2";
            this.gridColumnValue2.Name = "gridColumnValue2";
            this.gridColumnValue2.Visible = true;
            this.gridColumnValue2.VisibleIndex = 2;
            // 
            // gridColumnValue3
            // 
            this.gridColumnValue3.Caption = "Value 3";
            this.gridColumnValue3.FieldName = "Value3";
            this.gridColumnValue3.Name = "gridColumnValue3";
            this.gridColumnValue3.Visible = true;
            this.gridColumnValue3.VisibleIndex = 3;
            // 
            // gridColumnValue4
            // 
            this.gridColumnValue4.Caption = "Value 4";
            this.gridColumnValue4.FieldName = "Value4";
            this.gridColumnValue4.Name = "gridColumnValue4";
            this.gridColumnValue4.Visible = true;
            this.gridColumnValue4.VisibleIndex = 4;
            // 
            // gridColumnValue5
            // 
            this.gridColumnValue5.Caption = "Value 5";
            this.gridColumnValue5.FieldName = "Value5";
            this.gridColumnValue5.Name = "gridColumnValue5";
            this.gridColumnValue5.Visible = true;
            this.gridColumnValue5.VisibleIndex = 5;
            // 
            // gridColumnValue6
            // 
            this.gridColumnValue6.Caption = "Value 6";
            this.gridColumnValue6.FieldName = "Value6";
            this.gridColumnValue6.Name = "gridColumnValue6";
            this.gridColumnValue6.Visible = true;
            this.gridColumnValue6.VisibleIndex = 6;
            // 
            // gridColumnValue7
            // 
            this.gridColumnValue7.Caption = "Value 7";
            this.gridColumnValue7.FieldName = "Value7";
            this.gridColumnValue7.Name = "gridColumnValue7";
            this.gridColumnValue7.Visible = true;
            this.gridColumnValue7.VisibleIndex = 7;
            // 
            // gridColumnValue8
            // 
            this.gridColumnValue8.Caption = "Value 8";
            this.gridColumnValue8.FieldName = "Value8";
            this.gridColumnValue8.Name = "gridColumnValue8";
            this.gridColumnValue8.Visible = true;
            this.gridColumnValue8.VisibleIndex = 8;
            // 
            // gridColumnValue9
            // 
            this.gridColumnValue9.Caption = "Value 9";
            this.gridColumnValue9.FieldName = "Value9";
            this.gridColumnValue9.Name = "gridColumnValue9";
            this.gridColumnValue9.Visible = true;
            this.gridColumnValue9.VisibleIndex = 9;
            // 
            // gridView3
            // 
            this.gridView3.GridControl = this.gridControl;
            this.gridView3.Name = "gridView3";
            // 
            // AnalysisGrid
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.gridControl);
            this.Name = "AnalysisGrid";
            this.Size = new System.Drawing.Size(567, 333);
            ((System.ComponentModel.ISupportInitialize)(this.gridControl)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridView)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridView3)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
