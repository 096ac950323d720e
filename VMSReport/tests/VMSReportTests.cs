/*
 * Exercises VMSReader, VMSWriterOfFiles, VMSWriterOfHTML and the two report forms on a copy of the
 * sample project, placed in a fresh temp folder for each test. The fixture runs in an STA
 * apartment because its tests create and show Windows Forms. Message boxes opened by the code
 * under test would block, so those tests start a Timer that closes other open forms every 200 ms.
 * Node info is read into a 14-string array whose indexes the assertions use directly.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using NUnit.Framework;
using VMSReport;

[TestFixture, Apartment(System.Threading.ApartmentState.STA)]
public class VMSReportTests
{
	string project;

	[SetUp]
	public void SetUp()
	{
		project = Path.Combine(Path.GetTempPath(), "vmsreport_" + Guid.NewGuid().ToString("N"));
		Directory.CreateDirectory(project);
		// The sample lies four levels above the test output folder; GetFiles copies only its
		// top-level files.
		string sample = Path.Combine(TestContext.CurrentContext.TestDirectory, "../../../../sample/project");
		foreach (string file in Directory.GetFiles(sample))
			File.Copy(file, Path.Combine(project, Path.GetFileName(file)));
	}

	[TearDown]
	public void TearDown()
	{
		Directory.Delete(project, true);
	}

	[Test]
	public void ReaderLoadsTitleNodesInOrderAndFiltersDisplayLists()
	{
		VMSReader reader = new VMSReader(project);
		Assert.AreEqual("売上分析レポート", reader.ReportTitleDisplay);
		CollectionAssert.AreEqual(new[] { "vdmNode01", "vdmNode02" }, reader.IconInfoList);
		string[] info = new string[14];
		Assert.IsTrue(reader.GetIconInfo("vdmNode02", ref info));
		Assert.AreEqual("店舗別集計", info[1]);
		Assert.AreEqual("店舗グラフ", info[5]);
		// "×" is the option display of vdmNode02, unlike the "○" that the HTML writer looks for.
		Assert.AreEqual("×", info[4]);

		// A memo section before the title, in a node file with no newline at its end.
		File.WriteAllText(Path.Combine(project, "vdmNode03.reporting"), "||$%^@+-%^$||IconMemoBegin\nメモ\n||$%^@+-%^$||IconMemoEnd\n"
			+ "||$%^@+-%^$||IconTitleBegin\n題\n||$%^@+-%^$||IconTitleEnd\n||$%^@+-%^$||IconGraphBaseBegin\n||$%^@+-%^$||IconGraphBaseEnd", Constants.Enc);
		// Files another program holds open for reading are still read.
		using (new FileStream(Path.Combine(project, "vdmNode03.reporting"), FileMode.Open, FileAccess.Read, FileShare.Read))
		using (new FileStream(Path.Combine(project, "ReportCommonOption.reporting"), FileMode.Open, FileAccess.Read, FileShare.Read))
		{
			// Both files are already held open for reading, so VMSReader has to open them
			// read-only with sharing for this to succeed.
			Assert.AreEqual("売上分析レポート", new VMSReader(project).ReportTitle);
			// The reader built before vdmNode03 was written still finds it, so GetIconInfo reads
			// the node file at call time.
			Assert.IsTrue(reader.GetIconInfo("vdmNode03", ref info));
			Assert.AreEqual("メモ", info[2]);
		}
	}

	[Test]
	public void SavedOptionsAreReadBack()
	{
		// OK in the form on the sample keeps each node file's own memo as the memo base.
		using (frmReportingOption option = new frmReportingOption())
		{
			option.SetRootPath(project, project);
			option.Show();
			((Button)option.Controls.Find("btnOK", true)[0]).PerformClick();
		}
		string[] kept = new string[14];
		Assert.IsTrue(new VMSReader(project).GetIconInfo("vdmNode02", ref kept));
		// After OK, index 3 holds the node file's own memo.
		Assert.AreEqual("店舗ごとに合計します。", kept[3]);

		VMSWriterOfFiles writer = new VMSWriterOfFiles(project);
		Assert.IsTrue(writer.OutputCommonOption("新しい題", "説明", false, true));
		// The row limit is given with a thousands separator, and index 8 reads it back as "1000".
		Assert.IsTrue(writer.OutputIconOption("vdmNode01", "読込", "メモ", "元メモ", "vdmNode01.script", "売上グラフ||$%^@+-%^$||sales.png",
			"", "売上データ||$%^@+-%^$||sales.csv", "1,000", "○", "売上グラフ", "", "", "000001", false));
		// The order is reversed, and IconInfoList must follow it.
		Assert.IsTrue(writer.OutputIconOrder(new[] { "vdmNode02", "vdmNode01" }, false));

		VMSReader reader = new VMSReader(project);
		Assert.AreEqual("新しい題", reader.ReportTitleDisplay);
		CollectionAssert.AreEqual(new[] { "vdmNode02", "vdmNode01" }, reader.IconInfoList);
		string[] info = new string[14];
		Assert.IsTrue(reader.GetIconInfo("vdmNode01", ref info));
		Assert.AreEqual("メモ", info[2]);
		Assert.AreEqual("○", info[4]);
		Assert.AreEqual("売上グラフ", info[5]);
		Assert.AreEqual("", info[7]);
		Assert.AreEqual("1000", info[8]);
	}

	[Test]
	public void HtmlReportShowsTitleOptionsGraphsAndTablesUpToTheRowLimit()
	{
		new VMSWriterOfFiles(project).OutputIconOption("vdmNode01", "売上データ読込", "メモ", "", "vdmNode01.script", "売上グラフ||$%^@+-%^$||sales.png",
			"", "売上データ||$%^@+-%^$||sales.csv", "1000", "○", "売上グラフ", "", "売上データ", "000000", false);
		string report = Path.Combine(project, "report");
		// The report goes under the project, so the writer's lookups in the work folder and in the
		// original folder both resolve against the sample files.
		new VMSWriterOfHTML(project, project, report).Run();

		Assert.IsTrue(File.Exists(Path.Combine(report, "index.htm")));
		// Copied graphs are prefixed with the node's position, here 0.
		Assert.IsTrue(File.Exists(Path.Combine(report, "Report", "0_sales.png")));
		string detail = File.ReadAllText(Path.Combine(report, "Report", "DetailRight.htm"), Constants.Enc);
		StringAssert.Contains("<h1>売上分析レポート</h1>", detail);
		// The node's option contents are shown only because its option display was set to "○".
		StringAssert.Contains("read.csv", detail);
		StringAssert.Contains("<img src=\"0_sales.png\">", detail);
		StringAssert.Contains("<td>1500</td>", detail);
		// vdmNode02 allows one row after the header of result.csv.
		string node02 = detail.Substring(detail.IndexOf("<h2 id=\"node1\">"));
		StringAssert.Contains("<td>2700</td>", node02);
		// A limit of 1 allows the header row plus one data row, so the second data row is left
		// out.
		StringAssert.DoesNotContain("<td>900</td>", node02);
		StringAssert.Contains("ListLeft.htm", File.ReadAllText(Path.Combine(report, "index.htm"), Constants.Enc));
	}

	[Test]
	public void DetailPopupOffersNothingForAnEmptyBase()
	{
		using (frmReportingOption option = new frmReportingOption())
		using (frmReportingDetail detail = new frmReportingDetail(option, 0, 0))
		{
			// An empty base gives no entries, so SetListItem returns false.
			Assert.IsFalse(detail.SetListItem("", ""));
		}

		// A node whose info cannot be read (a backup but no display file) leaves its cells empty.
		File.Copy(Path.Combine(project, "vdmNode02.reporting"), Path.Combine(project, "vdmNode03.reporting"));
		File.Copy(Path.Combine(project, "vdmNode02.reporting"), Path.Combine(project, "vdmNode03.reporting.backup"));
		using (frmReportingOption option = new frmReportingOption())
		using (Timer timer = new Timer { Interval = 200 })
		{
			option.SetRootPath(project, project);
			option.Show();
			DataGridView grid = (DataGridView)option.Controls.Find("gridIcon", true)[0];
			int row = grid.Rows.Cast<DataGridViewRow>().First(r => "vdmNode03".Equals(r.Cells[0].Value)).Index;
			int column = grid.Columns.Cast<DataGridViewColumn>().First(c => c.HeaderText == "グラフ").Index;
			grid.CurrentCell = grid[column, row];
			// Closes the message that nothing can be offered.
			timer.Tick += (s, e) => { foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f != option).ToList()) f.Close(); };
			timer.Start();
			// OnCellDoubleClick is protected, so it is invoked through reflection to simulate the
			// double-click without mouse input.
			typeof(DataGridView).GetMethod("OnCellDoubleClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
				.Invoke(grid, new object[] { new DataGridViewCellEventArgs(column, row) });
		}
	}

	[Test]
	public void SaveToAMissingFolderIsRefused()
	{
		using (Timer timer = new Timer { Interval = 200 })
		{
			// Closes the error message box that the writer shows.
			timer.Tick += (s, e) => { foreach (Form f in Application.OpenForms.Cast<Form>().ToList()) f.Close(); };
			timer.Start();
			// A missing folder makes the writer show a message box, which the timer closes, and
			// return false.
			Assert.IsFalse(new VMSWriterOfFiles(Path.Combine(project, "missing")).OutputCommonOption("題", "説明", false));
		}
	}
}
