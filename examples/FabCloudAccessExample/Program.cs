// Example caller of the cloud access library: runs every job against the local stand-ins and prints each result.
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using FabCloudAccess;

namespace FabCloudAccessExample
{
    static class Program
    {
        [STAThread]
        static int Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.WriteLine("usage: FabCloudAccessExample.exe <job file> [year]");
                return 2;
            }
            var jobFile = Path.GetFullPath(args[0]);
            var year = args.Length > 1 ? args[1] : "2020";
            string jobId, message, selectedJobId;

            // Installs the Glue add-in stand-in where GlueIt looks for the add-ins of this year.
            var addinDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Autodesk", "Fabrication", "Addins", year);
            Directory.CreateDirectory(addinDir);
            foreach (var name in new[] { "BIM360GlueFabricationAddin.addin", "GlueAddin.dll" })
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), Path.Combine(addinDir, name), true);
            FabricationWebServicesHelper.GlueIt(jobFile, year);

            var submitted = FabricationWebServicesHelper.SubmitCloudNestJob(jobFile, out jobId, out message);
            Console.WriteLine("Submit: {0}, job id '{1}', {2}", submitted, jobId, message);
            if (!submitted)
                return 1;
            Console.WriteLine("State: {0}, {1}", FabricationWebServicesHelper.GetJobState(jobId, out message), message);
            var dir = Path.GetDirectoryName(jobFile);
            var downloaded = FabricationWebServicesHelper.DownloadCloudNest(dir, jobId, out message);
            Console.WriteLine("Download: {0}, {1}, {2}", downloaded, message, Path.Combine(dir, jobId + ".nsj"));
            Console.WriteLine("Cancel: {0}, {1}", FabricationWebServicesHelper.CancelCloudNest(jobId, out message), message);
            Console.WriteLine("Delete: {0}, {1}", FabricationWebServicesHelper.MarkCloudNestForDelete(jobId, out message), message);

            // No browser engine renders the status page here, so the dialog is closed after a second, as its user would.
            var timer = new Timer { Interval = 1000 };
            timer.Tick += (s, e) =>
            {
                timer.Stop();
                foreach (var form in Application.OpenForms.Cast<Form>().ToList())
                    form.Close();
            };
            timer.Start();
            var exitCode = FabricationWebServicesHelper.DisplayCloudNestStatusDialog(jobId, Path.GetFileName(jobFile), out selectedJobId);
            Console.WriteLine("Status dialog: exit code {0}, selected job '{1}'", exitCode, selectedJobId);
            return 0;
        }
    }
}
