/*
 * Stand-in for the VMS host program that loads the plug-ins (prjDataPartitioning,
 * prjRFMApp); the host itself is not rebuilt. It serves only the members the plug-ins call:
 * the data sheet is read from a CSV file (header line, comma-separated, a field in double quotes
 * may hold commas and doubled quotes), info messages are kept
 * as "key<TAB>value" lines in the info file, temp files lie under the system temp folder, and
 * runScript/runMyScript evaluate nothing: they copy the script to lastScript and log the call.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;

namespace VMSHost
{
    public class VMSHost
    {
        public string myCaptionName;
        public string m_ifoFile;
        public string systemTemp = Path.GetTempPath();
        public string lastScript;
        public readonly List<string> log = new List<string>();
        public object[] ioInfo;
        public bool scriptRan;
        private readonly string dataFile;
        private readonly string[] colNames;
        private readonly List<string[]> rows = new List<string[]>();
        private readonly Dictionary<string, string> info = new Dictionary<string, string>();
        // The first info message after the info file was read, or after a save was closed, starts
        // a new set: the plug-ins write every key on each save, so one save replaces the one before.
        private bool newInfoSet = true;

        public VMSHost(string captionName, string dataSheetCsv, string ifoFile)
        {
            myCaptionName = captionName;
            dataFile = Path.GetFullPath(dataSheetCsv);
            m_ifoFile = Path.GetFullPath(ifoFile);
            lastScript = Path.ChangeExtension(m_ifoFile, ".script.txt");
            string[] lines = File.ReadAllLines(dataFile).Where(l => l.Trim() != "").ToArray();
            colNames = Fields(lines[0]);
            foreach (string line in lines.Skip(1)) rows.Add(Fields(line));
            if (File.Exists(m_ifoFile))
                foreach (string line in File.ReadAllLines(m_ifoFile))
                {
                    string[] kv = line.Split(new[] { '\t' }, 2);
                    if (kv.Length == 2) info[kv[0]] = kv[1].Replace("\\n", "\n").Replace("\\\\", "\\");
                }
        }

        private static string[] Fields(string line)
        {
            return Regex.Matches(line + ",", "\\s*(\"(?:[^\"]|\"\")*\"|[^,]*),").Cast<Match>().Select(m => m.Groups[1].Value.Trim())
                .Select(f => f.StartsWith("\"") ? f.Substring(1, f.Length - 2).Replace("\"\"", "\"") : f).ToArray();
        }

        public void printMsgToVMS(string msg) { Console.WriteLine(msg); log.Add(msg); }

        public bool getDataSheetSize(int idx, ref int nCol, ref int nRow)
        {
            nCol = colNames.Length;
            nRow = rows.Count;
            return true;
        }

        // Column types: 1 string, 2 integer, 3 real, judged from every value of the column.
        public bool getDataSheetInfo(int idx, ref int nRow, ref int nCol, ref string[] names, ref short[] types)
        {
            nRow = rows.Count;
            nCol = colNames.Length;
            names = (string[])colNames.Clone();
            types = new short[nCol];
            for (int c = 0; c < nCol; c++)
            {
                var values = rows.Select(r => r[c]).ToList();
                long l; double d;
                types[c] = (short)(values.All(v => long.TryParse(v, out l)) ? 2 : values.All(v => double.TryParse(v, NumberStyles.Float, CultureInfo.InvariantCulture, out d)) ? 3 : 1);
            }
            return true;
        }

        // Distinct values of a column, most frequent first, with their counts, and a closing entry
        // (empty text, the row count) that is no value of the column and that callers skip.
        public void getColStringsAndCount(int idx, int colIdx, ref string[] result, ref int[] counts)
        {
            var groups = rows.GroupBy(r => r[colIdx]).OrderByDescending(g => g.Count()).ToList();
            result = groups.Select(g => g.Key).Concat(new[] { "" }).ToArray();
            counts = groups.Select(g => g.Count()).Concat(new[] { rows.Count }).ToArray();
        }

        // Minimum, 0.25 quantile, median, 0.75 quantile, maximum and mean of a numeric column.
        public bool getRangeInfo(int idx, int colIdx, ref double[] values)
        {
            double[] v = rows.Select(r => double.Parse(r[colIdx], CultureInfo.InvariantCulture)).OrderBy(x => x).ToArray();
            if (v.Length == 0) return false;
            Func<double, double> q = p => { double pos = p * (v.Length - 1); int i = (int)pos; return i + 1 < v.Length ? v[i] + (pos - i) * (v[i + 1] - v[i]) : v[i]; };
            values = new[] { v[0], q(0.25), q(0.5), q(0.75), v[v.Length - 1], v.Average() };
            return true;
        }

        public bool readInfoMsg(ref string key, ref string value)
        {
            string found;
            if (!info.TryGetValue(key, out found)) return false;
            value = found;
            return true;
        }

        public void writeInfoMsg(string key, object value)
        {
            if (newInfoSet) info.Clear();
            newInfoSet = false;
            info[key] = Convert.ToString(value, CultureInfo.CurrentCulture);
            saveInfo();
        }

        public void writeInfoMsgClose(int id, string[] scripts)
        {
            saveInfo();
            newInfoSet = true;
            log.Add("writeInfoMsgClose " + id);
        }

        private void saveInfo()
        {
            File.WriteAllLines(m_ifoFile, info.Select(kv => kv.Key + "\t" + kv.Value.Replace("\\", "\\\\").Replace("\r", "").Replace("\n", "\\n")));
        }

        public string getATempFileName() { return getOneTempFile(); }

        public string getOneTempFile() { return Path.Combine(systemTemp, "vms" + Path.GetRandomFileName()); }

        public string getInputVdtFile(int i) { return dataFile; }

        public bool runScript(string scriptFile) { return runMyScript(scriptFile, myCaptionName); }

        public bool runMyScript(string scriptFile, string title)
        {
            File.Copy(scriptFile, lastScript, true);
            scriptRan = true;
            printMsgToVMS("runScript(" + title + "): " + lastScript);
            return true;
        }

        public void setIOInfo(int nInput, string[] inputName, bool inputChangeable, int nOutput, string[] outputName, bool outputChangeable, object imageFile, object height)
        {
            ioInfo = new object[] { nInput, inputName, inputChangeable, nOutput, outputName, outputChangeable };
        }

        public void setIOInfoS(int nInput, string[] inputName, bool inputChangeable, int nOutput, string[] outputName, bool outputChangeable)
        {
            ioInfo = new object[] { nInput, inputName, inputChangeable, nOutput, outputName, outputChangeable };
        }

        public void showHelp(object handle) { printMsgToVMS(myCaptionName + ": ヘルプはありません"); }

        // Usage: VMSHost.exe PLUGIN.dll DATASHEET.csv [INFOFILE]
        // Creates the plug-in's clsStart and calls initSet, loadObject, show and run as the host does;
        // run is skipped when the dialog was cancelled or already had the script run on OK.
        [STAThread]
        public static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.WriteLine("usage: VMSHost.exe PLUGIN.dll DATASHEET.csv [INFOFILE]");
                return 1;
            }
            Assembly plugin = Assembly.LoadFrom(args[0]);
            AppDomain.CurrentDomain.AssemblyResolve += (s, e) =>
            {
                string file = Path.Combine(Path.GetDirectoryName(plugin.Location), new AssemblyName(e.Name).Name + ".dll");
                return File.Exists(file) ? Assembly.LoadFrom(file) : null;
            };
            string name = plugin.GetName().Name;
            Type startType = plugin.GetTypes().First(t => t.Name == "clsStart");
            dynamic start = Activator.CreateInstance(startType);
            VMSHost host = new VMSHost(name, args[1], args.Length > 2 ? args[2] : name + ".ifo");
            start.initSet(host);
            startType.GetMethod("loadObject").Invoke(start, new object[] { host }); // a plug-in may take it ByRef
            start.show();
            bool cancel = start.paramFormCancelIsPushed();
            if (!cancel && !host.scriptRan) start.run();
            string[] inputName = null, outputName = null;
            Console.WriteLine("input:  " + start.getInputInfo(ref inputName) + " " + string.Join(",", inputName ?? new string[0]));
            Console.WriteLine("output: " + start.getOutputInfo(ref outputName) + " " + string.Join(",", outputName ?? new string[0]));
            Console.WriteLine("cancel: " + cancel);
            return 0;
        }
    }
}
