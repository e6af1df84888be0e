/*
 * Shows a small fixed tool window with a progress bar on the left and a Cancel button filling the
 * rest. Cancel only sets a flag, which the code doing the work has to poll.
 */
using System;
using System.Windows.Forms;
using Autodesk.Revit.DB;

namespace RVTFabExchange
{
    public class ProgressForm : System.Windows.Forms.Form
    {
        #region Class Attributes
        private System.ComponentModel.IContainer components;
        #endregion Class Attributes

        #region Instance Attributes
        /// <summary>
        /// This flag is set to false by the constructor and to true by the Cancel button. This
        /// class never resets it.
        /// </summary>
        public bool Canceled;
        public System.Windows.Forms.ProgressBar progressBar;
        private System.Windows.Forms.Button cancelProgressBarButton;
        #endregion Instance Attributes

        public ProgressForm()
        {
            InitializeComponent();
            Canceled = false;
        }

        private void cancelProgressBarButton_Click(object sender, EventArgs e)
        {
            Canceled = true;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.progressBar = new System.Windows.Forms.ProgressBar();
            this.cancelProgressBarButton = new System.Windows.Forms.Button();
            this.SuspendLayout();

            // 
            // progressBar
            // 
            this.progressBar.Dock = DockStyle.Left;
            this.progressBar.Location = new System.Drawing.Point(0, 0);
            this.progressBar.Name = "progressBar";
            this.progressBar.Size = new System.Drawing.Size(316, 34);
            this.progressBar.Step = 1;
            this.progressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous;
            this.progressBar.TabIndex = 0;
            // 
            // cancelProgressBarButton
            // 
            this.cancelProgressBarButton.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.cancelProgressBarButton.DialogResult = DialogResult.Cancel;
            this.cancelProgressBarButton.Dock = DockStyle.Fill;
            this.cancelProgressBarButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.cancelProgressBarButton.Location = new System.Drawing.Point(316, 0);
            this.cancelProgressBarButton.Name = "cancelProgressBarButton";
            this.cancelProgressBarButton.Size = new System.Drawing.Size(63, 34);
            this.cancelProgressBarButton.TabIndex = 1;
            this.cancelProgressBarButton.Text = "Cancel";
            this.cancelProgressBarButton.UseVisualStyleBackColor = false;
            this.cancelProgressBarButton.Click += new System.EventHandler(this.cancelProgressBarButton_Click);
            // 
            // ProgressForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(379, 34);
            this.ControlBox = false;
            this.Controls.Add(this.cancelProgressBarButton);
            this.Controls.Add(this.progressBar);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ProgressForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Text = "Progress";
            this.ResumeLayout(false);
        }
    }
}
