/*
 * Edits how each Revit dimension maps to an item dimension in a three-column grid bound to a
 * MappingDimensions list. The form's event handlers only forward to public static methods that
 * take the grid and the item-dimension column as arguments, and those methods share the static
 * comboBox field. Editing runs in order: EditingControlShowing makes the item-dimension combo box
 * editable and stores it. CellValidating keeps typed text that matches no ImpDimension name as the
 * row's Formula and flags the row. CellValidated then turns that Formula into a new ImpDimension
 * in the column's list and assigns it to the row.
 */
using System.Collections.Generic;
using System.Diagnostics;
using System.Windows.Forms;
using Autodesk.Revit.UI;

namespace RVTFabExchange.Import
{
    /// <summary>
    /// UI(WinForm) for dimension mapping
    /// </summary>
    public partial class DimMappingUI : Form
    {
        /// <summary>
        /// Shared by all instances and static calls; set by
        /// MappingDimensionsGrid_EditingControlShowing and read by
        /// MappingDimensionsGrid_CellValidating, so it holds the last editing control shown, or
        /// null before one is shown.
        /// </summary>
        static ComboBox comboBox = null;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="mappingDimensions"></param>
        /// <param name="impDimensions"></param>
        public DimMappingUI(ref MappingDimensions mappingDimensions, List<ImpDimension> impDimensions)
        {
            // The designer controls must exist before SetGridDataSources binds them.
            InitializeComponent();

            //Setup grid
            SetGridDataSources(mappingDimensions, impDimensions, mappingDimensionsGrid, 
                revitDimensionColumn, dimensionMapTypeColumn, impDimensionColumn);
        }

        /// <summary>
        /// This function can be used only for this situation, not a general function.
        /// </summary>
        /// <param name="mappingDimensions"></param>
        /// <param name="impDimensions"></param>
        /// <param name="mappingDimensionsGrid"></param>
        /// <param name="revitDimensionColumn"></param>
        /// <param name="dimensionMapTypeColumn"></param>
        /// <param name="impDimensionColumn"></param>
        public static void SetGridDataSources(MappingDimensions mappingDimensions, List<ImpDimension> impDimensions,
            DataGridView mappingDimensionsGrid, DataGridViewTextBoxColumn revitDimensionColumn, 
            DataGridViewComboBoxColumn dimensionMapTypeColumn, DataGridViewComboBoxColumn impDimensionColumn)
        {
            // Sorted in place before binding, so rows appear in sort order and the caller's list
            // is reordered too.
            mappingDimensions.Sort();
            // Without this, the bound list's public properties would add extra columns beside the
            // three designer columns.
            mappingDimensionsGrid.AutoGenerateColumns = false;
            mappingDimensionsGrid.Rows.Clear();
            mappingDimensionsGrid.DataSource = mappingDimensions;

            revitDimensionColumn.DataPropertyName = "RevitDimName";

            // The map type column shows each entry's Name and writes its Type into the row's
            // DimTypeItem.
            dimensionMapTypeColumn.DataPropertyName = "DimTypeItem";
            dimensionMapTypeColumn.DataSource = Constants.DimTypes;
            dimensionMapTypeColumn.ValueMember = "Type";
            dimensionMapTypeColumn.DisplayMember = "Name";

            impDimensionColumn.DataPropertyName = "ImpDimName";
            // The column keeps this exact list object as its data source; the validation handlers
            // read it back from DataSource and add new entries to it, so typed values become
            // selectable items.
            impDimensionColumn.DataSource = impDimensions;
            impDimensionColumn.ValueMember = "Name";
            // Name is both shown and stored, so ImpDimName holds a name string that must equal
            // some item's Name for the cell to display it.
            impDimensionColumn.DisplayMember = "Name";
        }

