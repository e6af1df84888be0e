/*
 * Lets the user map each FAB service name to a Revit system type, working directly on lists shared
 * through ImportCmd.ImpServiceSystem. On load, a blank (-1, "") choice is put at the front of the
 * system type list, that list feeds the combo column, and one row is filled per service name,
 * preselecting any mapping already stored. Apply clears the stored mappings, re-adds each row that
 * has a non-blank choice through applyMappingToList, then asks for confirmation based on how many
 * rows were left unmapped. Closing the form removes the blank choice from the shared list again.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace RVTFabExchange.Import
{
    public partial class frmSystemMapping : Form
    {
        public frmSystemMapping()
        {
            InitializeComponent();
        }

        #region Event Handlers
        private void frmSystemMapping_Load(object sender, EventArgs e)
        {
            this.bindMappingGrid();
        }

        private void frmSystemMapping_FormClosing(object sender, FormClosingEventArgs e)
        {
            this.removeEmptyListEntry();
        }

        #endregion 

        /// <summary>
        /// Bind data to the grid;
        /// </summary>
        private void bindMappingGrid()
        {
            DataGridViewRow dgvRow;

            string fabServiceName = string.Empty;

            gvMappings.Rows.Clear();

            // The blank choice has to be in the list before it is bound so the combo column can
            // offer it; the Contains check keeps repeated loads from adding it twice.
            this.insertEmptyListEntry();
            // When no mappings are stored yet, the per-row lookup below is skipped entirely.
            int mappingCount = ImportCmd.ImpServiceSystem.lstSystemMappings.Count;

            DataGridViewComboBoxColumn dc = (DataGridViewComboBoxColumn)gvMappings.Columns[1];
            dc.DataPropertyName = "value"; // This is a column in the DataSource;
            dc.DataSource = ImportCmd.ImpServiceSystem.lstRevitSystemTypes;
            dc.DisplayMember = "value";
            // With "key" as the value member, a combo cell's Value is the int key, which the
            // preselection below and the cast in btnApplyMappings_Click both rely on.
            dc.ValueMember = "key";

            int revitSysId; 

            for (int i = 0; i < ImportCmd.ImpServiceSystem.lstFabServiceNames.Count; i++)
            {
                dgvRow = new DataGridViewRow();
                // Rows start from an empty grid, so row i always holds lstFabServiceNames[i].
                gvMappings.Rows.Add(dgvRow);

                DataGridViewTextBoxCell fabCell = (DataGridViewTextBoxCell)gvMappings.Rows[i].Cells[0];
                fabServiceName = ImportCmd.ImpServiceSystem.lstFabServiceNames[i];
                fabCell.Value = fabServiceName;

                if ( mappingCount > 0)
                {
                    revitSysId = 0;
                    // A service with no stored mapping leaves its combo cell null, shown as blank.
                    if(checkExistingMapping(fabServiceName, ref revitSysId))
                    {
                        DataGridViewComboBoxCell revitSysCell = (DataGridViewComboBoxCell)gvMappings.Rows[i].Cells[1];
                        revitSysCell.Value = revitSysId;
                    }
                }
            }
        }

        private void btnApplyMappings_Click(object sender, EventArgs e)
        {
            string fabServiceName = string.Empty;

            DataGridViewComboBoxCell revitSysCell;
            
            int sysId;
            int emptyMapping = 0;
            int rowsCount = gvMappings.Rows.Count;
            
            // The list is rebuilt from the grid alone, so it holds only the current choices even
            // if the user later answers No.
            ImportCmd.ImpServiceSystem.lstSystemMappings.Clear();

            for (int i = 0; i < gvMappings.Rows.Count; i++)
            {
                revitSysCell = (DataGridViewComboBoxCell)gvMappings.Rows[i].Cells[1];
                // A null cell or the blank choice (-1) counts as unmapped.
                if (revitSysCell.Value == null || (int)revitSysCell.Value == -1)
                {
                    emptyMapping++;
                    continue;
                }
                
                fabServiceName = gvMappings.Rows[i].Cells[0].Value.ToString();
                sysId = (int)revitSysCell.Value;

                KeyValuePair<int, string> kvp = new KeyValuePair<int, string>(sysId, fabServiceName);
                ImportCmd.ImpServiceSystem.applyMappingToList(kvp);
            }

            // Example: 4 rows all unmapped gives 4 == 4 and this prompt. With zero rows, 0 == 0
            // also lands here.
            if(emptyMapping == rowsCount)
            {
                if (MessageBox.Show("No Mappings assigned, Cancel?", "Information", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    this.Close();
                    return;
                }
                else
                    return; 
            }

            // Example: 4 rows with 1 unmapped gives the partial prompt; the 3 mapped rows are
            // already in the list whatever the answer.
            if (emptyMapping < rowsCount && emptyMapping > 0)
            {
                if (MessageBox.Show("Partial Mappings Assigned, Continue?", "Information", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {

                    this.Close();
                }
                else
                    return; 
            }

            // The three conditions do not overlap, so after a Close in the partial branch this
            // check is false.
            if ( emptyMapping == 0)
            {
                if (MessageBox.Show("All Mappings assigned, Save?", "Information", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {

                    this.Close();
                }
                else
                    return; 
            }
        }

        /// <summary>
        /// Insert empty entry for the combobox 
        /// </summary>
        private void insertEmptyListEntry()
        {
            KeyValuePair<int, string> kvp = new KeyValuePair<int, string>(-1, "");
            // Contains matches the struct on both key and value, so only an exact (-1, "") pair
            // counts.
            if (!ImportCmd.ImpServiceSystem.lstRevitSystemTypes.Contains(kvp))
            {
                ImportCmd.ImpServiceSystem.lstRevitSystemTypes.Insert(0, kvp);
            }
        }

        private void removeEmptyListEntry()
        {
            KeyValuePair<int, string> kvp = new KeyValuePair<int, string>(-1, "");
            if (ImportCmd.ImpServiceSystem.lstRevitSystemTypes.Contains(kvp))
            {
                ImportCmd.ImpServiceSystem.lstRevitSystemTypes.Remove(kvp);
            }
        }

        private bool checkExistingMapping(string fabServiceName, ref int sysId)
        {
            // Find returns the first match, or a default pair whose Value is null when none
            // matches, which the null test below uses to mean "no mapping".
            KeyValuePair<int, string> kvp = ImportCmd.ImpServiceSystem.lstSystemMappings.Find(item => item.Value == fabServiceName);

            if (kvp.Value != null)
            {
                sysId = kvp.Key;

                return true;
            }

            return false; 
        }
    }
}
