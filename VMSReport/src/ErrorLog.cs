/*
 * Keeps one process-wide error log in static fields. ErrorLogStart picks a fixed file name inside
 * a folder and deletes any old copy. WriteLine echoes, buffers and appends each line in
 * Constants.Enc, and HasError reads the file back. Lines whose append fails stay buffered until
 * the next successful append or ErrorLogEnd. Constants.BackupFileProcessor reports its failures
 * here.
 */
using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;

namespace VMSReport
{
    public class ErrorLog
    {
        /// <summary>
        /// These fields are static, so every caller shares one buffer, file name and counter; the
        /// buffer and name stay null and the counter zero until ErrorLogStart runs.
        /// </summary>
        static ArrayList msgArray;
        private static string fileName;
        private static int errorCount;

        /// <summary>ログ開始</summary>
        public static void ErrorLogStart()
        {
            // Passing C: yields C:\vmsreporting_error_log.txt; the folder argument is joined with
            // the directory separator, so it is expected without a trailing one, which
            // Constants.DeleteSlashMark can remove.
            ErrorLog.ErrorLogStart("C:");
        }
        /// <summary>ログ開始</summary>
        public static void ErrorLogStart(string filePath)
        {
            msgArray = new ArrayList();
            fileName = filePath + Path.DirectorySeparatorChar + "vmsreporting_error_log.txt";

            if (File.Exists(fileName))
            {
                // ファイルの削除
                try
                {
                    File.Delete(fileName);
                    errorCount = 0;
                }
                catch
                {
                    Console.WriteLine("ログファイルはクリアできませんでした。");
                }
            }

            return;
        }

        /// <summary>文字列を一行メモリに書き加える</summary>
        /// <param name="msg">書き加える文字列</param>
        public static void WriteLine(string msg)
        {
            Console.WriteLine(msg);

            // 文字列の一時メモリへの追加
            try
            {
                // Before ErrorLogStart msgArray is null, so Add throws, the message goes only to
                // the console and nothing reaches a file.
                msgArray.Add(msg);
                errorCount++;
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
                return;
            }

            // ファイルに文字列を書き込む
            if (msgArray.Count >= 1)
            {
                FileStream fileStream;
                try
                {
                    // Append mode creates the file if needed; if the open fails, the line stays
                    // buffered for the next call.
                    fileStream = new FileStream(fileName, FileMode.Append);
                }
                catch (Exception e)
                {
                    Console.WriteLine(e.Message);
                    return;
                }
                try
                {
                    StreamWriter sw = new StreamWriter(fileStream, Constants.Enc);
                    foreach (Object o in msgArray)
                    {
                        string s = o.ToString();
                        sw.WriteLine(s);
                    }

                    sw.Close();
                    fileStream.Close();
                    msgArray.Clear();
                }
                catch
                {
                }
            }

            return;
        }

        /// <summary>ログ終了</summary>
        public static void ErrorLogEnd()
        {
            try
            {
                // Pending lines exist only after failed appends; flushing them adds a blank line,
                // and then the counter is reset.
                if (msgArray.Count >= 1)
                {
                    ErrorLog.WriteLine("");
                }
                errorCount = 0;
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
            }
        }

        public static int ErrorLogCount
        {
            get
            {
                return errorCount;
            }
            set
            {
                errorCount = value;
            }
        }

        /// <summary>エラーの発生状態確認</summary>
        /// <returns>true: エラーの記録あり</returns>
        public static bool HasError()
        {
            FileStream fs;
            try
            {
                // A missing, locked or never-named file makes the open throw, and that is reported
                // as an error being present.
                fs = new FileStream(fileName, FileMode.Open);
            }
            catch
            {
                return true;
            }

            try
            {
                // ファイルから読み込む
                StreamReader sr = new StreamReader(fs, Constants.Enc);
                int i = 0;
                string s;
                while (!sr.EndOfStream)
                {
                    s = sr.ReadLine();
                    if (s.Trim() != "")
                    {
                        i++;
                    }
                    // Two non-blank lines are enough to answer, so reading stops there; one
                    // non-blank line or none gives false.
                    if (i >= 2)
                    {
                        break;
                    }
                }
                sr.Close();
                fs.Close();

                if (i <= 1)
                {
                    return false;
                }
                else
                {
                    return true;
                }
            }
            catch
            {
                return true;
            }
        }
    }
}