        /// <summary>
        /// Find given name dimension and fix null error
        /// </summary>
        /// <param name="dimensions"></param>
        /// <param name="name"></param>
        /// <returns></returns>
        private static bool findAndFix(List<ImpDimension> dimensions, string name)
        {
            bool ret = false;
            bool restart = true;

            // Removing an entry inside foreach would break the enumeration, so after each removal
            // of a null-named entry the loop breaks and starts over. Example: [null, "A", null,
            // "B"] with name "B" takes three passes, removes both nulls and returns true; null
            // entries after a match are left in place.
            while (restart)
            {
                restart = false;
                foreach (ImpDimension d in dimensions)
                {
                    if (d.Name == null)
                    {
                        dimensions.Remove(d);
                        restart = true;
                        break;
                    }
                    if (d.Name.Equals(name))
                    {
                        ret = true;
                        break;
                    }
                }
            }

            // False when the list ends without a match, including for an empty list.
            return ret;
        }

        /// <summary>
        /// Check if speciafied dimension is existing. If not, add new one.
        /// </summary>
        /// <param name="dimensions"></param>
        /// <param name="name"></param>
        /// <param name="value"></param>
        /// <returns>ImpDimension</returns>
        public static ImpDimension CheckDimensions(List<ImpDimension> dimensions, string name, double value)
        {
            ImpDimension imp = null;
            // Separator entry with a NaN value, added at most once, so the list contains it after
            // this call.
            string sep = "----";

            try
            {
                if (dimensions.Find(x => x.Name == sep) == null)
                {
                    dimensions.Add(new ImpDimension(sep, double.NaN));
                }
            }
            catch
            {
                // If the search throws, findAndFix drops null-named entries while searching, and
                // the separator is added only when it is still missing.
                if (!findAndFix(dimensions, sep))
                {
                    dimensions.Add(new ImpDimension(sep, double.NaN));
                }
            }

            try
            {
                // This search uses ImpDimension.Equals against the string, whereas the separator
                // search compares Name; a new entry carries the given value, which is NaN for
                // formulas.
                imp = dimensions.Find(x => x.Equals(name));
                if (imp == null)
                {
                    imp = new ImpDimension(name, value);
                    dimensions.Add(imp);
                }
            }
            catch (System.Exception)
            {
                // When findAndFix finds the name here, imp is not assigned and null is returned;
                // the callers in this file ignore the return value.
                if (!findAndFix(dimensions, name))
                {
                    imp = new ImpDimension(name, value);
                    dimensions.Add(imp);
                }
            }
            return imp;
        }
        #region UI events
        /// <summary>
        /// Validate contents of DataGridViewComboBoxEditingControl. If it doesn't match any of impDimensions,
        /// user input will be stored
        /// </summary>
        /// <param name="sender">this dataGridView</param>
        /// <param name="e">CellValidating event parameters</param>
        public static void MappingDimensionsGrid_CellValidating(DataGridView mappingDimensionsGrid, DataGridViewComboBoxColumn impDimensionColumn, DataGridViewCellValidatingEventArgs e)
        {
            Trace.WriteLine(string.Format("CellValidating => Row: {0}, Col: {1} / {2}", e.RowIndex, e.ColumnIndex, e.ToString()));
            // Only the item-dimension column is handled, based on the current cell; other columns
            // validate normally.
            if (mappingDimensionsGrid.CurrentCell.ColumnIndex == impDimensionColumn.Index)
            {
                MappingDimension md = mappingDimensionsGrid.Rows[mappingDimensionsGrid.CurrentCell.RowIndex].DataBoundItem as MappingDimension;
                // Rows mapped as NoMatch are skipped, so typed text is kept only for other map
                // types.
                if (md != null && md.DimTypeItem != DimType.NoMatch && mappingDimensionsGrid.CurrentCell is DataGridViewComboBoxCell)
                {
                    bool found = false;
                    List<ImpDimension> dataSource = impDimensionColumn.DataSource as List<ImpDimension>;
                    if (dataSource != null)
                    {
                        foreach (ImpDimension imp in dataSource)
                        {
                            // Exact, case-sensitive comparison of the typed text with each item
                            // name.
                            found = (imp.Name == e.FormattedValue.ToString());
                            if (found)
                                break;
                        }
                    }
                    if (!found)
                    {
                        // Example: typing "12.5" when no item has that name stores "12.5" as
                        // Formula and flags the row; the text is then replaced with the first list
                        // item so the combo cell accepts the value, and CellValidated applies the
                        // typed value.
                        md.Formula = e.FormattedValue.ToString();
                        md.NeedsToBeUpdatedInDataGridView = true;
                        // For clean acceptance of the input value. It must match to any item in the datasource.
                        comboBox.Text = dataSource[0].Name; // Set anything
                    }
                }
            }
        }

