/*
 * Runs the built DateProc program under mono as a child process, inside a fresh temp folder for
 * each test, and checks its exit code, console output and result.csv. SetUp writes two-row from,
 * to and offset tables plus a one-line holiday file. Run puts the shared settings ahead of each
 * test's own keys and calls Exec, and Result reads the output back. The expected codes are 0 on
 * success, 2 for rows with placeholders, 1 and 7 for a missing argument or settings file, and 3 to
 * 6 and 8 for files that cannot be read or written.
 */
using System.Diagnostics;
using System.IO;
using System.Text;
using NUnit.Framework;

namespace DateProc.Tests
{
    [TestFixture]
    public class DateProcTests
    {
        string dir;

        [SetUp]
        public void SetUp()
        {
            // A random folder name keeps runs apart; TearDown deletes it with all its contents.
            dir = Path.Combine(Path.GetTempPath(), "dateproc_" + Path.GetRandomFileName());
            Directory.CreateDirectory(dir);
            // The first line "D" is the header, which is why the result columns are named "D.…".
            File.WriteAllText(Path.Combine(dir, "from.csv"), "D\n2026/01/01\n2026/03/26\n");
            File.WriteAllText(Path.Combine(dir, "to.csv"), "D\n2027/03/01\n2026/05/01\n");
            File.WriteAllText(Path.Combine(dir, "offset.csv"), "O\n1\n-2\n");
            File.WriteAllText(Path.Combine(dir, "holiday.txt"), "2026/01/01=元日\n");
        }

        [TearDown]
        public void TearDown() { Directory.Delete(dir, true); }

        // Runs DateProc.exe as a user would, on a settings file made of the given lines.
        int Run(string settings, out string output)
        {
            File.WriteAllText(Path.Combine(dir, "settings.txt"), "ResultTable=result.csv\nFromTable=from.csv\nHeaderInfo=Yes\nFromDateFormat=yyyy/MM/dd\nToDateFormat=yyyy/MM/dd\n" + settings);
            return Exec("settings.txt", out output);
        }

        int Exec(string args, out string output)
        {
            // The assembly holding CalcDate is the program itself. With the working directory set
            // to dir, the relative names in the settings resolve there.
            var psi = new ProcessStartInfo("mono", "\"" + typeof(CalcDate).Assembly.Location + "\" " + args)
            { WorkingDirectory = dir, UseShellExecute = false, RedirectStandardOutput = true };
            using (var p = Process.Start(psi))
            {
                // Output is read to the end before WaitForExit so that a full output pipe cannot
                // block the child.
                output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return p.ExitCode;
            }
        }

        string[] Result()
        {
            // Code page 932 is Shift_JIS, which the Japanese headers are read with.
            return File.ReadAllLines(Path.Combine(dir, "result.csv"), Encoding.GetEncoding(932));
        }

        [Test]
        public void BasicInfoTableUsesHolidaysFromPropFile()
        {
            string output;
            Assert.AreEqual(0, Run("BasicInfo=年,曜日,休日フラグ,休日名,月末,月_25日締め,初旬・中旬・下旬\nPropFile=holiday.txt\n", out output));
            // 2026/01/01 is a Thursday listed as 元日. 2026/03/26 is past the 25th cut, so it closes
            // in month 4, and day 26 falls in 下旬.
            CollectionAssert.AreEqual(new[] {
                "D.年,D.曜日,D.休日フラグ,D.休日名,D.月末,D.月_25日締め,D.初旬・中旬・下旬",
                "2026,木,1,元日,2026/01/31,1,初旬",
                "2026,木,0,,2026/03/31,4,下旬" }, Result());
        }

        [Test]
        public void PeriodTableSplitsFullYears()
        {
            string output;
            Assert.AreEqual(0, Run("ToTable=to.csv\nPeriod=日数,満年数,満週数\n", out output));
            // 2026/01/01 to 2027/03/01 is 424 days, or 14 full months (1 year, 2 months, 0 days),
            // and 60 weeks plus 4 days.
            CollectionAssert.AreEqual(new[] {
                "D.日数,D.満年数.年,D.満年数.月,D.満年数.日,D.満週数.週,D.満週数.日",
                "424,1,2,0,60,4",
                "36,0,1,5,5,1" }, Result());
        }

        [Test]
        public void OffsetTableAddsTimeToDateOnlyFormat()
        {
            string output;
            Assert.AreEqual(0, Run("Offset=offset.csv\nOffsetUnit=月数,時数\n", out output));
            // +1 month takes 2026/01/01 to 02/01 and -2 months takes 03/26 to 01/26, while hours
            // add 1 and subtract 2.
            CollectionAssert.AreEqual(new[] {
                "D.月数.Offset,D.時数.Offset",
                "2026/02/01,2026/01/01 01:00:00",
                "2026/01/26,2026/03/25 22:00:00" }, Result());

            // An offset file shorter than the FromTable gives placeholders and exit code 2.
            File.WriteAllText(Path.Combine(dir, "offset.csv"), "O\n1\n");
            Assert.AreEqual(2, Run("Offset=offset.csv\nOffsetUnit=月数\n", out output));
            // The second date has no offset row, so it gets "NA".
            CollectionAssert.AreEqual(new[] { "D.月数.Offset", "2026/02/01", "NA" }, Result());
        }

        [Test]
        public void UnparsableDateGivesPlaceholdersAndExitCode2()
        {
            File.WriteAllText(Path.Combine(dir, "from.csv"), "D\nnot a date\n");
            string output;
            // An unreadable date makes the year -99999, and the eighth week name is what appears
            // as its weekday.
            Assert.AreEqual(2, Run("BasicInfo=年,曜日\nWeekName=日,月,火,水,木,金,土,不明\n", out output));
            Assert.AreEqual("-99999,不明", Result()[1]);
        }

        [Test]
        public void SettingErrorsGiveTheirExitCodes()
        {
            string output;
            Assert.AreEqual(3, Run("FromTable=missing.csv\nBasicInfo=年\n", out output));
            StringAssert.StartsWith("Error3", output);
            Assert.AreEqual(5, Run("BasicInfo=年\nPeriod=日数\nToTable=missing.csv\n", out output));
            Assert.AreEqual(4, Run("BasicInfo=年\nOffsetUnit=日数\nOffset=missing.csv\n", out output));
            Assert.AreEqual(6, Run("BasicInfo=休日名\nPropFile=missing.txt\n", out output));
            // The result path lies in a folder that does not exist, which gives code 8.
            Assert.AreEqual(8, Run("ResultTable=" + Path.Combine(dir, "no", "r.csv") + "\nBasicInfo=年\n", out output));
        }

        [Test]
        public void MissingArgumentOrSettingsFileExits()
        {
            string output;
            Assert.AreEqual(1, Exec("", out output));
            Assert.AreEqual(7, Exec("missing.txt", out output));
        }
    }
}
