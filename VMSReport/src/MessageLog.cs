/*
 * Keeps a per-instance text log. MessageLogStart points the instance at a file and deletes any old
 * copy. WriteLine echoes each line to the console, buffers it and appends the buffer to the file.
 * HasError reads the file back in the same Constants.Enc encoding. A line whose append fails stays
 * buffered and is written by the next successful append or by MessageLogEnd.
 */
using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;

namespace VMSReport
{
    class MessageLog
    {
        /// <summary>
        /// Holds lines accepted but not yet appended; a successful append empties it, so it is
        /// normally empty between calls.
        /// </summary>
        ArrayList msgArray;
        private string fileName;
        /// <summary>
        /// Counts every line given to WriteLine, not only errors; MessageLogStart zeroes it only
        /// after deleting an existing file.
        /// </summary>
        private int errorCount;

        /// <summary>コンストラクタ</summary>
        public MessageLog(string fileName)
        {
            MessageLogStart(fileName);
        }

        /// <summary>ログ開始</summary>
        public void MessageLogStart()
        {
            // Only the path is set here; the file appears on the first WriteLine because
            // FileMode.Append creates it.
            this.MessageLogStart(@"C:\vmsreport_log.txt");
        }
        /// <summary>ログ開始</summary>
        /// <param name="logFileName">ログファイル名＋フルパス</param>
        public void MessageLogStart(string logFileName)
        {
            msgArray = new ArrayList();
            fileName = logFileName;

            if (File.Exists(fileName))
            {
                // ファイルの削除
                try
                {
                    // Until the next WriteLine the file is absent, so in that window HasError
                    // reports true because its open fails.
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
        public void WriteLine(string msg)
        {
            Console.WriteLine(msg);

            // 文字列の一時メモリへの追加
            try
            {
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
                    // If the open throws, the new line stays in msgArray and goes out together
                    // with the next line whose open succeeds.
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
                    // Emptying the buffer after the write keeps lines already written from being
                    // appended again on the next call.
                    msgArray.Clear();
                }
                catch
                {
                }
            }

            return;
        }

        /// <summary>ログ終了</summary>
        public void MessageLogEnd()
        {
            try
            {
                // Lines are pending only after failed appends; WriteLine("") retries them and adds
                // one blank line, which HasError does not count.
                if (msgArray.Count >= 1)
                {
                    WriteLine("");
                }
                errorCount = 0;
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
            }
        }

        public int MessageLogCount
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
        public bool HasError()
        {
            FileStream fs;
            try
            {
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
                    // Blank lines are skipped and reading stops at the second non-blank line;
                    // lines "a", "", "b" give i = 2 and true, while a lone "a" gives false.
                    if (s.Trim() != "")
                    {
                        i++;
                    }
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
