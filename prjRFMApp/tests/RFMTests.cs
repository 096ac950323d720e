/*
 * Two NUnit tests drive frmRFM through a VMSHost that runs against a fresh temporary folder
 * holding a two-row CSV. The first test goes through clsStart, sets the key columns, checks lines
 * in the written script and the output name, then starts again and expects identical script text.
 * The second test types non-numeric text into a split-point cell and expects run to refuse. That
 * refusal must leave the script unrun, set a row error, and write a log entry.
 */
using System.IO;
using System.Windows.Forms;
using NUnit.Framework;
using prjRFMApp;

namespace prjRFMApp.Tests
{
    /// <summary>
    /// WinForms controls, grid editing and form.Show require a single-threaded apartment.
    /// </summary>
    [TestFixture, Apartment(System.Threading.ApartmentState.STA)]
    public class RFMTests
    {
        string dir;

        [SetUp]
        public void SetUp()
        {
            // The random name keeps runs apart, and TearDown deletes the folder recursively.
            dir = Path.Combine(Path.GetTempPath(), "rfm_" + Path.GetRandomFileName());
            Directory.CreateDirectory(dir);
            File.WriteAllText(Path.Combine(dir, "data.csv"), "顧客ID,購買額,購買日\nC01,1200,2026/01/05\nC02,300,2026/02/11\n");
        }

        [TearDown]
        public void TearDown() { Directory.Delete(dir, true); }

        /// <summary>
        /// Every host uses the same rfm.ifo path in the folder, so the second host in the first
        /// test sees what the first one saved.
        /// </summary>
        VMSHost.VMSHost Host() { return new VMSHost.VMSHost("RFM", Path.Combine(dir, "data.csv"), Path.Combine(dir, "rfm.ifo")); }

        [Test]
        public void RunThroughStartClassWritesScriptAndRestoresSettings()
        {
            var host = Host();
            var start = new clsStart();
            start.initSet(host);
            start.loadObject(host);
            var form = new frmRFM();
            form.loadObject(host);
            form.ComboBox2.Text = "顧客ID";
            form.ComboBox7.Text = "購買額";
            form.ComboBox6.Text = "購買日";
            form.NumericUpDown4.Value = 3;
            form.RadioButton2.Checked = true;
            form.TextBox1.Text = "rfm";
            Assert.IsTrue(form.run());
            string script = File.ReadAllText(host.lastScript);
            StringAssert.Contains("aggregate(table,\"購買額\",{\"合計\",\"件数\"},\"顧客ID\");", script);
            // The 3 here comes from NumericUpDown4 being set to 3 above.
            StringAssert.Contains("eB2(a,3,\"rScore\",?rScore);", script);
            StringAssert.Contains("btit=paste(btit,\".rfm\");", script);
            Assert.AreEqual(new[] { "result" }, host.ioInfo[4]);

            // A second start restores what OK saved, and the script it writes is the same.
            var host2 = Host();
            var again = new clsStart();
            again.initSet(host2);
            again.loadObject(host2);
            Assert.IsTrue(again.run());
            Assert.AreEqual(script, File.ReadAllText(host2.lastScript));
            Assert.IsFalse(again.paramFormCancelIsPushed());
        }

        [Test]
        public void NonNumericSplitPointIsRefusedAndReported()
        {
            var host = Host();
            var form = new frmRFM();
            form.loadObject(host);
            form.ComboBox2.Text = "顧客ID";
            form.ComboBox7.Text = "購買額";
            form.ComboBox6.Text = "購買日";
            form.Show();
            DataGridView grid = form.DataGridView1;
            // The form must be shown and the grid enabled before a cell can enter edit mode.
            grid.Enabled = true;
            form.setDataGrid(ref grid, 2, new[] { "0", "10", "20" });
            grid.CurrentCell = grid.Rows[0].Cells[1];
            grid.BeginEdit(true);
            grid.EditingControl.Text = "abc";
            // OK runs nothing while the cell is refused.
            Assert.IsFalse(form.run());
            Assert.IsFalse(host.scriptRan);
            Assert.AreEqual("数値を入力して下さい.", grid.Rows[0].ErrorText);
            CollectionAssert.Contains(host.log, "RFM: セルに数値を入力して下さい");
            grid.CancelEdit();
            form.Close();
        }
    }
}
