/*
 * A WinForms dialog hosts a browser that POSTs the access token, user id and job details to a
 * landing page read from settings, then watches each completed navigation for an exit code in the
 * query string. The constructor builds the field dictionary, CreatePostData joins it into a UTF-8
 * body with its Content-Type header, and Navigate sends it. webBrowser1_Navigated maps the exit
 * code to ExitCode, copies jobId into SelectedJobId for codes 1 and 3, and closes the form.
 * Callers read both properties after the dialog closes; they keep their defaults if no exit code
 * ever arrives.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Web;
using Autodesk.WebServicesMgd;
using Newtonsoft.Json;
using System.Text;

namespace FabCloudAccess.Dialogs
{
    public class frmClientServices : Form
    {
        #region DialogExitCode enum
        /// <summary>
        /// Outcome reported back to the caller; Unkown remains when the page returns an
        /// unrecognised code or the dialog closes without one.
        /// </summary>
        public enum DialogExitCode
        {
            Unkown = 0,
            FileToDownload = 1,
            UserCancelled = 2,
            JobCancelled = 3
        }
        #endregion

        #region Private Constants

        private const string ProductionLandingPage  = "https://fabrication-services.example/";
        private const string ProductionElb = "http://cloud-nest-elb.example/";


        private const string StagingLandingPage = "https://fabrication-services-staging.example/";
        private const string StagingElb = "https://cloud-nest-elb-staging.example/";

        #endregion

        #region Public Properties
        public DialogExitCode ExitCode { get; set; }
        /// <summary>
        /// Set only for exit codes 1 and 3, and only when the returned query carries a non-empty
        /// jobId; otherwise it stays null.
        /// </summary>
        public string SelectedJobId { get; set; } = null;
        #endregion

        #region Constructor
        public frmClientServices(string jobId, string jobName)
        {

            //Set the Dialog exit state to unkown
            ExitCode = DialogExitCode.Unkown;
            InitializeComponent();

            //Set the Job Name and Id
            if (!String.IsNullOrEmpty(jobId) && !String.IsNullOrEmpty(jobName))
            {
                // Runs only when both arguments are non-empty; otherwise the browser is never
                // navigated and the dialog opens blank.
                string strUri = Properties.Settings.Default.ProductionLandingPage;
                Dictionary<string, string> postData = new Dictionary<string, string>();
                postData.Add("ads-fab-token", WebServicesManager.Instance.AccessToken);
                postData.Add("userGUID", WebServicesManager.Instance.UserId);
                // The job fields are URL-encoded here because CreatePostData joins the values
                // exactly as given.
                postData.Add("jobId", HttpUtility.UrlEncode(jobId));
                postData.Add("jobName", HttpUtility.UrlEncode(jobName));
                byte[] postBytes;
                string headers = string.Empty;
                CreatePostData(postData, out postBytes, out headers);
                // "_self" loads the page into this browser, and passing a body with the header
                // makes the request a POST rather than a GET.
                this.webBrowser1.Navigate(new Uri(strUri), "_self", postBytes, headers);
            }

        }

        /// <summary>
        /// Joins the pairs in dictionary enumeration order as key=value separated by &amp;, so
        /// {a:1, b:2} becomes "a=1&amp;b=2"; the counter keeps the &amp; off the last pair. An
        /// empty dictionary gives an empty body but still returns the Content-Type header.
        /// </summary>
        public void CreatePostData(Dictionary<string,string> lstPostVaues,out byte[] postBytes,out string headers)
        {
            string strPostData = string.Empty;
            string strKey = string.Empty;
            string strValue = string.Empty;
            headers = "Content-Type: application/x-www-form-urlencoded";
            if (lstPostVaues.Count > 0)
            {
                int iParamCounter = 0;
                foreach (KeyValuePair<string, string> pair in lstPostVaues)
                {
                    strKey = pair.Key;
                    strValue = pair.Value;
                    strPostData += strKey + "=" + strValue;
                    iParamCounter++;
                    if (iParamCounter != lstPostVaues.Count)
                    {
                        strPostData += "&";
                    }
                }
            }
            postBytes = System.Text.Encoding.UTF8.GetBytes(strPostData);
        }
        #endregion

        #region Private Events
        /// <summary>
        /// Fires after every navigation, including the first POST; only a query containing
        /// "exitcode" ends the dialog. For example, "?exitcode=3&amp;jobId=42" sets JobCancelled
        /// and SelectedJobId to "42", while "?exitcode=2" sets UserCancelled and leaves
        /// SelectedJobId null.
        /// </summary>
        private void webBrowser1_Navigated(object sender, WebBrowserNavigatedEventArgs e)
        {
            Uri uri = e.Url;
            bool blnSetJobId = false;
            string strQuery = uri.Query;
            if(!String.IsNullOrEmpty(strQuery))
            {
                if (strQuery.Contains("exitcode"))
                {
                    // Matching is by substring on the raw query, tested in the order 1, 2, 3.
                    if (uri.Query.Contains("exitcode=1"))
                    {
                        ExitCode = DialogExitCode.FileToDownload;
                        blnSetJobId = true;
                    }
                    else if (uri.Query.Contains("exitcode=2"))
                        ExitCode = DialogExitCode.UserCancelled;
                    else if (uri.Query.Contains("exitcode=3"))
                    {
                        ExitCode = DialogExitCode.JobCancelled;
                        blnSetJobId = true;
                    }
                    else
                        ExitCode = DialogExitCode.Unkown;

                    //Get JobId Info
                    if (blnSetJobId)
                    {
                        if (uri.Query.Contains("jobId"))
                        {
                            // ParseQueryString decodes the value, so an encoded job id is stored
                            // unescaped.
                            var vals = HttpUtility.ParseQueryString(uri.Query);
                            string strJobId = vals.Get("jobId");
                            if (!String.IsNullOrEmpty(strJobId))
                            {
                                SelectedJobId = strJobId;
                            }
                        }
                    }
                    // Every query with an exit code closes the form, whichever branch set
                    // ExitCode.
                    Close();
                }
            }
        }

        #region Right Click Browser Element Context Menu
        private void reloadItem_Click(object sender, EventArgs e)
        {
            // Reached only from the custom context menu, because the browser's built-in menu is
            // disabled in InitializeComponent.
            webBrowser1.Refresh(WebBrowserRefreshOption.Completely);
        }
        #endregion
        #endregion


        #region Form Code

        #region Dispose
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Windows Form Designer generated code
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.WebBrowser webBrowser1;
        private System.Windows.Forms.ContextMenuStrip browserContextStrip;
        private System.Windows.Forms.ToolStripMenuItem reloadItem;

        /// <summary>
        /// The browser fills a fixed-size form, and the Reload strip replaces its own context menu.
        /// Wiring the Navigated handler here is what lets a page redirect close the dialog.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmClientServices));
            this.webBrowser1 = new System.Windows.Forms.WebBrowser();
            this.browserContextStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.reloadItem = new System.Windows.Forms.ToolStripMenuItem();
            this.browserContextStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // webBrowser1
            // 
            this.webBrowser1.ContextMenuStrip = this.browserContextStrip;
            this.webBrowser1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webBrowser1.IsWebBrowserContextMenuEnabled = false;
            this.webBrowser1.Location = new System.Drawing.Point(0, 0);
            this.webBrowser1.MinimumSize = new System.Drawing.Size(20, 20);
            this.webBrowser1.Name = "webBrowser1";
            this.webBrowser1.Size = new System.Drawing.Size(784, 502);
            this.webBrowser1.TabIndex = 0;
            this.webBrowser1.Navigated += new System.Windows.Forms.WebBrowserNavigatedEventHandler(this.webBrowser1_Navigated);
            // 
            // browserContextStrip
            // 
            this.browserContextStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.reloadItem});
            this.browserContextStrip.Name = "browserContextStrip";
            this.browserContextStrip.Size = new System.Drawing.Size(111, 26);
            // 
            // reloadItem
            // 
            this.reloadItem.Image = global::FabCloudAccess.Properties.Resources.reload_blue;
            this.reloadItem.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.reloadItem.Name = "reloadItem";
            this.reloadItem.Size = new System.Drawing.Size(110, 22);
            this.reloadItem.Text = "Reload";
            this.reloadItem.Click += new System.EventHandler(this.reloadItem_Click);
            //
            // frmClientServices
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(784, 502);
            this.Controls.Add(this.webBrowser1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmClientServices";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Fab Cloud";
            this.browserContextStrip.ResumeLayout(false);
            this.ResumeLayout(false);
            
            #endregion
        }
        #endregion
    }
}