        /// <summary>
        /// Process items when dataGridView cell has been validated.
        /// </summary>
        /// <param name="sender">this dataGridView</param>
        /// <param name="e">CellValidated event parameters</param>
        public static void MappingDimensionsGrid_CellValidated(DataGridView mappingDimensionsGrid, DataGridViewComboBoxColumn impDimensionColumn, DataGridViewCellEventArgs e)
        {
            Trace.WriteLine(string.Format("CellValidating => Row: {0}, Col: {1} / {2}", e.RowIndex, e.ColumnIndex, e.ToString()));
            // Runs only after CellValidating flagged the row, so picking an existing item skips
            // this block.
            if (mappingDimensionsGrid.CurrentCell.ColumnIndex == impDimensionColumn.Index)
            {
                MappingDimension mappingItem = mappingDimensionsGrid.Rows[mappingDimensionsGrid.CurrentCell.RowIndex].DataBoundItem as MappingDimension;
                if (mappingItem != null && mappingItem.DimTypeItem != DimType.NoMatch && mappingItem.NeedsToBeUpdatedInDataGridView)
                {
                    List<ImpDimension> ImpDimensions = impDimensionColumn.DataSource as List<ImpDimension>;
                    if (mappingItem.DimTypeItem == DimType.Constant)
                    {
                        try
                        {
                            double Value = System.Convert.ToDouble(mappingItem.Formula);
                            CheckDimensions(ImpDimensions, mappingItem.Formula, Value);
                            mappingItem.ConstValue = Value;
                            mappingItem.ImpDimName = mappingItem.Formula;
                        }
                        catch (System.Exception ex)
                        {
                            // On a parse failure the user is told, and the row falls back to
                            // ImpDimension.NotApplicable instead of the typed text.
                            TaskDialog.Show("Dimension mapping to 'constant'", "\"" + mappingItem.Formula + "\"\nConvert to double failed.\n" + ex.Message);
                            mappingItem.ImpDimName = ImpDimension.NotApplicable;
                        }
                    }
                    else // more than 2 dimensions (calculate)
                    {
                        // Every other map type keeps the text unevaluated, as a dimension whose
                        // value is NaN; no formula is computed here.
                        try
                        {
                            CheckDimensions(ImpDimensions, mappingItem.Formula, double.NaN);
                            mappingItem.ImpDimName = mappingItem.Formula;
                        }
                        catch (System.Exception ex)
                        {
                            TaskDialog.Show("Dimension mapping to 'calculate'", "\"" + mappingItem.Formula + "\"\nDimension parsing failed.\n" + ex.Message);
                            mappingItem.ImpDimName = ImpDimension.NotApplicable;
                        }
                    }
                    // Cleared so that a later validation of the same cell without new typing does
                    // not add the entry again.
                    mappingItem.NeedsToBeUpdatedInDataGridView = false;
                }
            }
        }

        /// <summary>
        /// preview key event of DataGridViewComboBoxEditingControl
        /// </summary>
        public static void comboBox_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            // Arrow keys are marked as not being input keys for the combo box, so they go through
            // the normal dialog-key processing of the containing controls instead of being handled
            // by the combo box itself.
            switch (e.KeyCode)
            {
                case Keys.Left:
                case Keys.Up:
                case Keys.Right:
                case Keys.Down:
                    e.IsInputKey = false;
                    break;
            }
        }

        /// <summary>
        /// Editing control showing event
        /// </summary>
        /// <param name="sender">this dataGridView</param>
        /// <param name="e">Editing control showing event parameters</param>
        public static void MappingDimensionsGrid_EditingControlShowing(DataGridView mappingDimensionsGrid, DataGridViewComboBoxColumn impDimensionColumn, DataGridViewEditingControlShowingEventArgs e)
        {
            if (mappingDimensionsGrid.CurrentCell.ColumnIndex == impDimensionColumn.Index)
            {
                MappingDimension md = mappingDimensionsGrid.Rows[mappingDimensionsGrid.CurrentCell.RowIndex].DataBoundItem as MappingDimension;
                if (md != null && md.DimTypeItem != DimType.NoMatch)
                {
                    DataGridViewComboBoxEditingControl ctrl = e.Control as DataGridViewComboBoxEditingControl;
                    if (ctrl != null)
                    {
                        // DropDown allows free text, which CellValidating relies on and which
                        // DimMappingDataGridView needs in order to move the caret.
                        ctrl.DropDownStyle = ComboBoxStyle.DropDown; // Set editable mode
                    }
                    // Assigned even when the cast failed, so comboBox can become null here.
                    comboBox = ctrl;
                }
            }
        }

