/*
 * Reads the settings file once, while the constructor runs, and keeps each recognised value in a
 * field that the get methods return as stored. Each line is split on '=' and tested against key
 * words by substring in a fixed order, so the first key found in the line decides where its value
 * goes. List values are split on commas into arrays, and keys that never appear leave strings null
 * and lists empty. A settings file that cannot be opened ends the process with exit code 7.
 */
using System;
using System.Text;
using System.IO;

namespace DateProc
{
    /// <summary>
    /// All fields are written only during construction; the shown code reads them afterwards only
    /// through the getters.
    /// </summary>
    class Parameter
    {
        /* パラメータ */
        private string m_inputFileName;          // 入力ファイル名(プログラム引数)
        private string m_ResultTableFileName;    // 出力ファイル名
        private string m_FromDateFormat;         // From日付フォーマット
        private string m_ToDateFormat;           // To日付フォーマット
        /// <summary>
        /// Item names as written after BasicInfo=, such as 年 or 月_25日締め; OutputProc turns them into
        /// column flags.
        /// </summary>
        private String[] m_BasicInfo;            // 付加情報
        private String[] m_Period;               // 期間情報
        private String m_OffsetFileName;         // オフセットファイル名
        private String[] m_OffsetUnit;           // オフセット情報
        private string m_FromTableFileName;      // From日付テーブル名
        private string m_ToTableFileName;        // To日付テーブル名
        /// <summary>
        /// When more than seven names are given, OutputProc writes the eighth as the weekday of a
        /// date it could not parse.
        /// </summary>
        private string[] m_WeekName;             // 曜日名
        private string m_PropFileName;           // プロパティファイル名
        /// <summary>
        /// True means each input table begins with a header line that is not treated as data.
        /// </summary>
        private bool m_HeaderInfo;               // ヘッダ情報有無

        public string getResultTableFileName()
        {
            return m_ResultTableFileName;
        }

        public string getFromDateFormat()
        {
            return m_FromDateFormat;
        }

        public string getToDateFormat()
        {
            return m_ToDateFormat;
        }

        public string[] getBasicInfo()
        {
            return m_BasicInfo;
        }

        public string[] getPeriod()
        {
            return m_Period;
        }

        public string getOffsetFileName()
        {
            return m_OffsetFileName;
        }

        public string[] getOffsetUnit()
        {
            return m_OffsetUnit;
        }

        public string getFromTableFileName()
        {
            return m_FromTableFileName;
        }

        public string getToTableFileName()
        {
            return m_ToTableFileName;
        }

        public string[] getWeekName()
        {
            return m_WeekName;
        }

        public string getPropFileName()
        {
            return m_PropFileName;
        }

        public bool getHeaderInfo()
        {
            return m_HeaderInfo;
        }

        /// <summary>
        /// Every field gets its empty value before parsing, so the array fields are never null and
        /// callers can test their length directly.
        /// </summary>
        public Parameter(string inputFile)
        {
            m_inputFileName = inputFile;
            m_ResultTableFileName    = null;
            m_FromDateFormat         = null;
            m_ToDateFormat           = null;
            m_BasicInfo              = new string[0];
            m_Period                 = new string[0];
            m_OffsetFileName         = null;
            m_FromTableFileName      = null;
            m_ToTableFileName        = null;
            m_OffsetUnit             = new string[0];
            m_WeekName               = new string[0];
            m_PropFileName           = null;
            m_HeaderInfo             = false;

            analyzeParameter(inputFile);
        }

        /// <summary>
        /// Console dump for checking the parsed settings; the property file name is printed last
        /// without a label.
        /// </summary>
        public void showMe()
        {
            System.Console.WriteLine("m_inputFileName = {0}", m_inputFileName);
            System.Console.WriteLine("m_ResultTableFileName = {0}", m_ResultTableFileName);
            System.Console.WriteLine("m_FromDateFormat = {0}", m_FromDateFormat);
            System.Console.WriteLine("m_ToDateFormat = {0}", m_ToDateFormat);

            for (int i = 0; i < m_BasicInfo.GetLength(0); i++)
            {
                System.Console.WriteLine("m_BasicInfo{0} = {1}", i, m_BasicInfo[i]);
            }

            for (int i = 0; i < m_Period.GetLength(0); i++)
            {
                System.Console.WriteLine("m_Period{0} = {1}", i, m_Period[i]);
            }

            System.Console.WriteLine("m_OffsetFileName = {0}", m_OffsetFileName);

            for (int i = 0; i < m_OffsetUnit.GetLength(0); i++)
            {
                System.Console.WriteLine("m_OffsetUnit{0} = {1}", i, m_OffsetUnit[i]);
            }

            System.Console.WriteLine("m_FromTableFileName = {0}", m_FromTableFileName);
            System.Console.WriteLine("m_ToTableFileName = {0}", m_ToTableFileName);

            for (int i = 0; i < m_WeekName.GetLength(0); i++)
            {
                System.Console.WriteLine("m_WeekName{0} = {1}", i, m_WeekName[i]);
            }

            System.Console.WriteLine(m_PropFileName);

        }

