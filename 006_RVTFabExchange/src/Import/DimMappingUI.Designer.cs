namespace RVTFabExchange.Import
{
    partial class DimMappingUI
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            System.Windows.Forms.Button buttonClose;
            this.mappingDimensionsGrid = new RVTFabExchange.Import.DimMappingDataGridView();
            this.revitDimensionColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dimensionMapTypeColumn = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.impDimensionColumn = new System.Windows.Forms.DataGridViewComboBoxColumn();
            buttonClose = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.mappingDimensionsGrid)).BeginInit();
            this.SuspendLayout();
            // 
            // buttonClose
            // 
            buttonClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            buttonClose.DialogResult = System.Windows.Forms.DialogResult.OK;
            buttonClose.Location = new System.Drawing.Point(612, 491);
            buttonClose.Name = "buttonClose";
            buttonClose.Size = new System.Drawing.Size(75, 23);
            buttonClose.TabIndex = 2;
            buttonClose.Text = "&Close";
            buttonClose.UseVisualStyleBackColor = true;
            buttonClose.Click += new System.EventHandler(this.buttonClose_Click);
            // 
            // mappingDimensionsGrid
            // 
            this.mappingDimensionsGrid.AllowUserToAddRows = false;
            this.mappingDimensionsGrid.AllowUserToDeleteRows = false;
            this.mappingDimensionsGrid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.mappingDimensionsGrid.BackgroundColor = System.Drawing.SystemColors.Window;
            this.mappingDimensionsGrid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.mappingDimensionsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.mappingDimensionsGrid.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.revitDimensionColumn,
            this.dimensionMapTypeColumn,
            this.impDimensionColumn});
            this.mappingDimensionsGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.mappingDimensionsGrid.Location = new System.Drawing.Point(12, 12);
            this.mappingDimensionsGrid.MultiSelect = false;
            this.mappingDimensionsGrid.Name = "mappingDimensionsGrid";
            this.mappingDimensionsGrid.RowHeadersVisible = false;
            this.mappingDimensionsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.mappingDimensionsGrid.ShowEditingIcon = false;
            this.mappingDimensionsGrid.Size = new System.Drawing.Size(675, 473);
            this.mappingDimensionsGrid.StandardTab = true;
            this.mappingDimensionsGrid.TabIndex = 1;
            this.mappingDimensionsGrid.CellEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.mappingDimensionsGrid_CellEnter);
            this.mappingDimensionsGrid.CellLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.mappingDimensionsGrid_CellLeave);
            this.mappingDimensionsGrid.CellValidated += new System.Windows.Forms.DataGridViewCellEventHandler(this.mappingDimensionsGrid_CellValidated);
            this.mappingDimensionsGrid.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.mappingDimensionsGrid_CellValidating);
            this.mappingDimensionsGrid.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.mappingDimensionsGrid_DataError);
            this.mappingDimensionsGrid.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.mappingDimensionsGrid_EditingControlShowing);
            // 
            // revitDimensionColumn
            // 
            this.revitDimensionColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.revitDimensionColumn.FillWeight = 63.45178F;
            this.revitDimensionColumn.HeaderText = "Revit Dimensions";
            this.revitDimensionColumn.MinimumWidth = 100;
            this.revitDimensionColumn.Name = "revitDimensionColumn";
            this.revitDimensionColumn.ReadOnly = true;
            // 
            // dimensionMapTypeColumn
            // 
            this.dimensionMapTypeColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dimensionMapTypeColumn.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox;
            this.dimensionMapTypeColumn.DisplayStyleForCurrentCellOnly = true;
            this.dimensionMapTypeColumn.FillWeight = 6.073405F;
            this.dimensionMapTypeColumn.HeaderText = "Map Type";
            this.dimensionMapTypeColumn.MinimumWidth = 100;
            this.dimensionMapTypeColumn.Name = "dimensionMapTypeColumn";
            // 
            // impDimensionColumn
            // 
            this.impDimensionColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.impDimensionColumn.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox;
            this.impDimensionColumn.DisplayStyleForCurrentCellOnly = true;
            this.impDimensionColumn.FillWeight = 180.4748F;
            this.impDimensionColumn.HeaderText = "Item Dimensions";
            this.impDimensionColumn.MinimumWidth = 100;
            this.impDimensionColumn.Name = "impDimensionColumn";
            // 
            // DimMappingUI
            // 
            this.AcceptButton = buttonClose;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = buttonClose;
            this.ClientSize = new System.Drawing.Size(699, 520);
            this.Controls.Add(buttonClose);
            this.Controls.Add(this.mappingDimensionsGrid);
            this.Name = "DimMappingUI";
            this.Text = "DimMappingUI";
            ((System.ComponentModel.ISupportInitialize)(this.mappingDimensionsGrid)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private DimMappingDataGridView mappingDimensionsGrid;
        private System.Windows.Forms.DataGridViewTextBoxColumn revitDimensionColumn;
        private System.Windows.Forms.DataGridViewComboBoxColumn dimensionMapTypeColumn;
        private System.Windows.Forms.DataGridViewComboBoxColumn impDimensionColumn;
    }
}