        /// <summary>
        /// Attaching any handler stops the grid's default data-error dialog; errors such as a cell
        /// value that matches no combo item are only traced.
        /// </summary>
        public static void dimensionGrid_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Override with a no-op. This will prevent the default error message
            // box from displaying.
            Trace.WriteLine(string.Format("Row: {0}, Col: {1} / {2}", e.RowIndex, e.ColumnIndex, e.ToString()));
        }

        /// <summary>
        /// This handler and the CellLeave handler only trace the event and change no state.
        /// </summary>
        public static void MappingDimensionsGrid_CellEnter(object sender, DataGridViewCellEventArgs e)
        {
            Trace.WriteLine(string.Format("CellEnter => Row: {0}, Col: {1} / {2}", e.RowIndex, e.ColumnIndex, e.ToString()));
        }

        public static void MappingDimensionsGrid_CellLeave(object sender, DataGridViewCellEventArgs e)
        {
            Trace.WriteLine(string.Format("CellLeave => Row: {0}, Col: {1} / {2}", e.RowIndex, e.ColumnIndex, e.ToString()));
        }

        /// <summary>
        /// CellEnter event
        /// </summary>
        /// <param name="sender">this dataGridView</param>
        /// <param name="e">DataGridView cell event parameters</param>
        private void mappingDimensionsGrid_CellEnter(object sender, DataGridViewCellEventArgs e)
        {
            MappingDimensionsGrid_CellEnter(sender, e);
        }

        /// <summary>
        /// CellLeave event
        /// </summary>
        /// <param name="sender">this dataGridView</param>
        /// <param name="e">DataGridView cell event parameters</param>
        private void mappingDimensionsGrid_CellLeave(object sender, DataGridViewCellEventArgs e)
        {
            MappingDimensionsGrid_CellLeave(sender, e);
        }

        /// <summary>
        /// Cell validated event
        /// </summary>
        /// <param name="sender">this dataGridView</param>
        /// <param name="e">DataGridView cell event parameters</param>
        private void mappingDimensionsGrid_CellValidated(object sender, DataGridViewCellEventArgs e)
        {
            // Passes the form's own grid and column rather than sender, matching the static
            // method's parameters.
            MappingDimensionsGrid_CellValidated(mappingDimensionsGrid, impDimensionColumn, e);
        }

        /// <summary>
        /// Cell validating event
        /// </summary>
        /// <param name="sender">this dataGridView</param>
        /// <param name="e">DataGridView Validation event parameters</param>
        private void mappingDimensionsGrid_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            MappingDimensionsGrid_CellValidating(mappingDimensionsGrid, impDimensionColumn, e);
        }

        private void mappingDimensionsGrid_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            dimensionGrid_DataError(sender, e);
        }

        /// <summary>
        /// EditingControlShowing event
        /// </summary>
        /// <param name="sender">this dataGridView</param>
        /// <param name="e"></param>
        private void mappingDimensionsGrid_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            MappingDimensionsGrid_EditingControlShowing(mappingDimensionsGrid, impDimensionColumn, e);
        }

        /// <summary>
        /// This form close event handler
        /// </summary>
        /// <param name="sender">button</param>
        /// <param name="e">event parameter</param>
        private void buttonClose_Click(object sender, System.EventArgs e)
        {
            // The designer also sets this button's DialogResult to OK and makes it both the Accept
            // and the Cancel button, so Enter and Esc close the form as well.
            this.Close();
        }
        #endregion

        /// <summary>
        /// Dispose all elements on this form
        /// </summary>
        /// <param name="disposing">disposing</param>
        protected override void Dispose(bool disposing)
        {
            // components is disposed only when it was created and when the call comes from Dispose
            // rather than from a finalizer.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