        /// <summary>
        /// Case-sensitive substring test. An empty word counts as no match, whereas IndexOf would
        /// report a match at position 0; a null target throws.
        /// </summary>
        public bool HasString(string target, string word)
        {
            if (word == "")
            {
                return false;
            }

            if (target.IndexOf(word) >= 0)
            {
                return true;
            }

            return false;
        }

        private void analyzeParameter(string inputFile)
        {
            StreamReader reader = null;

            try
            {
                reader = new StreamReader(inputFile, System.Text.Encoding.Default);

                // Peek returns -1 at end of file, which ends the loop.
                while (reader.Peek() >= 0)
                {
                    string line = reader.ReadLine();

                    // strs[1] is the text between the first '=' and any second one; a line without
                    // '=' has no strs[1] and is skipped.
                    string[] strs = line.Split('=');
                    if (strs.Length < 2)
                    {
                        continue;
                    }

                    // The key may appear anywhere in the line, value included, and the first
                    // branch whose key is found wins.
                    if (HasString(line, "FromDateFormat"))
                    {
                        m_FromDateFormat = strs[1];
                    }
                    else if (HasString(line, "ToDateFormat"))
                    {
                        m_ToDateFormat = strs[1];
                    }
                    else if (HasString(line, "BasicInfo"))
                    {
                        // An empty value keeps the zero-length array; splitting it would give one
                        // empty item instead.
                        if (strs[1] != "")
                        {
                            m_BasicInfo = strs[1].Split(',');
                        }
                    }
                    else if (HasString(line, "Period"))
                    {
                        if (strs[1] != "")
                        {
                            m_Period = strs[1].Split(',');
                        }
                    }
                    else if (HasString(line, "OffsetUnit"))
                    {
                        if (strs[1] != "")
                        {
                            m_OffsetUnit = strs[1].Split(',');
                        }
                    }
                    else if (HasString(line, "Offset"))
                    {
                        // OffsetUnit contains Offset, so this branch only sees offset-file lines
                        // because the OffsetUnit test runs first; an empty value leaves the file
                        // name null.
                        if (strs[1] != "")
                        {
                            m_OffsetFileName = strs[1];
                        }
                    }
                    else if (HasString(line, "FromTable"))
                    {
                        m_FromTableFileName = strs[1];
                    }
                    else if (HasString(line, "ToTable"))
                    {
                        m_ToTableFileName = strs[1];
                    }
                    else if (HasString(line, "ResultTable"))
                    {
                        m_ResultTableFileName = strs[1];
                    }
                    else if (HasString(line, "WeekName"))
                    {
                        // Unlike the lists above, an empty value here yields a one-element array
                        // holding an empty string.
                        m_WeekName = strs[1].Split(',');
                    }
                    else if (HasString(line, "PropFile"))
                    {
                        m_PropFileName = strs[1];
                    }
                    else if (HasString(line, "HeaderInfo"))
                    {
                        // Only exactly Yes or No change the flag; any other text keeps the earlier
                        // value.
                        if (strs[1] == "Yes")
                        {
                            m_HeaderInfo = true;
                        }
                        else if (strs[1] == "No")
                        {
                            m_HeaderInfo = false;
                        }
                    }
                }
            }
            catch
            {
                // Only a failure to open the file ends the process; a read error after opening
                // just stops reading and keeps the values parsed so far.
                if (reader == null)
                {
                    System.Console.WriteLine("Error7:パラメータファイル{0}が読み込めません", inputFile);
                    System.Environment.Exit(7);
                }
            }
            reader.Close();
        }
    }
}
