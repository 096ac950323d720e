/*
 * Holds the shared encoding, titles, section markers, key names, file names, extensions and HTML
 * placeholders as fixed strings, plus static helpers. A list entry is a key optionally followed by
 * KeywordPrefix and a value. A text section runs from a line KeywordPrefix + key + KeywordBegin to
 * a line KeywordPrefix + key + End. Other helpers back up files, copy folder trees, trim a
 * trailing backslash, choose default or backup text and group digits. BackupFileProcessor logs
 * failures to ErrorLog and CopyDirectory shows them in a message box; both then return false.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.IO;

namespace VMSReport
{
    public class Constants
    {
        /// <summary>
        /// Both logs write and read with this Shift_JIS encoding, so changing it here changes how
        /// existing log files are read back.
        /// </summary>
        public static Encoding Enc
        {
            get
            {
                return Encoding.GetEncoding("Shift_JIS");
            }
        }
        public static string MessageTitle
        {
            get
            {
                return "VMS Report";
            }
        }
        public static string VMSMessageWindowTitle
        {
            get
            {
                return "====== VMS Reporting ======";
            }
        }
        /// <summary>
        /// This separator sits between a key and its value in list entries and before the key in
        /// section marker lines; IsIn and ExtractContentsByKeyword split and match on it.
        /// </summary>
        public static string KeywordPrefix
        {
            get
            {
                return "||$%^@+-%^$||";
            }
        }
        public static string KeywordBegin
        {
            get
            {
                return "Begin";
            }
        }
        /// <summary>
        /// The trailing newline is part of the value; ExtractContentsByKeyword adds a newline to
        /// each trimmed line before comparing, because the line it reads never contains one.
        /// </summary>
        public static string KeywordEnd
        {
            get
            {
                return "End\n";
            }
        }

        /// <summary>
        /// This key name, those below it through IconInputDataDisplay, and HTMLCommonFilesPath each
        /// return a string equal to their own property name.
        /// </summary>
        public static string ReportTitle
        {
            get
            {
                return "ReportTitle";
            }
        }
        public static string ReportDetail
        {
            get
            {
                return "ReportDetail";
            }
        }

        public static string IconPathFileName
        {
            get
            {
                return "IconPathFileName";
            }
        }
        public static string IconTitle
        {
            get
            {
                return "IconTitle";
            }
        }
        public static string IconMemo
        {
            get
            {
                return "IconMemo";
            }
        }
        public static string IconOptionDefinitionBase
        {
            get
            {
                return "IconOptionDefinitionBase";
            }
        }
        public static string IconGraphBase
        {
            get
            {
                return "IconGraphBase";
            }
        }
        public static string IconOutputTableBase
        {
            get
            {
                return "IconOutputTableBase";
            }
        }
        public static string IconInputDataBase
        {
            get
            {
                return "IconInputDataBase";
            }
        }
        public static string IconDataMaxRows
        {
            get
            {
                return "IconDataMaxRows";
            }
        }
        public static string IconLastOrder
        {
            get
            {
                return "IconLastOrder";
            }
        }

        public static string IconOptionDefinitionDisplay
        {
            get
            {
                return "IconOptionDefinitionDisplay";
            }
        }
        public static string IconGraphDisplay
        {
            get
            {
                return "IconGraphDisplay";
            }
        }
        public static string IconOutputTableDisplay
        {
            get
            {
                return "IconOutputTableDisplay";
            }
        }
        public static string IconInputDataDisplay
        {
            get
            {
                return "IconInputDataDisplay";
            }
        }

        /// <summary>
        /// An empty backing value means no override, so the getter falls back to the default name;
        /// assigning "" restores that default, while assigning null makes the getter return null.
        /// </summary>
        private static string m_commonOptionFileName = "";
        public static string CommonOptionFileName
        {
            get
            {
                if (m_commonOptionFileName == "")
                {
                    return "ReportCommonOption.reporting";
                }
                else
                {
                    return m_commonOptionFileName;
                }
            }
            set
            {
                m_commonOptionFileName = value;
            }
        }
        public static string IconOutputOrderFileName
        {
            get
            {
                return "ReportingIconOutputOrder.reporting";
            }
        }

        public static string BackupFileExtension
        {
            get
            {
                return ".backup";
            }
        }
        public static string IconFileExtension
        {
            get
            {
                return ".reporting";
            }
        }
        public static string IconDisplayFileExtension
        {
            get
            {
                return ".reporting.display";
            }
        }

        public static string HTMLCommonFilesPath
        {
            get
            {
                return "HTMLCommonFilesPath";
            }
        }
        public static string HTMLIndexFileName
        {
            get
            {
                return "index.htm";
            }
        }
        public static string HTMLCommonFilesOutputPath
        {
            get
            {
                return "Common";
            }
        }
        public static string HTMLContentsFilesOutputPath
        {
            get
            {
                return "Report";
            }
        }
        public static string HTMLContentsFileNameLeft
        {
            get
            {
                return "ListLeft.htm";
            }
        }
        public static string HTMLContentsFileNameRight
        {
            get
            {
                return "DetailRight.htm";
            }
        }
        public static string HTMLTemplateHeaderFileName
        {
            get
            {
                return "html_head.template";
            }
        }
        public static string HTMLTemplateFooterFileName
        {
            get
            {
                return "html_tail.template";
            }
        }
        /// <summary>
        /// These are nine placeholder tokens that differ only in their three-digit suffix, and none
        /// contains another, so replacing one token never alters another.
        /// </summary>
        public static string HTMLReplaceString_001
        {
            get
            {
                return "$replace_string_001";
            }
        }
        public static string HTMLReplaceString_002
        {
            get
            {
                return "$replace_string_002";
            }
        }
        public static string HTMLReplaceString_003
        {
            get
            {
                return "$replace_string_003";
            }
        }
        public static string HTMLReplaceString_004
        {
            get
            {
                return "$replace_string_004";
            }
        }
        public static string HTMLReplaceString_005
        {
            get
            {
                return "$replace_string_005";
            }
        }
        public static string HTMLReplaceString_006
        {
            get
            {
                return "$replace_string_006";
            }
        }
        public static string HTMLReplaceString_007
        {
            get
            {
                return "$replace_string_007";
            }
        }
        public static string HTMLReplaceString_008
        {
            get
            {
                return "$replace_string_008";
            }
        }
        public static string HTMLReplaceString_009
        {
            get
            {
                return "$replace_string_009";
            }
        }
        /// <summary>
        /// Removes at most one trailing backslash: C:\ becomes C:, and a path ending in two
        /// backslashes keeps one. A one-character string is returned as is, and a null argument
        /// throws at the length check, outside the try.
        /// </summary>
        public static string DeleteSlashMark(string strWork)
        {
            //[マイドキュメント]の特殊フォルダパス（末尾に￥が付く場合）を
            //[My Documents]の特殊フォルダパス
            //に変換する。
            if (strWork.Length <= 1) return strWork;
            try
            {
                string lastString = strWork.Substring(strWork.Length - 1, 1);
                if (lastString == "\\")
                {
                    return strWork.Substring(0, strWork.Length - 1);
                }
                else
                {
                    return strWork;
                }
            }
            catch
            {
                return strWork;
            }
        }

        public static bool BackupFileProcessor(string strFileName, bool backupFlag)
        {
            try
            {
                // With backupFlag true the file is copied beside itself with .backup appended,
                // replacing an older backup; with false that backup is deleted. A missing source
                // or backup is not an error and returns true.
                if (backupFlag == true)
                {
                    if (File.Exists(strFileName))
                    {
                        File.Copy(strFileName, strFileName + Constants.BackupFileExtension, true);
                    }
                }
                else
                {
                    if (File.Exists(strFileName + Constants.BackupFileExtension))
                    {
                        File.Delete(strFileName + Constants.BackupFileExtension);
                    }
                }
            }
            catch (Exception e)
            {
                // The failure goes to the static ErrorLog, which reaches a file only after
                // ErrorLog.ErrorLogStart.
                ErrorLog.WriteLine("ファイルのバックアップは失敗しました。" + "\n" + "\n" + e.Message);
                return false;
            }
            return true;
        }

        public static bool IsIn(string keyString, string[] arrayString)
        {
            int i = -1;
            return IsIn(keyString, arrayString, ref i);
        }

        public static bool IsIn(string keyString, string[] arrayString, ref string indexString)
        {
            indexString = "";
            int i = -1;
            if (IsIn(keyString, arrayString, ref i) == false)
            {
                return false;
            }

            try
            {
                // The value is the second non-empty piece: an entry "Graph" + KeywordPrefix + "2"
                // gives "2", while an entry with no prefix gives "".
                string[] splitString = arrayString[i].Split(new string[] { KeywordPrefix }, StringSplitOptions.RemoveEmptyEntries);
                if (splitString.Length >= 2)
                {
                    indexString = splitString[1];
                }
                else
                {
                    indexString = "";
                }
            }
            catch
            {
                return false;
            }
            return true;
        }

        public static bool IsIn(string keyString, string[] arrayString, ref int indexNo)
        {
            // The key is trimmed and compared, case-sensitively, with the trimmed first non-empty
            // piece of each entry, so surrounding spaces on either side do not matter; the first
            // match wins.
            string targetString = keyString.Trim();
            indexNo = -1;
            for (int i = 0; i < arrayString.Length; i++)
            {
                try
                {
                    string[] splitString = arrayString[i].Split(new string[] { KeywordPrefix }, StringSplitOptions.RemoveEmptyEntries);
                    if (targetString == splitString[0].Trim())
                    {
                        indexNo = i;
                        return true;
                    }
                }
                catch
                {
                    // An entry that is empty, made only of KeywordPrefix, or null makes Split or
                    // splitString[0] throw; it is skipped and the later entries are checked.
                    continue;
                }
            }
            return false;
        }

        public static bool ExtractContentsByKeyword(string keyString, ref string contentsString, StreamReader fin)
        {
            keyString.Trim();

            string strWork;
            bool result = false;
            try
            {
                // Reading starts at the reader's current position, so earlier lines are never
                // seen. Several sections can be read in file order with one reader, and a missing
                // Begin line consumes the rest of the stream.
                while (!fin.EndOfStream)
                {
                    strWork = fin.ReadLine().Trim();
                    if (strWork == (KeywordPrefix + keyString + KeywordBegin))
                    {
                        result = true;
                        break;
                    }
                }
                if (result == false) return false;

                // contentsString is left untouched when no Begin line is found, but it is
                // overwritten from here on, so a missing End line returns false with the partial
                // text.
                contentsString = "";
                while (!fin.EndOfStream)
                {
                    strWork = fin.ReadLine().Trim();
                    if (strWork + "\n" == KeywordPrefix + keyString + KeywordEnd)
                    {
                        contentsString = contentsString.Trim();
                        return true;
                    }
                    else
                    {
                        // Each kept line is trimmed and blank lines are dropped, so indentation
                        // and empty lines are lost; lines "  A ", "", "B" before End give A, a
                        // newline, then B after the final Trim.
                        if (strWork != "")
                        {
                            contentsString = contentsString + strWork + "\n";
                        }
                    }
                }
            }
            catch
            {
                return false;
            }
            return false;
        }
        public static string RuleDefaultBackup(bool hasDefault, bool hasBackup, string defaultContentsString, string backupContentsString)
        {
            // Backup text wins only when a default also exists; a default alone gives the default
            // text, and a backup without a default gives "", the same as neither.
            if (hasDefault)
            {
                if (hasBackup)
                {
                    return backupContentsString;
                }
            }

            if (hasDefault && !hasBackup)
            {
                return defaultContentsString;
            }

            if (!hasDefault && !hasBackup)
            {
                return "";
            }

            return "";
        }

        public static string NumberFormat(string s)
        {
            // Commas are removed so that grouped input parses again: " 1,234,567 " becomes 1234567
            // and is formatted as "1,234,567" with the current culture's group separator. -1234
            // gives "-1,234", and 0 gives "" because every digit position is #.
            string v = s.Trim().Replace(",", "");
            try
            {
                v = int.Parse(v).ToString("###,###,###,###");
                return v;
            }
            catch
            {
                // Text that is not an int, including decimals and values beyond the int range, is
                // returned unchanged with its original spaces and commas; a null argument throws
                // before the try.
                return s;
            }
        }

        /// <summary>ディレクトリのコピー</summary>
        /// <param name="sourceDirName">コピー元ディレクトリのフルパス</param>
        /// <param name="destDirName">コピー先ディレクトリのフルパス（存在しない場合は作成する）</param>
        public static bool CopyDirectory(string sourceDirName, string destDirName)
        {
            string errPathFileName="";
            try
            {
                // A newly created destination gets the source folder's attributes; an existing one
                // keeps its own.
                if (!Directory.Exists(destDirName))
                {
                    Directory.CreateDirectory(destDirName);
                    File.SetAttributes(destDirName, File.GetAttributes(sourceDirName));
                }

                // A trailing separator lets file and folder names be appended by plain
                // concatenation.
                if (destDirName[destDirName.Length - 1] != Path.DirectorySeparatorChar)
                    destDirName = destDirName + Path.DirectorySeparatorChar;

                //ファイルのコピー
                string[] files = Directory.GetFiles(sourceDirName);
                foreach (string file in files)
                {
                    // errPathFileName tracks the file being handled, first the source and then the
                    // copy, so the message box can name it; it stays "" when the failure comes
                    // before any file.
                    errPathFileName = file;
                    FileAttributes attr = File.GetAttributes(errPathFileName);
                    // Read-only is cleared on the source file before copying and on the copy
                    // afterwards. This changes the source's attributes, leaves the copy writable
                    // and lets a later File.Copy overwrite it.
                    attr = attr & ~FileAttributes.ReadOnly;
                    File.SetAttributes(errPathFileName, attr);

                    File.Copy(file, destDirName + Path.GetFileName(file), true);

                    errPathFileName = destDirName + Path.GetFileName(file);
                    attr = File.GetAttributes(errPathFileName);
                    attr = attr & ~FileAttributes.ReadOnly;
                    File.SetAttributes(errPathFileName, attr);
                }

                //ディレクトリのコピー（再帰を使用）
                string[] dirs = Directory.GetDirectories(sourceDirName);
                // Each subfolder is copied by a recursive call whose result is not checked, so a
                // failing subfolder shows its own message box while this call can still return
                // true.
                foreach (string dir in dirs)
                    CopyDirectory(dir, destDirName + Path.GetFileName(dir));
            }
            catch
            {
                MessageBox.Show("ファイルはコピーできませんでした。" + "\n" + "\n" + errPathFileName, Constants.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Stop);
                return false;
            }
            return true;
        }
    }
}
