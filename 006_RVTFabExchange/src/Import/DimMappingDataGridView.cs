/*
 * Lets the caret move inside an editable combo box in the dimension mapping grid: Left, Right,
 * Home, End and Ctrl+Left/Right move the text caret, and only at the text's edges do Left and
 * Right fall through to the grid's normal cell navigation.
 */
using System.Windows.Forms;

namespace RVTFabExchange.Import
{
    /// <summary>
    /// Special DataGridView for DimMappingUI
    /// Enable cursor Left/Right key navigation on editable DataGridViewComboBox
    /// </summary>
    class DimMappingDataGridView : DataGridView
    {
        protected override bool ProcessDataGridViewKey(KeyEventArgs e)
        {
            if (EditingControl != null && EditingControl.GetType() == typeof(DataGridViewComboBoxEditingControl)) {
                ComboBox tbx = EditingControl as ComboBox;
                // A DropDownList combo box has no editable text, so caret handling applies only to
                // the DropDown style that DimMappingUI sets for item-dimension cells.
                if (tbx.DropDownStyle != ComboBoxStyle.DropDownList)
                {
                    switch (e.KeyData)
                    {
                        case Keys.Up:
                            break;
                        case Keys.Home:
                        case Keys.Control | Keys.Left:
                            tbx.SelectionStart = 0;
                            return true;
                        case Keys.Left:
                            // At position 0, Left goes to the base class, so the grid moves to the
                            // previous cell; with the caret at 3 it moves to 2 and stays in the
                            // cell.
                            if (tbx.SelectionStart > 0)
                            {
                                tbx.SelectionStart--;
                                return true;
                            }
                            break;
                        case Keys.Right:
                            // Likewise, Right with SelectionStart equal to Text.Length is left to
                            // the grid.
                            if (tbx.SelectionStart < tbx.Text.Length)
                            {
                                tbx.SelectionStart++;
                                return true;
                            }
                            break;
                        case Keys.End:
                        case Keys.Control | Keys.Right:
                            tbx.SelectionStart = tbx.Text.Length;
                            return true;
                    }
                }
            }
            return base.ProcessDataGridViewKey(e);
        }
    }
}
