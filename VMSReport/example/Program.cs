// Opens the report-option dialog on the project folder given on the command line, configured as
// the host would: the folder is both the original and the work path, and the temp folder holds
// the error log, the log and the last output folder.
using System;
using System.IO;
using System.Windows.Forms;

static class Program
{
	[STAThread]
	static void Main(string[] args)
	{
		string strProject = Path.GetFullPath(args[0]);
		VMSReport.ErrorLog.ErrorLogStart(Path.GetTempPath().TrimEnd(Path.DirectorySeparatorChar));
		VMSReport.frmReportingOption frm = new VMSReport.frmReportingOption();
		frm.SetRootPath(strProject, strProject);
		frm.SetEnvList(strProject, AppDomain.CurrentDomain.BaseDirectory, strProject, Path.GetTempPath(), 60000000);
		frm.SetLogFileName(Path.Combine(Path.GetTempPath(), "vmsreport_log.txt"));
		Application.Run(frm);
	}
}
