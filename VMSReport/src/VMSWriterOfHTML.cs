/*
 * Writes the HTML report of one project folder. Run reads the folder through VMSReader, copies the
 * common HTML files into reportDir\Common, and writes reportDir\index.htm, a frame page holding
 * Report\ListLeft.htm (the node list) and Report\DetailRight.htm: the title, the description and,
 * per node in output order, its name, memo, option contents when marked "○", the chosen graphs
 * (copied into Report and linked) and the chosen tables and input data (CSV files shown as HTML
 * tables up to the node's row limit). Files named relative to the work folder are looked up there,
 * then in the original project folder; a missing one is logged to ErrorLog and skipped.
 */
using System;
using System.IO;
using System.Text;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic.FileIO;

namespace VMSReport
{
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class VMSWriterOfHTML
	{
		private string m_originalProjectPath;
		private string m_rootPath;
		private string m_reportDir;
		private string m_HTMLCommonFilesPath;
		private int m_maxWorkMemory;
		private MessageLog myLogMessage;

		public VMSWriterOfHTML(string originalProjectPath, string rootPath, string reportDir)
		{
			this.m_originalProjectPath = Constants.DeleteSlashMark(originalProjectPath);
			this.m_rootPath = Constants.DeleteSlashMark(rootPath);
			this.m_reportDir = Constants.DeleteSlashMark(reportDir);
			this.m_HTMLCommonFilesPath = "";
			this.m_maxWorkMemory = 60000000;
			this.myLogMessage = new MessageLog("C:\\vmsreport_log.txt");
		}

		public void SetHTMLCommonFilesPath(string strHTMLCommonFilesPath)
		{
			this.m_HTMLCommonFilesPath = Constants.DeleteSlashMark(strHTMLCommonFilesPath);
		}

		/// <summary>Of the environment values only the work memory is used: it caps the characters read from one CSV file.</summary>
		public void SetEnvList(string systemRoot, string systemCmd, string systemIcon, string systemTemp, int maxWorkMemory)
		{
			this.m_maxWorkMemory = maxWorkMemory;
		}

		public void SetLogFileName(string fileName)
		{
			myLogMessage.MessageLogStart(fileName);
		}

		public void Run()
		{
			VMSReader aReader = new VMSReader(m_rootPath);
			string strContentsPath = Path.Combine(m_reportDir, Constants.HTMLContentsFilesOutputPath);
			Directory.CreateDirectory(strContentsPath);
			if (Directory.Exists(m_HTMLCommonFilesPath))
			{
				Constants.CopyDirectory(m_HTMLCommonFilesPath, Path.Combine(m_reportDir, Constants.HTMLCommonFilesOutputPath));
			}

			StringBuilder aList = new StringBuilder("<ul>\n");
			StringBuilder aDetail = new StringBuilder();
			aDetail.Append("<h1>" + Html(aReader.ReportTitleDisplay) + "</h1>\n<p>" + Html(aReader.ReportDetailDisplay) + "</p>\n");
			string[] aContents = new string[Enum.GetValues(typeof(VMSColumn)).Length];
			for (int n = 0; n < aReader.IconInfoList.Length; n++)
			{
				if (!aReader.GetIconInfo(aReader.IconInfoList[n], ref aContents))
				{
					ErrorLog.WriteLine("アイコン情報は読み込めませんでした。" + aReader.IconInfoList[n]);
					continue;
				}
				aList.Append("<li><a href=\"" + Constants.HTMLContentsFileNameRight + "#node" + n + "\" target=\"right\">" + Html(aContents[(int)VMSColumn.Name]) + "</a></li>\n");
				aDetail.Append("<h2 id=\"node" + n + "\">" + Html(aContents[(int)VMSColumn.Name]) + "</h2>\n<p>" + Html(aContents[(int)VMSColumn.Memo]) + "</p>\n");
				if (aContents[(int)VMSColumn.OptionDisplay].Trim() == "○")
				{
					foreach (string strLine in aContents[(int)VMSColumn.OptionBase].Split('\n'))
					{
						string strFile = FindFile(strLine, new string[0]);
						aDetail.Append("<pre>" + Html(strFile == null ? strLine : File.ReadAllText(strFile, Constants.Enc)) + "</pre>\n");
					}
				}
				foreach (string strLine in Chosen(aContents[(int)VMSColumn.GraphDisplay]))
				{
					string strFile = FindFile(strLine, aContents[(int)VMSColumn.GraphBase].Split('\n'));
					if (strFile == null) continue;
					string strCopy = n + "_" + Path.GetFileName(strFile);
					File.Copy(strFile, Path.Combine(strContentsPath, strCopy), true);
					aDetail.Append("<p>" + Html(strLine) + "<br><img src=\"" + strCopy + "\"></p>\n");
				}
				int iMaxRows;
				if (!int.TryParse(aContents[(int)VMSColumn.MaxRows].Replace(",", ""), out iMaxRows)) iMaxRows = 1000;
				foreach (string strLine in Chosen(aContents[(int)VMSColumn.TableDisplay]))
				{
					AppendTable(aDetail, strLine, FindFile(strLine, aContents[(int)VMSColumn.TableBase].Split('\n')), iMaxRows);
				}
				foreach (string strLine in Chosen(aContents[(int)VMSColumn.InputDataDisplay]))
				{
					AppendTable(aDetail, strLine, FindFile(strLine, aContents[(int)VMSColumn.InputDataBase].Split('\n')), iMaxRows);
				}
			}
			aList.Append("</ul>\n");

			string strTitle = aReader.ReportTitleDisplay;
			WritePage(Path.Combine(strContentsPath, Constants.HTMLContentsFileNameLeft), strTitle, "<h3>" + Html(strTitle) + "</h3>\n" + aList);
			WritePage(Path.Combine(strContentsPath, Constants.HTMLContentsFileNameRight), strTitle, aDetail.ToString());
			File.WriteAllText(Path.Combine(m_reportDir, Constants.HTMLIndexFileName),
				"<html><head><meta http-equiv=\"Content-Type\" content=\"text/html; charset=Shift_JIS\"><title>" + Html(strTitle) + "</title></head>\n"
				+ "<frameset cols=\"25%,*\"><frame src=\"" + Constants.HTMLContentsFilesOutputPath + "/" + Constants.HTMLContentsFileNameLeft + "\" name=\"left\">"
				+ "<frame src=\"" + Constants.HTMLContentsFilesOutputPath + "/" + Constants.HTMLContentsFileNameRight + "\" name=\"right\"></frameset></html>\n", Constants.Enc);
			myLogMessage.WriteLine("HTMLレポートを作成しました：" + m_reportDir);
		}

		private static string[] Chosen(string strDisplay)
		{
			return strDisplay.Split(new char[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);
		}

		private static string Html(string s)
		{
			return s.Trim().Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("\"", "&quot;").Replace("\n", "<br>\n");
		}

		/// <summary>
		/// The file of a chosen entry: the path after Constants.KeywordPrefix in its base line, or
		/// the entry itself; null when it exists in neither project folder.
		/// </summary>
		private string FindFile(string strItem, string[] aBase)
		{
			string strPath = "";
			Constants.IsIn(strItem, aBase, ref strPath);
			if (strPath.Trim() == "") strPath = strItem;
			strPath = strPath.Trim().Replace('\\', Path.DirectorySeparatorChar);
			foreach (string strRoot in new string[] { m_rootPath, m_originalProjectPath })
			{
				string strFile = Path.IsPathRooted(strPath) ? strPath : Path.Combine(strRoot, strPath);
				if (strPath != "" && File.Exists(strFile)) return strFile;
			}
			if (strPath != "") ErrorLog.WriteLine("ファイルがありません。" + strPath);
			return null;
		}

		private void AppendTable(StringBuilder aDetail, string strItem, string strFile, int iMaxRows)
		{
			if (strFile == null) return;
			aDetail.Append("<p>" + Html(strItem) + "</p>\n<table border=\"1\">\n");
			long lRead = 0;
			using (TextFieldParser aParser = new TextFieldParser(strFile, Constants.Enc))
			{
				aParser.SetDelimiters(",");
				for (int row = 0; row <= iMaxRows && !aParser.EndOfData && lRead < m_maxWorkMemory; row++)
				{
					string[] aFields = aParser.ReadFields();
					string strCell = row == 0 ? "th" : "td";
					aDetail.Append("<tr>");
					foreach (string strField in aFields)
					{
						lRead += strField.Length;
						aDetail.Append("<" + strCell + ">" + Html(strField) + "</" + strCell + ">");
					}
					aDetail.Append("</tr>\n");
				}
			}
			aDetail.Append("</table>\n");
		}

		private void WritePage(string strFile, string strTitle, string strBody)
		{
			File.WriteAllText(strFile, "<html><head><meta http-equiv=\"Content-Type\" content=\"text/html; charset=Shift_JIS\"><title>" + Html(strTitle)
				+ "</title><link rel=\"stylesheet\" href=\"../" + Constants.HTMLCommonFilesOutputPath + "/report.css\"></head>\n<body>\n" + strBody + "</body></html>\n", Constants.Enc);
		}
	}
}
