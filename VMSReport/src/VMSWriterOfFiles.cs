/*
 * Writes keyword-delimited text settings files under one root directory for COM or .NET callers.
 * The root path is set once through the constructor or SetRootPath, and every file path is then
 * built as root + the directory separator + name. The common-option and output-order writers can pass through
 * Constants.BackupFileProcessor first, and the common-file overloads also store the file name in
 * Constants. Each value goes between a begin line and an end line made from
 * Constants.KeywordPrefix, a keyword and KeywordBegin or KeywordEnd. Failures come back as false
 * rather than as exceptions.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace VMSReport
{
	/// <summary>
	/// AutoDual exposes this class to COM through a dual interface, so its public methods and
	/// properties can be called by late- and early-bound COM clients.
	/// </summary>
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class VMSWriterOfFiles
	{
		/// <summary>
		/// Directory that all written and cleared files are joined to; the default constructor
		/// leaves it as "" until SetRootPath is called.
		/// </summary>
		private string m_rootPath;
		private MessageLog myLogMessage;
		private string logFileName;          // for Log

		/// <summary>
		/// With an empty root, Directory.Exists("") is false, so the Output methods that check the
		/// directory show the error box and return false until SetRootPath supplies a real path.
		/// </summary>
		public VMSWriterOfFiles()
		{
			this.m_rootPath = "";
			this.logFileName = "C:\\vmsreport_log.txt";
			this.myLogMessage = new MessageLog(logFileName);
		}
		public VMSWriterOfFiles(string strRootPath)
		{
			this.SetRootPath(strRootPath);
			this.logFileName = "C:\\vmsreport_log.txt";
			this.myLogMessage = new MessageLog(logFileName);
		}

		/// <summary>
		/// The stored path goes through Constants.DeleteSlashMark because later code always adds
		/// its own "\\" separator.
		/// </summary>
		public void SetRootPath( string strRootPath )
		{
			this.m_rootPath = Constants.DeleteSlashMark(strRootPath);
		}

		public string GetRootPath()
		{
			return this.m_rootPath;
		}

		/// <summary>
		/// Deletes the common settings file, its backup and the output-order file, but leaves icon
		/// files and any ".display" common file in place. Any exception returns false, and files
		/// deleted before it stay deleted.
		/// </summary>
		public bool CommonOptionClear()
		{
			try 
			{
				string tmpString = m_rootPath + Path.DirectorySeparatorChar + Constants.CommonOptionFileName;
				if (File.Exists(tmpString) ) 
				{
					File.Delete(tmpString);
				}
				if (File.Exists(tmpString + Constants.BackupFileExtension) ) 
				{
					File.Delete(tmpString + Constants.BackupFileExtension);
				}
				tmpString = m_rootPath + Path.DirectorySeparatorChar + Constants.IconOutputOrderFileName;
				if (File.Exists(tmpString) ) 
				{
					File.Delete(tmpString);
				}
			}
			catch
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// The name is stored in Constants rather than on this instance, so it stays in effect for
		/// later calls and for the CommonOptionFileName property.
		/// </summary>
		public bool CommonOptionClear( string commonFileName)
		{
			Constants.CommonOptionFileName = commonFileName;
			return CommonOptionClear();
		}
		/// <summary>
		/// Sets the shared common file name, then writes through the same path as the
		/// three-argument overload.
		/// </summary>
		public bool OutputCommonOption( string commonFileName, string reportTitle, string reportDetail, bool backupFlag)
		{
			Constants.CommonOptionFileName = commonFileName;
			return OutputCommonOption( reportTitle, reportDetail, backupFlag);
		}
		public bool OutputCommonOption( string reportTitle, string reportDetail, bool backupFlag )
		{
			// Writes the ordinary common file, not the ".display" variant.
			return OutputCommonOption( reportTitle,  reportDetail, backupFlag, false );
		}
		public bool OutputCommonOption( string reportTitle, string reportDetail, bool backupFlag, bool displayFlag )
		{
			// The directory check comes before any backup or write, so a missing root changes
			// nothing on disk.
			if ( !Directory.Exists(m_rootPath) )  
			{
				MessageBox.Show("指定したパスは存在しません。", Constants.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
				return false;
			}

			FileStream fileStream;
			StreamWriter streamWriter;
			string tmpFileName;
			
			if ( displayFlag )
			{
				// For example, a CommonOptionFileName of "common.txt" gives "common.txt.display"
				// under the root.
				tmpFileName = m_rootPath + Path.DirectorySeparatorChar + Constants.CommonOptionFileName + ".display";
			}
			else
			{
				tmpFileName = m_rootPath + Path.DirectorySeparatorChar + Constants.CommonOptionFileName;
			}
			// The backup step runs before the FileMode.Create open, which truncates any existing
			// file.
			Constants.BackupFileProcessor( tmpFileName, backupFlag );

			try {
				fileStream = new FileStream( tmpFileName, FileMode.Create, FileAccess.Write);
				streamWriter = new StreamWriter( fileStream, Constants.Enc);
				string strBuffer;
				
				// The header already ends in "\n" and WriteLine adds another, so a blank line
				// follows it.
				strBuffer = "// 全体設定ファイル\n";
				streamWriter.WriteLine( strBuffer);

				// Each section is a begin line, the raw value and an end line; a value containing
				// newlines spans several lines between the markers.
				strBuffer = Constants.KeywordPrefix + Constants.ReportTitle + Constants.KeywordBegin;
				streamWriter.WriteLine( strBuffer);
				streamWriter.WriteLine( reportTitle);
				strBuffer = Constants.KeywordPrefix + Constants.ReportTitle + Constants.KeywordEnd;
				streamWriter.WriteLine( strBuffer);
				
				strBuffer = Constants.KeywordPrefix + Constants.ReportDetail + Constants.KeywordBegin;
				streamWriter.WriteLine( strBuffer);
				streamWriter.WriteLine( reportDetail);
				strBuffer = Constants.KeywordPrefix + Constants.ReportDetail + Constants.KeywordEnd;
				streamWriter.WriteLine( strBuffer);

				streamWriter.Close(); 
				fileStream.Close();
			} 
			catch(Exception e) 
			{
				// Errors here go to the console only, and the caller just sees false.
				Console.WriteLine(e.Message);
				return false;
			}
			return true;
		}
		/// <summary>
		/// Writes the base icon file, named pathNodeNameBase plus Constants.IconFileExtension.
		/// dataMaxRows is accepted but not written to this file.
		/// </summary>
		public bool OutputIconOption( string pathNodeNameBase, string iconName, string iconMemoBase, string iconOptionDefinition, 
			string iconGraph, string iconOutputTable, string iconInputData, string dataMaxRows, bool backupFlag)
		{
			if ( !Directory.Exists(m_rootPath) )  
			{
				MessageBox.Show("指定したパスは存在しません。", Constants.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
				return false;
			}

			FileStream fileStream = null;
			StreamWriter streamWriter;
			string tmpFileName = m_rootPath + Path.DirectorySeparatorChar + pathNodeNameBase + Constants.IconFileExtension;
			// The caller's backupFlag is overridden, so BackupFileProcessor is always passed false
			// for icon files.
			backupFlag = false;
			Constants.BackupFileProcessor( tmpFileName, backupFlag );

			try 
			{
				fileStream = new FileStream( tmpFileName, FileMode.Create, FileAccess.Write);
				streamWriter = new StreamWriter( fileStream, Constants.Enc);
				streamWriter.WriteLine( "// アイコン毎の設定ファイル\n\n// 基本情報\n");

				string strBuffer;
				
				strBuffer = Constants.KeywordPrefix + Constants.IconPathFileName + Constants.KeywordBegin;
				streamWriter.WriteLine( strBuffer);
				streamWriter.WriteLine( pathNodeNameBase);
				strBuffer = Constants.KeywordPrefix + Constants.IconPathFileName + Constants.KeywordEnd;
				streamWriter.WriteLine( strBuffer);

				strBuffer = Constants.KeywordPrefix + Constants.IconTitle + Constants.KeywordBegin;
				streamWriter.WriteLine( strBuffer);
				streamWriter.WriteLine( iconName);
				strBuffer = Constants.KeywordPrefix + Constants.IconTitle + Constants.KeywordEnd;
				streamWriter.WriteLine( strBuffer);
				
				strBuffer = Constants.KeywordPrefix + Constants.IconMemo + Constants.KeywordBegin;
				streamWriter.WriteLine( strBuffer);
				streamWriter.WriteLine( iconMemoBase);
				strBuffer = Constants.KeywordPrefix + Constants.IconMemo + Constants.KeywordEnd;
				streamWriter.WriteLine( strBuffer);

				strBuffer = Constants.KeywordPrefix + Constants.IconOptionDefinitionBase + Constants.KeywordBegin;
				streamWriter.WriteLine( strBuffer);
				streamWriter.WriteLine( iconOptionDefinition);
				strBuffer = Constants.KeywordPrefix + Constants.IconOptionDefinitionBase + Constants.KeywordEnd;
				streamWriter.WriteLine( strBuffer);
				
				strBuffer = Constants.KeywordPrefix + Constants.IconGraphBase + Constants.KeywordBegin;
				streamWriter.WriteLine( strBuffer);
				// Graph, table and input-data values are trimmed of surrounding whitespace, while
				// the title, memo and option text are written as given.
				streamWriter.WriteLine( iconGraph.Trim());
				strBuffer = Constants.KeywordPrefix + Constants.IconGraphBase + Constants.KeywordEnd;
				streamWriter.WriteLine( strBuffer);
				
				strBuffer = Constants.KeywordPrefix + Constants.IconOutputTableBase + Constants.KeywordBegin;
				streamWriter.WriteLine( strBuffer);
				streamWriter.WriteLine( iconOutputTable.Trim());
				strBuffer = Constants.KeywordPrefix + Constants.IconOutputTableBase + Constants.KeywordEnd;
				streamWriter.WriteLine( strBuffer);

				strBuffer = Constants.KeywordPrefix + Constants.IconInputDataBase + Constants.KeywordBegin;
				streamWriter.WriteLine( strBuffer);
				streamWriter.WriteLine( iconInputData.Trim());
				strBuffer = Constants.KeywordPrefix + Constants.IconInputDataBase + Constants.KeywordEnd;
				streamWriter.WriteLine( strBuffer);

				streamWriter.Close(); 
				fileStream.Close();
			} 
			catch(Exception e) 
			{
				// Unlike the common and order writers, icon-file errors go to ErrorLog.
				ErrorLog.WriteLine(e.Message);
				if (fileStream != null) fileStream.Close();
				return false;
			}
			return true;
		}

		/// <summary>
		/// Writes the base icon file first, then a separate display file named with
		/// Constants.IconDisplayFileExtension. The display memo, display fields, max rows and last
		/// order go only to the display file.
		/// </summary>
		public bool OutputIconOption( string pathNodeNameBase, string iconName, string iconMemo, string iconMemoBase, 
									  string iconOptionDefinition, string iconGraph, string iconOutputTable, string iconInputData, 
									  string dataMaxRows,
									  string iconOptionDefinitionDisplay, string iconGraphDisplay, string iconOutputTableDisplay, 
									  string iconInputDataDisplay, string iconLastOrder, bool backupFlag)
		{
			// If the base file fails, the method returns before touching the display file, so a
			// display file is never written without its base.
			if ( !OutputIconOption( pathNodeNameBase, iconName, iconMemoBase, iconOptionDefinition, 
									iconGraph, iconOutputTable, iconInputData, dataMaxRows, backupFlag ) )
			{
				return false; 
			}
			
			FileStream fileStream = null;
			StreamWriter streamWriter;
			// No directory check or BackupFileProcessor call happens here; the base write above
			// has already checked the root.
			string tmpFileName = m_rootPath + Path.DirectorySeparatorChar + pathNodeNameBase + Constants.IconDisplayFileExtension;

			try 
			{
				fileStream = new FileStream( tmpFileName, FileMode.Create, FileAccess.Write);
				streamWriter = new StreamWriter( fileStream, Constants.Enc);
				streamWriter.WriteLine( "\n\n// 表示用情報\n");
				
				string strBuffer;
				
				strBuffer = Constants.KeywordPrefix + Constants.IconMemo + Constants.KeywordBegin;
				streamWriter.WriteLine( strBuffer);
				streamWriter.WriteLine( iconMemo);
				strBuffer = Constants.KeywordPrefix + Constants.IconMemo + Constants.KeywordEnd;
				streamWriter.WriteLine( strBuffer);

				strBuffer = Constants.KeywordPrefix + Constants.IconOptionDefinitionDisplay + Constants.KeywordBegin;
				streamWriter.WriteLine( strBuffer);
				streamWriter.WriteLine( iconOptionDefinitionDisplay);
				strBuffer = Constants.KeywordPrefix + Constants.IconOptionDefinitionDisplay + Constants.KeywordEnd;
				streamWriter.WriteLine( strBuffer);
				
				strBuffer = Constants.KeywordPrefix + Constants.IconGraphDisplay + Constants.KeywordBegin;
				streamWriter.WriteLine( strBuffer);
				streamWriter.WriteLine( iconGraphDisplay);
				strBuffer = Constants.KeywordPrefix + Constants.IconGraphDisplay + Constants.KeywordEnd;
				streamWriter.WriteLine( strBuffer);
				
				strBuffer = Constants.KeywordPrefix + Constants.IconOutputTableDisplay + Constants.KeywordBegin;
				streamWriter.WriteLine( strBuffer);
				streamWriter.WriteLine( iconOutputTableDisplay);
				strBuffer = Constants.KeywordPrefix + Constants.IconOutputTableDisplay + Constants.KeywordEnd;
				streamWriter.WriteLine( strBuffer);

				strBuffer = Constants.KeywordPrefix + Constants.IconInputDataDisplay + Constants.KeywordBegin;
				streamWriter.WriteLine( strBuffer);
				streamWriter.WriteLine( iconInputDataDisplay);
				strBuffer = Constants.KeywordPrefix + Constants.IconInputDataDisplay + Constants.KeywordEnd;
				streamWriter.WriteLine( strBuffer);

				strBuffer = Constants.KeywordPrefix + Constants.IconDataMaxRows + Constants.KeywordBegin;
				streamWriter.WriteLine( strBuffer);
				// Thousands separators are stripped, so "1,000" is written as "1000".
				streamWriter.WriteLine( dataMaxRows.Replace(",", ""));
				strBuffer = Constants.KeywordPrefix + Constants.IconDataMaxRows + Constants.KeywordEnd;
				streamWriter.WriteLine( strBuffer);

				strBuffer = Constants.KeywordPrefix + Constants.IconLastOrder + Constants.KeywordBegin;
				streamWriter.WriteLine( strBuffer);
				streamWriter.WriteLine( iconLastOrder);
				strBuffer = Constants.KeywordPrefix + Constants.IconLastOrder + Constants.KeywordEnd;
				streamWriter.WriteLine( strBuffer);

				streamWriter.Close(); 
				fileStream.Close();
			} 
			catch(Exception e) 
			{
				ErrorLog.WriteLine(e.Message);
				if (fileStream != null) fileStream.Close();
				return false;
			}
			return true;
		}
		/// <summary>
		/// Writes one line per array entry, in array order, after the header line; an empty array
		/// leaves only the header. No directory check is made, so a missing root shows up only as
		/// the exception path returning false.
		/// </summary>
		public bool OutputIconOrder( string[] iconOrderInfo, bool backupFlag)
		{
			FileStream fileStream = null;
			StreamWriter streamWriter;
			string tmpFileName = m_rootPath + Path.DirectorySeparatorChar + Constants.IconOutputOrderFileName;
			Constants.BackupFileProcessor(tmpFileName, backupFlag);
			try 
			{
				fileStream = new FileStream( tmpFileName, FileMode.Create, FileAccess.Write);
				streamWriter = new StreamWriter( fileStream, Constants.Enc);
				streamWriter.WriteLine( "// 出力順ファイル\n");
				foreach ( string iconOrder in iconOrderInfo )
				{
					streamWriter.WriteLine( iconOrder );
				}
				streamWriter.Close(); 
				fileStream.Close();
			} 
			catch(Exception e) 
			{
				Console.WriteLine(e.Message);
				if (fileStream != null) fileStream.Close();
				return false;
			}
			return true;
		}
		/// <summary>
		/// The following read-only properties expose shared Constants values to callers, which lets
		/// a COM client reproduce the file names and markers.
		/// </summary>
		public string CommonOptionFileName
		{	
			get
			{
				return Constants.CommonOptionFileName;
			}
		}
		public string OutputFileName
		{	
			get
			{
				return Constants.IconOutputOrderFileName;
			}
		}
		public string IconFileExtension
		{	
			get
			{
				return Constants.IconFileExtension;
			}
		}
		public string BackupFileExtension
		{	
			get
			{
				return Constants.BackupFileExtension;
			}
		}
		/// <summary>
		/// Returns the keyword prefix that starts every section marker line.
		/// </summary>
		public string Delimiter
		{	
			get
			{
				return Constants.KeywordPrefix;
			}
		}
	}
}
