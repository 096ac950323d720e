/*
 * Loads one project folder into a report header and an ordered list of node names, then answers
 * per-node queries from the node files. SetRootPath drives the load: GetCommonInfo reads the title
 * and description from the common option file and its ".display" twin, and GetInfoList collects
 * node names through ExtractFileList and orders them by the output-order file. GetIconInfo takes
 * one name from IconInfoList and fills a caller-supplied string array by slot index, choosing one
 * of three branches from which of the node's files exist. The two branches without a backup file
 * also pass the base sections through CorrectRelationPath. State is the root path, the four report
 * strings and the node-name array, all reloaded by SetRootPath, plus the common option file name,
 * which the two-argument constructor stores on Constants.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.IO;

namespace VMSReport
{
    /// <summary>
    /// The AutoDispatch class interface lets script hosts reach the public members by name through
    /// late binding. COM activation uses the constructor without arguments; the constructors with
    /// arguments load a folder at once.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(ClassInterfaceType.AutoDispatch)]
    public class VMSReader
    {
        //=================================================================
        //    ＣＯＭインターフェース情報
        //
        //        VMSReaderコンポーネント
        //        　及びＶＢスクリプトから直接呼ばれる
        //=================================================================
        #region ＣＯＭインターフェース

        //=========================================
        //  メンバ変数
        //=========================================
        private string m_rootPath;                                         //アイコン情報が格納されている対象パス
        /// <summary>
        /// Node names relative to the root folder, without the node extension, e.g. "vdmNode01" or
        /// "a.module\vdmNode02"; GetInfoList fills it in output order and GetIconInfo takes one of
        /// them as its key.
        /// </summary>
        private string[] m_resultIconInfoList;                             //アイコン情報ファイルの一覧（パスはない）
        /// <summary>
        /// Title and description come from the common option file; the two Display fields below
        /// come from its ".display" twin and fall back to these when empty.
        /// </summary>
        private string m_ReportTitle;
        private string m_ReportDetail;
        private string m_ReportTitleDisplay;
        private string m_ReportDetailDisplay;

        //=========================================
        //　初期化のメンバ関数
        //=========================================
        //●ＣＯＭから呼ばれるコンストラクタ
        public VMSReader()
        {
            // Nothing is read until SetRootPath is called; until then IconInfoList is an empty
            // array and every report string is empty.
            this.m_rootPath = "";
            this.m_resultIconInfoList = new string[0];
            m_ReportTitle = "";
            m_ReportDetail = "";
            m_ReportTitleDisplay = "";
            m_ReportDetailDisplay = "";
        }

        //●このＤＬＬ内で使われるコンストラクタ
        public VMSReader(string strRootPath)
        {
            // Loads the folder immediately through SetRootPath.
            this.SetRootPath(strRootPath);
        }
        //●このＤＬＬ内で使われるコンストラクタ
        public VMSReader(string strRootPath, string commonFileName)
        {
            // CommonOptionFileName is assigned on Constants, not on this instance, so it is in
            // place before SetRootPath reads the common file and stays in effect for readers
            // created later.
            Constants.CommonOptionFileName = commonFileName;
            this.SetRootPath(strRootPath);
        }

        //●ルートパスをセットする
        public void SetRootPath(string strRootPath)
        {
            // The path goes through Constants.DeleteSlashMark before it is stored, because every
            // other method appends "\" and a file name to it. The header is read first, then the
            // node list; both steps return a success flag that is ignored here, so a caller sees a
            // failed load only through the report strings and IconInfoList.
            m_rootPath = Constants.DeleteSlashMark(strRootPath);

            //共通情報の取得
            this.GetCommonInfo();

            //アイコン一覧の生成
            this.GetInfoList();
        }

        //●ルートパスを返す
        public string GetRootPath()
        {
            return m_rootPath;
        }

        //●このＤＬＬ内でタイトルをセットする
        public string ReportTitle
        {
            // A value assigned here lasts only until the next SetRootPath with a non-empty path,
            // because GetCommonInfo clears and rereads all four report strings.
            set
            {
                m_ReportTitle = value;
            }
            get
            {
                return m_ReportTitle;
            }
        }

        //●このＤＬＬ内で表示用タイトルをセットする
        public string ReportTitleDisplay
        {
            set
            {
                m_ReportTitleDisplay = value;
            }
            get
            {
                return m_ReportTitleDisplay;
            }
        }

        //●このＤＬＬ内で説明をセットする
        public string ReportDetail
        {
            set
            {
                m_ReportDetail = value;
            }
            get
            {
                return m_ReportDetail;
            }
        }

        //●このＤＬＬ内で表示用説明をセットする
        public string ReportDetailDisplay
        {
            set
            {
                m_ReportDetailDisplay = value;
            }
            get
            {
                return m_ReportDetailDisplay;
            }
        }

        //●共通情報ファイルの情報を取得してセット
        private bool GetCommonInfo()
        {
            // With no folder set, returns before the clearing below, so values from an earlier
            // folder or from the setters are kept.
            if (m_rootPath == "")
            {
                return false;
            }

            // Cleared first so that a key missing from the new folder's files cannot leave a value
            // from a previously loaded folder.
            m_ReportTitle = "";
            m_ReportDetail = "";
            m_ReportTitleDisplay = "";
            m_ReportDetailDisplay = "";

            System.IO.FileStream commonStream = null;
            System.IO.StreamReader commonReader;
            string strPath;
            string strTemp = "";

            // The base file is optional: if it is absent, the title and description stay empty and
            // only the ".display" file can supply values.
            strPath = GetRootPath() + Path.DirectorySeparatorChar + Constants.CommonOptionFileName;

            // データ抽出
            if (System.IO.File.Exists(strPath))
            {
                try
                {
                    // Opened for reading only, so a read-only file or one another program holds
                    // open for reading can still be read.
                    commonStream = new System.IO.FileStream(strPath, System.IO.FileMode.Open, System.IO.FileAccess.Read);

                    // ExtractContentsByKeyword reads through the StreamReader, so each keyword
                    // search rewinds the stream and wraps it in a new reader; reusing the old
                    // reader after Seek could return text still held in its buffer instead of the
                    // file start.
                    commonStream.Seek(0, System.IO.SeekOrigin.Begin);
                    commonReader = new System.IO.StreamReader(commonStream, Constants.Enc);
                    if (Constants.ExtractContentsByKeyword(Constants.ReportTitle, ref strTemp, commonReader) == true)
                    {
                        m_ReportTitle = strTemp;
                    }

                    commonStream.Seek(0, System.IO.SeekOrigin.Begin);
                    commonReader = new System.IO.StreamReader(commonStream, Constants.Enc);
                    if (Constants.ExtractContentsByKeyword(Constants.ReportDetail, ref strTemp, commonReader) == true)
                    {
                        m_ReportDetail = strTemp;
                    }
                    // Closing the reader also closes the FileStream under it, so the second Close
                    // has nothing left to do.
                    commonReader.Close();
                    commonStream.Close();
                }
                catch
                {
                    // Returning here skips the display file and the fallbacks below, so the
                    // display strings stay empty even when the base title was already read.
                    if (commonStream != null) commonStream.Close();
                    return false;
                }
            }

            // The display twin is the base file name with ".display" appended (a name X becomes
            // X.display); its values go only into the Display fields.
            strPath = GetRootPath() + Path.DirectorySeparatorChar + Constants.CommonOptionFileName + ".display";

            // データ抽出
            if (System.IO.File.Exists(strPath))
            {
                try
                {
                    commonStream = new System.IO.FileStream(strPath, System.IO.FileMode.Open, System.IO.FileAccess.Read);

                    commonStream.Seek(0, System.IO.SeekOrigin.Begin);
                    commonReader = new System.IO.StreamReader(commonStream, Constants.Enc);
                    if (Constants.ExtractContentsByKeyword(Constants.ReportTitle, ref strTemp, commonReader) == true)
                    {
                        m_ReportTitleDisplay = strTemp;
                    }

                    commonStream.Seek(0, System.IO.SeekOrigin.Begin);
                    commonReader = new System.IO.StreamReader(commonStream, Constants.Enc);
                    if (Constants.ExtractContentsByKeyword(Constants.ReportDetail, ref strTemp, commonReader) == true)
                    {
                        m_ReportDetailDisplay = strTemp;
                    }

                    commonReader.Close();
                    commonStream.Close();
                }
                catch
                {
                    if (commonStream != null) commonStream.Close();
                    return false;
                }
            }

            //対象ファイルがない場合は、通常情報から取る
            if (m_ReportDetailDisplay == "")
            {
                // Each field falls back on its own: a missing display file, a missing key or an
                // empty value all yield the base value. Example: base title "Sales" with no
                // display file gives ReportTitleDisplay "Sales". An empty base value leaves both
                // empty.
                m_ReportDetailDisplay = m_ReportDetail;
            }

            //対象ファイルがない場合は、通常情報から取る
            if (m_ReportTitleDisplay == "")
            {
                m_ReportTitleDisplay = m_ReportTitle;
            }

            return true;
        }

        //●   アイコン情報ファイルの一覧を作成して取得する
        private bool GetInfoList()
        {
            // Builds m_resultIconInfoList in two steps: collect every node file under the root
            // into vdmList, then read the optional output-order file into orderList and merge the
            // two so listed names come first.
            int i;
            int nextSlot;
            FileStream orderStream = null;
            StreamReader orderReader;
            string strTempData;

            var vdmList = new string[0];
            var orderList = new string[0];

            //アイコン一覧を空にしておく
            m_resultIconInfoList = new string[0];

            //パスがセットされていない場合は、空（エラー）を返す
            if (m_rootPath == "")
            {
                return false;
            }

            var fileNameList = new System.Collections.ArrayList();

            // アイコンファイルの一覧を作る
            if (!ExtractFileList(GetRootPath(), ref fileNameList))
            {
                // ExtractFileList returns false when a file path cannot be trimmed to the root,
                // and the list stays empty. Exceptions from Directory.GetFiles or GetDirectories,
                // such as a missing folder, are not caught here and reach the caller of
                // SetRootPath.
                return false;
            }

            // A folder with no node files counts as a failure; IconInfoList stays an empty array.
            if (fileNameList.Count <= 0)
            {
                return false;
            }

            // The names are copied into a plain array before the ArrayList is cleared and reused
            // for the order file's lines.
            vdmList = new string[fileNameList.Count];
            for (i = 0; i < fileNameList.Count; ++i)
            {
                strTempData = fileNameList[i].ToString();

                // 割付情報へ
                vdmList[i] = strTempData;
            }

            // 割付情報をクリア
            fileNameList.Clear();

            // 割付ファイルが存在する場合
            strTempData = GetRootPath() + Path.DirectorySeparatorChar + Constants.IconOutputOrderFileName;
            // The order file is optional; without it orderList is empty and the result keeps the
            // order in which ExtractFileList found the files.
            if (System.IO.File.Exists(strTempData))
            {
                //「割付設定」ファイルを開いて、割付情報配列に読み込む
                try
                {
                    orderStream = new System.IO.FileStream(strTempData, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                    orderReader = new System.IO.StreamReader(orderStream, Constants.Enc);

                    // Each line is trimmed and blank lines are skipped; only lines longer than two
                    // characters are checked for a leading "//", so a line of exactly "//" is kept
                    // as a name.
                    while (!(orderReader.EndOfStream))
                    {
                        strTempData = orderReader.ReadLine();
                        strTempData = strTempData.Trim();

                        if (strTempData.Trim() == "")
                        {
                            continue;
                        }

                        if (strTempData.Length > 2)
                        {
                            if (strTempData.Substring(0, 2) == "//")
                            {
                                continue;
                            }
                        }

                        // Order lines are kept even when no node file has that name; the merge
                        // below drops them.
                        fileNameList.Add(strTempData);
                    }

                    orderReader.Close();
                    orderStream.Close();
                }
                catch
                {
                    // A read failure returns before the merge, so IconInfoList stays the empty
                    // array set at the top.
                    if (orderStream != null) orderStream.Close();
                    return false;
                }
            }

            // 割付情報ファイルの一覧へ
            orderList = new string[fileNameList.Count];
            for (i = 0; i < fileNameList.Count; ++i)
            {
                orderList[i] = fileNameList[i].ToString();
            }

            try
            {
                // アイコン情報一覧用にセット
                m_resultIconInfoList = new string[vdmList.Length];
                // nextSlot is the next free slot. Example, assuming Constants.IsIn matches equal names:
                // files vdmNodeA, vdmNodeB, vdmNodeC and order lines vdmNodeC, vdmNodeX, vdmNodeA
                // give vdmNodeC, vdmNodeA, vdmNodeB; listed names that exist come first in
                // order-file order, vdmNodeX is dropped, and unlisted files follow.
                nextSlot = 0;

                // 割付が先にある場合
                for (i = 0; i < orderList.Length; ++i)
                {
                    // An order line that appears twice takes a slot only the first time, so nextSlot
                    // cannot run past the array end.
                    if (Constants.IsIn(orderList[i], vdmList) == true && Array.IndexOf(m_resultIconInfoList, orderList[i], 0, nextSlot) < 0)
                    {
                        m_resultIconInfoList[nextSlot++] = orderList[i];
                    }
                }

                // ファイル一覧の、割付にない分
                for (i = 0; i < vdmList.Length; ++i)
                {
                    // Names missing from the order file keep the order in which ExtractFileList
                    // found them.
                    if (Constants.IsIn(vdmList[i], orderList) == false)
                    {
                        m_resultIconInfoList[nextSlot++] = vdmList[i];
                    }
                }
            }

            catch (System.Exception ex)
            {
                // Unlike the other failures in this class, this one shows a modal Windows Forms
                // message box, which blocks the calling script until dismissed; the list is left
                // with the slots filled so far and null in the rest.
                System.Windows.Forms.MessageBox.Show("Class Reader\n\n" + ex.Message, Constants.MessageTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop);
                return false;
            }

            return true;
        }

        //● 指定フォルダ直下のアイコンファイルのファイル名を列挙
        private bool ExtractFileList(string currentDirectory, ref System.Collections.ArrayList list)
        {
            // Lists files matching "vdmNode*" plus the node extension directly in
            // currentDirectory; the recursion below covers subfolders. Names are cut relative to
            // m_rootPath, not currentDirectory, so root\a.module\vdmNode01 plus the extension
            // yields "a.module\vdmNode01".
            var files = Directory.GetFiles(currentDirectory, "vdmNode*" + Constants.IconFileExtension);
            foreach (var file in files)
            {
                try
                {
                    string trimmedData;
                    // A file path must be longer than the root path plus its separator; otherwise
                    // the whole listing stops with false.
                    if (file.Length >= m_rootPath.Length + 1)
                    {
                        // 先頭の「指定フォルダ」部分を覗く
                        trimmedData = file.Substring(m_rootPath.Length + 1);
                    }
                    else
                    {
                        return false;
                    }

                    // Files whose relative name contains the common option or order file name are
                    // skipped even when they match the node pattern; this is a substring test on
                    // the whole relative path, folder included.
                    if (!trimmedData.Contains(Constants.CommonOptionFileName) &&
                        !trimmedData.Contains(Constants.IconOutputOrderFileName))
                    {
                        // The extension is cut by its length, so appending IconFileExtension to
                        // the stored name rebuilds the file name that GetIconInfo opens.
                        list.Add(trimmedData.Substring(0, trimmedData.Length - Constants.IconFileExtension.Length));
                    }
                }
                catch
                {
                    return false;
                }
            }

            // サブフォルダに対象がないか再起処理
            files = Directory.GetDirectories(currentDirectory, "*.module");
            // Only subfolders whose names end in ".module" are searched, at any depth; a failure
            // in any of them stops the listing with false, and names already added stay in the
            // list.
            foreach (var file in files)
            {
                if (!ExtractFileList(file, ref list))
                {
                    return false;
                }
            }
            return true;
        }
        //● プロパティ
        public string[] IconInfoList => m_resultIconInfoList;

        //●引数「アイコン情報キー」から「アイコン情報」を取得して返す
        public bool GetIconInfo(string iconKey, ref string[] iconInfo)
        {
            // Fills iconInfo by slot: 0 the key, 1 the IconTitle section, 2 and 3 IconMemo, 4 the
            // option display text, 5 to 7 the filtered graph, output-table and input-data display
            // lines, 8 IconDataMaxRows, 9 to 12 the matching base sections, 13 IconLastOrder. The
            // display-file branch writes up to slot 13, so the array needs fourteen elements; slot
            // 0 is written before any check, so a null array throws instead of returning false.
            // Slots a branch does not write keep the caller's values.
            FileStream iconReadStream = null;
            FileStream propertiesReadStream = null;
            FileStream defaultsReadStream = null;

            StreamReader iconReader;
            StreamReader propertiesReader;
            StreamReader defaultsReader;

            // The key is a root-relative name from IconInfoList; the node file and its display
            // file are both built from it, and which of the three files exist selects the branch
            // below.
            var iconFile = GetRootPath() + Path.DirectorySeparatorChar + iconKey + Constants.IconFileExtension;
            var propertiesFile = GetRootPath() + Path.DirectorySeparatorChar + iconKey + Constants.IconDisplayFileExtension;
            // The backup path is the full node file name with BackupFileExtension appended, not
            // the key with another extension.
            var defaultsFile = iconFile + Constants.BackupFileExtension;

            string resultData;
            string resultDefault;
            string[] lines;
            string[] confList;
            int i;

            bool blnGet;
            bool blnDefault;

            // アイコンキーをセットする
            iconInfo[(int)VMSColumn.Key] = iconKey;

            // いずれもアイコンファイルがある場合
            if (System.IO.File.Exists(iconFile) && System.IO.File.Exists(propertiesFile) && System.IO.File.Exists(defaultsFile))
            {
                // With all three files present, values come from the node file merged with the
                // backup through Constants.RuleDefaultBackup. The display file must exist for this
                // branch but is never opened, slots 3 and 13 are not written, and the
                // relation-path rewrite of the other branches is not applied.
                try
                {
                    // デフォルトを読み込むファイルオープン
                    iconReadStream = new System.IO.FileStream(iconFile, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                    defaultsReadStream = new System.IO.FileStream(defaultsFile, System.IO.FileMode.Open, System.IO.FileAccess.Read);

                    //"■標題"から　アイコン情報ファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    // Every section is read the same way: rewind, wrap in a new reader, search one
                    // keyword. blnGet and blnDefault record whether each file held the keyword,
                    // and RuleDefaultBackup receives both flags together with both texts.
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconTitle, ref resultData, iconReader);

                    // "■標題"から　デフォルト読み込み
                    resultDefault = "";
                    defaultsReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    defaultsReader = new System.IO.StreamReader(defaultsReadStream, Constants.Enc);
                    blnDefault = Constants.ExtractContentsByKeyword(Constants.IconTitle, ref resultDefault, defaultsReader);

                    // 規則に従って構築
                    iconInfo[(int)VMSColumn.Name] = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);


                    // "■REPORT説明欄"から　アイコン情報ファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconMemo, ref resultData, iconReader);

                    // "■REPORT説明欄"から　デフォルト読み込み
                    resultDefault = "";
                    defaultsReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    defaultsReader = new System.IO.StreamReader(defaultsReadStream, Constants.Enc);
                    blnDefault = Constants.ExtractContentsByKeyword(Constants.IconMemo, ref resultDefault, defaultsReader);

                    // 規則に従って構築
                    iconInfo[(int)VMSColumn.Memo] = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);

                    //"■設定項目一覧"から　アイコン情報ファイル から読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    // Base sections (slots 9 to 12) come from the node file alone, never from the
                    // backup; a missing key gives an empty string, which then serves as the list
                    // the display lines are checked against.
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconOptionDefinitionBase, ref resultData, iconReader);

                    // 取得できた場合
                    if (blnGet)
                    {
                        // 基本情報としてセット
                        iconInfo[(int)VMSColumn.OptionBase] = resultData;
                    }
                    else
                    {
                        // 基本情報は空
                        iconInfo[(int)VMSColumn.OptionBase] = "";
                    }

                    // "■設定項目一覧"から　基本処理情報のファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconOptionDefinitionDisplay, ref resultData, iconReader);

                    // 設定項目一覧からデフォルト読み込み
                    resultDefault = "";
                    defaultsReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    defaultsReader = new System.IO.StreamReader(defaultsReadStream, Constants.Enc);
                    blnDefault = Constants.ExtractContentsByKeyword(Constants.IconOptionDefinitionDisplay, ref resultDefault, defaultsReader);

                    // 規則に従って構築
                    resultData = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);

                    // 設定機能推移図の内容自体が空の場合は、表示情報も空
                    if (iconInfo[(int)VMSColumn.OptionBase].Trim() == "")
                    {
                        // An empty base option section forces the display slot to "×", whatever
                        // display text was merged above.
                        resultData = "×";
                    }

                    // Slot 4 is not filtered against slot 9, unlike slots 5 to 7 against their
                    // base sections.
                    iconInfo[(int)VMSColumn.OptionDisplay] = resultData;


                    //"■処理機能系統図"から　基本情報のファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconGraphBase, ref resultData, iconReader);

                    // 取得できた場合
                    if (blnGet)
                    {
                        // 基本情報としてセット
                        iconInfo[(int)VMSColumn.GraphBase] = resultData;
                    }
                    else
                    {
                        // 基本情報は空
                        iconInfo[(int)VMSColumn.GraphBase] = "";
                    }

                    // "■処理機能系統図"から　基本情報のファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconGraphDisplay, ref resultData, iconReader);

                    // 処理機能系統図からデフォルト読み込み
                    resultDefault = "";
                    defaultsReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    defaultsReader = new System.IO.StreamReader(defaultsReadStream, Constants.Enc);
                    blnDefault = Constants.ExtractContentsByKeyword(Constants.IconGraphDisplay, ref resultDefault, defaultsReader);

                    // 規則に従って構築
                    resultData = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);

                    // 系統図の内容で、関係ファイルがないものは除く
                    lines = resultData.Split('\n');
                    // Slot 10 must be filled before this point, because the merged display lines
                    // are kept only when Constants.IsIn finds them among its lines. Kept lines are
                    // joined with "\n" and trimmed, so the slot has no trailing newline.
                    resultDefault = iconInfo[(int)VMSColumn.GraphBase];
                    confList = resultDefault.Split('\n');
                    resultData = "";

                    for (i = 0; i < lines.Length; i++)
                    {
                        if (Constants.IsIn(lines[i], confList))
                        {
                            resultData = resultData + lines[i] + "\n";
                        }
                    }

                    iconInfo[(int)VMSColumn.GraphDisplay] = resultData.Trim();


                    //"■情報出力一覧表"から　基本情報のファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconOutputTableBase, ref resultData, iconReader);

                    // 取得できた場合
                    if (blnGet)
                    {
                        // 基本情報としてセット
                        iconInfo[(int)VMSColumn.TableBase] = resultData;
                    }
                    else
                    {
                        // 基本情報は空
                        iconInfo[(int)VMSColumn.TableBase] = "";
                    }

                    // "■情報出力一覧表"から　基本情報のファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconOutputTableDisplay, ref resultData, iconReader);

                    // 系統図からデフォルト読み込み
                    resultDefault = "";
                    defaultsReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    defaultsReader = new System.IO.StreamReader(defaultsReadStream, Constants.Enc);
                    blnDefault = Constants.ExtractContentsByKeyword(Constants.IconOutputTableDisplay, ref resultDefault, defaultsReader);

                    // 規則に従って構築
                    resultData = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);

                    // 系統図の内容で、関係ファイルがないものは除く
                    lines = resultData.Split('\n');
                    // Same filter for the output-table section, against slot 11.
                    resultDefault = iconInfo[(int)VMSColumn.TableBase];
                    confList = resultDefault.Split('\n');
                    resultData = "";

                    for (i = 0; i < lines.Length; i++)
                    {
                        if (Constants.IsIn(lines[i], confList))
                        {
                            resultData = resultData + lines[i] + "\n";
                        }
                    }

                    iconInfo[(int)VMSColumn.TableDisplay] = resultData.Trim();


                    //"■情報受入一覧表"から　基本情報のファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconInputDataBase, ref resultData, iconReader);

                    // 取得できた場合
                    if (blnGet)
                    {
                        // 基本情報としてセット
                        iconInfo[(int)VMSColumn.InputDataBase] = resultData;
                    }
                    else
                    {
                        // 基本情報は空
                        iconInfo[(int)VMSColumn.InputDataBase] = "";
                    }

                    // "■情報受入一覧表"から　基本情報のファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconInputDataDisplay, ref resultData, iconReader);

                    // 系統図からデフォルト読み込み
                    resultDefault = "";
                    defaultsReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    defaultsReader = new System.IO.StreamReader(defaultsReadStream, Constants.Enc);
                    blnDefault = Constants.ExtractContentsByKeyword(Constants.IconInputDataDisplay, ref resultDefault, defaultsReader);

                    // 規則に従って構築
                    resultData = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);

                    // 系統図の内容で、関係ファイルがないものは除く
                    lines = resultData.Split('\n');
                    // Same filter for the input-data section, against slot 12.
                    resultDefault = iconInfo[(int)VMSColumn.InputDataBase];
                    confList = resultDefault.Split('\n');
                    resultData = "";

                    for (i = 0; i < lines.Length; i++)
                    {
                        if (Constants.IsIn(lines[i], confList))
                        {
                            resultData = resultData + lines[i] + "\n";
                        }
                    }

                    iconInfo[(int)VMSColumn.InputDataDisplay] = resultData.Trim();


                    // "■処理内容件数"から　アイコン情報ファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconDataMaxRows, ref resultData, iconReader);

                    // "■処理内容件数"から　デフォルト読み込み
                    resultDefault = "";
                    defaultsReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    defaultsReader = new System.IO.StreamReader(defaultsReadStream, Constants.Enc);
                    // Slot 8 is merged like the title, with no filtering.
                    blnDefault = Constants.ExtractContentsByKeyword(Constants.IconDataMaxRows, ref resultDefault, defaultsReader);

                    // 規則に従って構築
                    iconInfo[(int)VMSColumn.MaxRows] = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);

                    // ファイルとストリームを閉じる
                    iconReadStream.Close();
                    iconReader.Close();
                    defaultsReadStream.Close();
                    defaultsReader.Close();
                }
                catch
                {
                    // Any I/O or extraction failure ends with false; slots written before the
                    // failure keep their new values.
                    if (iconReadStream != null) iconReadStream.Close();
                    if (defaultsReadStream != null) defaultsReadStream.Close();
                    return false;
                }
            }

            // 同じフォルダに、バックアップファイルがない場合
            else if (!System.IO.File.Exists(defaultsFile) && System.IO.File.Exists(iconFile) && System.IO.File.Exists(propertiesFile))
            {
                // Node and display files without a backup: the title and base sections come from
                // the node file, most display sections and the row count from the display file,
                // and blnDefault is always false, so nothing falls back to a backup. This is the
                // only branch that can add entries to slot 10.
                try
                {
                    // デフォルトを読み込むファイルオープン
                    iconReadStream = new System.IO.FileStream(iconFile, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);

                    // 「表示・バックアップ継続情報」ファイルは、アイコン情報をもとにしている
                    propertiesReadStream = new System.IO.FileStream(propertiesFile, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                    propertiesReader = new System.IO.StreamReader(propertiesReadStream, Constants.Enc);

                    //"■標題"から　アイコン情報ファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    // iconReader was created just above while the new stream was at position 0, so
                    // this first search needs no new reader.
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconTitle, ref resultData, iconReader);

                    // バックアップがない時は全部表示情報から
                    resultDefault = "";
                    blnDefault = false;

                    // 規則に従って構築
                    iconInfo[(int)VMSColumn.Name] = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);


                    // "■REPORT説明欄"から　表示情報ファイルから読み込み
                    resultData = "";
                    propertiesReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    propertiesReader = new System.IO.StreamReader(propertiesReadStream, Constants.Enc);
                    // Slot 2 takes the description from the display file, while slot 3 below takes
                    // it from the node file.
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconMemo, ref resultData, propertiesReader);

                    // バックアップがない時は全部表示情報から
                    resultDefault = "";
                    blnDefault = false;

                    // 規則に従って構築
                    iconInfo[(int)VMSColumn.Memo] = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);


                    // "■REPORT説明欄"から　アイコン情報ファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconMemo, ref resultData, iconReader);

                    // バックアップがない時は全部表示情報から
                    resultDefault = "";
                    blnDefault = false;

                    // 規則に従って構築
                    iconInfo[(int)VMSColumn.MemoBase] = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);


                    //"■設定項目一覧"から　アイコン情報ファイル から読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconOptionDefinitionBase, ref resultData, iconReader);

                    // 取得できた場合
                    if (blnGet)
                    {
                        // 基本情報としてセット
                        iconInfo[(int)VMSColumn.OptionBase] = resultData;
                    }
                    else
                    {
                        // 基本情報は空
                        iconInfo[(int)VMSColumn.OptionBase] = "";
                    }


                    // このブロックだけ、基本情報ファイルと、表示情報ファイルで構成される

                    // "■設定項目一覧"から　表示情報ファイルから読み込み
                    resultData = "";
                    propertiesReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    propertiesReader = new System.IO.StreamReader(propertiesReadStream, Constants.Enc);
                    // The option display text comes from the display file, but the "×" rule below
                    // still checks the base section read from the node file.
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconOptionDefinitionDisplay, ref resultData, propertiesReader);

                    // バックアップがない時は全部表示情報から
                    resultDefault = "";
                    blnDefault = false;

                    // 規則に従って構築
                    resultData = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);

                    // 設定機能推移図の内容自体が空の場合は、表示情報も空
                    if (iconInfo[(int)VMSColumn.OptionBase].Trim() == "")
                    {
                        resultData = "×";
                    }

                    iconInfo[(int)VMSColumn.OptionDisplay] = resultData;


                    //"■処理機能系統図"から　基本情報のファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconGraphBase, ref resultData, iconReader);

                    // 取得できた場合
                    if (blnGet)
                    {
                        // 基本情報としてセット
                        iconInfo[(int)VMSColumn.GraphBase] = resultData;
                    }
                    else
                    {
                        // 基本情報は空
                        iconInfo[(int)VMSColumn.GraphBase] = "";
                    }

                    // "■処理機能系統図"から　基本情報のファイルから読み込み
                    resultData = "";
                    propertiesReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    propertiesReader = new System.IO.StreamReader(propertiesReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconGraphDisplay, ref resultData, propertiesReader);

                    // バックアップがない時は全部表示情報から
                    resultDefault = "";
                    blnDefault = false;

                    // 規則に従って構築
                    resultData = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);

                    // 表示情報のほうを配列に分解
                    lines = resultData.Split('\n');

                    // 基本情報
                    resultDefault = iconInfo[(int)VMSColumn.GraphBase];
                    // The loop below both filters against slot 10 and appends to it, so slot 10
                    // must already hold the node file's base graph section.
                    confList = resultDefault.Split('\n');
                    resultData = "";

                    // 系統図の内容で、関係ファイルがないものを配列にする
                    for (i = 0; i < lines.Length; i++)
                    {
                        if (Constants.IsIn(lines[i], confList))
                        {
                            resultData = resultData + lines[i] + "\n";
                        }
                        // 基本情報になくて絶対パスで存在するファイルの場合は、情報追加
                        else if (Path.IsPathRooted(lines[i]) && File.Exists(lines[i]))
                        {
                            // A display line missing from the base list is still kept when it is
                            // an absolute path to a file that exists now; e.g. "C:\data\in.csv" on
                            // disk passes, while a relative path or a missing file is dropped.
                            resultData = resultData + lines[i] + "\n";

                            // 基本情報側にも追加
                            if (iconInfo[(int)VMSColumn.GraphBase].Trim() != "")
                            {
                                // A newline is added only when slot 10 already has text, so an
                                // entry added to an empty section gets no leading blank line.
                                iconInfo[(int)VMSColumn.GraphBase] = iconInfo[(int)VMSColumn.GraphBase] + "\n";
                            }

                            // The base entry is the path, KeywordPrefix, then the path again, the
                            // two-part form CorrectRelationPath expects. For key
                            // "a.module\vdmNode01" the rewrite later turns it into
                            // "C:\data\in.csv" + KeywordPrefix + "a.module\in.csv".
                            iconInfo[(int)VMSColumn.GraphBase] = iconInfo[(int)VMSColumn.GraphBase] + lines[i] + Constants.KeywordPrefix + lines[i];
                        }
                    }

                    iconInfo[(int)VMSColumn.GraphDisplay] = resultData.Trim();


                    //"■情報出力一覧表"から　基本情報のファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconOutputTableBase, ref resultData, iconReader);

                    // 取得できた場合
                    if (blnGet)
                    {
                        // 基本情報としてセット
                        iconInfo[(int)VMSColumn.TableBase] = resultData;
                    }
                    else
                    {
                        // 基本情報は空
                        iconInfo[(int)VMSColumn.TableBase] = "";
                    }

                    // "■情報出力一覧表"から　基本情報のファイルから読み込み
                    resultData = "";
                    propertiesReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    propertiesReader = new System.IO.StreamReader(propertiesReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconOutputTableDisplay, ref resultData, propertiesReader);

                    // バックアップがない時は全部表示情報から
                    resultDefault = "";
                    blnDefault = false;

                    // 規則に従って構築
                    resultData = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);

                    // 系統図の内容で、関係ファイルがないものは除く
                    lines = resultData.Split('\n');
                    resultDefault = iconInfo[(int)VMSColumn.TableBase];
                    confList = resultDefault.Split('\n');
                    resultData = "";

                    for (i = 0; i < lines.Length; i++)
                    {
                        // Unlike the graph filter above, lines missing from slot 11 are dropped
                        // even when they name an existing absolute path.
                        if (Constants.IsIn(lines[i], confList))
                        {
                            resultData = resultData + lines[i] + "\n";
                        }
                    }

                    iconInfo[(int)VMSColumn.TableDisplay] = resultData.Trim();


                    //"■情報受入一覧表"から　基本情報のファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconInputDataBase, ref resultData, iconReader);

                    // 取得できた場合
                    if (blnGet)
                    {
                        // 基本情報としてセット
                        iconInfo[(int)VMSColumn.InputDataBase] = resultData;
                    }
                    else
                    {
                        // 基本情報は空
                        iconInfo[(int)VMSColumn.InputDataBase] = "";
                    }

                    // "■情報受入一覧表"から　基本情報のファイルから読み込み
                    resultData = "";
                    propertiesReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    propertiesReader = new System.IO.StreamReader(propertiesReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconInputDataDisplay, ref resultData, propertiesReader);

                    // バックアップがない時は全部表示情報から
                    resultDefault = "";
                    blnDefault = false;

                    // 規則に従って構築
                    resultData = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);

                    // 系統図の内容で、関係ファイルがないものは除く
                    lines = resultData.Split('\n');
                    resultDefault = iconInfo[(int)VMSColumn.InputDataBase];
                    confList = resultDefault.Split('\n');
                    resultData = "";

                    for (i = 0; i < lines.Length; i++)
                    {
                        if (Constants.IsIn(lines[i], confList))
                        {
                            resultData = resultData + lines[i] + "\n";
                        }
                    }

                    iconInfo[(int)VMSColumn.InputDataDisplay] = resultData.Trim();


                    // "■処理内容件数"から　表示情報ファイルから読み込み
                    resultData = "";
                    propertiesReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    propertiesReader = new System.IO.StreamReader(propertiesReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconDataMaxRows, ref resultData, propertiesReader);

                    // バックアップがない時は全部表示情報から
                    resultDefault = "";
                    blnDefault = false;

                    // 規則に従って構築
                    iconInfo[(int)VMSColumn.MaxRows] = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);

                    //"■最後に残した作業順位バックアップ"から　表示情報ファイルから読み込み。ない場合は99999999
                    resultData = "";
                    propertiesReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    propertiesReader = new System.IO.StreamReader(propertiesReadStream, Constants.Enc);
                    // Slot 13 comes only from the display file; an empty result is replaced by the
                    // fixed value "99999999" just below.
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconLastOrder, ref resultData, propertiesReader);

                    // 何もない場合
                    resultDefault = "";
                    blnDefault = false;

                    // 規則に従って構築
                    iconInfo[(int)VMSColumn.LastOrder] = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);

                    // もし何もない場合は、99999999
                    if (iconInfo[(int)VMSColumn.LastOrder] == "")
                    {
                        iconInfo[(int)VMSColumn.LastOrder] = "99999999";
                    }

                    // ファイルとストリームを閉じる
                    iconReadStream.Close();
                    iconReader.Close();
                    propertiesReadStream.Close();
                    propertiesReader.Close();
                }
                catch
                {
                    if (iconReadStream != null) iconReadStream.Close();
                    if (propertiesReadStream != null) propertiesReadStream.Close();
                    return false;
                }

                // 関連パス修正処理
                iconInfo[(int)VMSColumn.OptionBase] = CorrectRelationPath(iconInfo[(int)VMSColumn.Key], iconInfo[(int)VMSColumn.OptionBase]);
                // The rewrite runs after the try block and after slot 10 may have gained entries,
                // so those entries are rewritten too; each path part is moved under the key's
                // folder.
                iconInfo[(int)VMSColumn.GraphBase] = CorrectRelationPath(iconInfo[(int)VMSColumn.Key], iconInfo[(int)VMSColumn.GraphBase]);
                iconInfo[(int)VMSColumn.TableBase] = CorrectRelationPath(iconInfo[(int)VMSColumn.Key], iconInfo[(int)VMSColumn.TableBase]);
                iconInfo[(int)VMSColumn.InputDataBase] = CorrectRelationPath(iconInfo[(int)VMSColumn.Key], iconInfo[(int)VMSColumn.InputDataBase]);
            }

            // 同じフォルダに、アイコン情報ファイルのみある場合（実はこれが基本的な前提部分）
            else if (!System.IO.File.Exists(defaultsFile) && System.IO.File.Exists(iconFile) && !System.IO.File.Exists(propertiesFile))
            {
                // Node file only: every slot comes from the node file, nothing falls back to a
                // backup; the memo base (slot 3) is the node's own memo and slot 13 is "99999999".
                try
                {
                    // デフォルトを読み込むファイルオープン
                    iconReadStream = new System.IO.FileStream(iconFile, System.IO.FileMode.Open, System.IO.FileAccess.Read);

                    // ファイルを開いてデータ入力
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);

                    //"■標題"から　アイコン情報ファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconTitle, ref resultData, iconReader);

                    // バックアップがない時は全部表示情報から
                    resultDefault = "";
                    blnDefault = false;

                    // 規則に従って構築
                    iconInfo[(int)VMSColumn.Name] = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);


                    // "■REPORT説明欄"から　アイコン情報ファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconMemo, ref resultData, iconReader);

                    // バックアップがない時は全部表示情報から
                    resultDefault = "";
                    blnDefault = false;

                    // 規則に従って構築
                    iconInfo[(int)VMSColumn.Memo] = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);

                    // 説明欄のベースはアイコン自身の説明、最後に残した作業順位は何もない場合の99999999
                    iconInfo[(int)VMSColumn.MemoBase] = iconInfo[(int)VMSColumn.Memo];
                    iconInfo[(int)VMSColumn.LastOrder] = "99999999";

                    //"■設定項目一覧"から　アイコン情報ファイル から読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconOptionDefinitionBase, ref resultData, iconReader);

                    // 取得できた場合
                    if (blnGet)
                    {
                        // 基本情報としてセット
                        iconInfo[(int)VMSColumn.OptionBase] = resultData;
                    }
                    else
                    {
                        // 基本情報は空
                        iconInfo[(int)VMSColumn.OptionBase] = "";
                    }

                    // "■設定項目一覧"から　アイコン情報ファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconOptionDefinitionDisplay, ref resultData, iconReader);

                    // バックアップがない時は全部表示情報から
                    resultDefault = "";
                    blnDefault = false;

                    // 規則に従って構築
                    resultData = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);

                    // 設定機能推移図の内容自体が空の場合は、表示情報も空
                    if (iconInfo[(int)VMSColumn.OptionBase].Trim() == "")
                    {
                        // Same "×" rule as the other branches, checked against slot 9 read just
                        // above.
                        resultData = "×";
                    }

                    iconInfo[(int)VMSColumn.OptionDisplay] = resultData;


                    //"■処理機能系統図"から　基本情報のファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconGraphBase, ref resultData, iconReader);

                    // 取得できた場合
                    if (blnGet)
                    {
                        // 基本情報としてセット
                        iconInfo[(int)VMSColumn.GraphBase] = resultData;
                    }
                    else
                    {
                        // 基本情報は空
                        iconInfo[(int)VMSColumn.GraphBase] = "";
                    }

                    // "■処理機能系統図"から　アイコン情報ファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconGraphDisplay, ref resultData, iconReader);

                    // バックアップがない時は全部表示情報から
                    resultDefault = "";
                    blnDefault = false;

                    // 規則に従って構築
                    resultData = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);

                    // 系統図の内容で、関係ファイルがないものは除く
                    lines = resultData.Split('\n');
                    // Slot 10 is used as read; unlike the branch with a display file, no absolute
                    // paths are added here.
                    confList = iconInfo[(int)VMSColumn.GraphBase].Split('\n');
                    resultData = "";

                    for (i = 0; i < lines.Length; i++)
                    {
                        if (Constants.IsIn(lines[i], confList))
                        {
                            resultData = resultData + lines[i] + "\n";
                        }
                    }

                    // Lines not found in slot 10 are dropped, as in the other branches.
                    iconInfo[(int)VMSColumn.GraphDisplay] = resultData.Trim();


                    //"■情報出力一覧表"から　基本情報のファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconOutputTableBase, ref resultData, iconReader);

                    // 取得できた場合
                    if (blnGet)
                    {
                        // 基本情報としてセット
                        iconInfo[(int)VMSColumn.TableBase] = resultData;
                    }
                    else
                    {
                        // 基本情報は空
                        iconInfo[(int)VMSColumn.TableBase] = "";
                    }

                    // "■情報出力一覧表"から　アイコン情報ファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconOutputTableDisplay, ref resultData, iconReader);

                    // バックアップがない時は全部表示情報から
                    resultDefault = "";
                    blnDefault = false;

                    // 規則に従って構築
                    resultData = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);

                    // 表示処理情報ファイルの内容で、関係ファイルがないものは除く
                    lines = resultData.Split('\n');
                    confList = iconInfo[(int)VMSColumn.TableBase].Split('\n');
                    resultData = "";

                    for (i = 0; i < lines.Length; i++)
                    {
                        if (Constants.IsIn(lines[i], confList))
                        {
                            resultData = resultData + lines[i] + "\n";
                        }
                    }

                    iconInfo[(int)VMSColumn.TableDisplay] = resultData.Trim();


                    //"■情報受入一覧表"から　基本情報のファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconInputDataBase, ref resultData, iconReader);

                    // 取得できた場合
                    if (blnGet)
                    {
                        // 基本情報としてセット
                        iconInfo[(int)VMSColumn.InputDataBase] = resultData;
                    }
                    else
                    {
                        // 基本情報は空
                        iconInfo[(int)VMSColumn.InputDataBase] = "";
                    }

                    // "■情報受入一覧表"から　アイコン情報ファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconInputDataDisplay, ref resultData, iconReader);

                    // バックアップがない時は全部表示情報から
                    resultDefault = "";
                    blnDefault = false;

                    // 規則に従って構築
                    resultData = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);

                    // 系統図の内容で、関係ファイルがないものは除く
                    lines = resultData.Split('\n');
                    confList = iconInfo[(int)VMSColumn.InputDataBase].Split('\n');
                    resultData = "";

                    for (i = 0; i < lines.Length; i++)
                    {
                        if (Constants.IsIn(lines[i], confList))
                        {
                            resultData = resultData + lines[i] + "\n";
                        }
                    }

                    iconInfo[(int)VMSColumn.InputDataDisplay] = resultData.Trim();


                    // "■処理内容件数"から　基本情報のファイルから読み込み
                    resultData = "";
                    iconReadStream.Seek(0, System.IO.SeekOrigin.Begin);
                    iconReader = new System.IO.StreamReader(iconReadStream, Constants.Enc);
                    blnGet = Constants.ExtractContentsByKeyword(Constants.IconDataMaxRows, ref resultData, iconReader);

                    // バックアップがない時は全部表示情報から
                    resultDefault = "";
                    blnDefault = false;

                    // 規則に従って構築
                    iconInfo[(int)VMSColumn.MaxRows] = Constants.RuleDefaultBackup(blnGet, blnDefault, resultData, resultDefault);

                    // ストリームを閉じる
                    iconReadStream.Close();
                    iconReader.Close();
                }
                catch
                {
                    if (iconReadStream != null) iconReadStream.Close();
                    return false;
                }

                // 関連パス修正処理
                iconInfo[(int)VMSColumn.OptionBase] = CorrectRelationPath(iconInfo[(int)VMSColumn.Key], iconInfo[(int)VMSColumn.OptionBase]);
                iconInfo[(int)VMSColumn.GraphBase] = CorrectRelationPath(iconInfo[(int)VMSColumn.Key], iconInfo[(int)VMSColumn.GraphBase]);
                iconInfo[(int)VMSColumn.TableBase] = CorrectRelationPath(iconInfo[(int)VMSColumn.Key], iconInfo[(int)VMSColumn.TableBase]);
                iconInfo[(int)VMSColumn.InputDataBase] = CorrectRelationPath(iconInfo[(int)VMSColumn.Key], iconInfo[(int)VMSColumn.InputDataBase]);
            }
            else
            {
                // Reached when the node file is missing, or when the backup exists but the display
                // file does not; only slot 0 has been written.
                return false;
            }

            return true;
        }

        // ■関連パスの修正処理
        private string CorrectRelationPath(string iconKey, string baseInfo)
        {
            // Rewrites each line of a base section so that its path part becomes the key's folder
            // plus the file name, dropping whatever directory the line held. An empty key or
            // section returns empty, so empty base slots stay empty.
            if (iconKey.Trim() == "" || baseInfo.Trim() == "")
            {
                return "";
            }

            string[] pathList;
            string[] lines;
            string[] confList;
            string resultData;
            string strPrefix;
            string keyFolder;
            int i;

            try
            {
                // アイコンキーから、フォルダ名だけ取り出し
                pathList = iconKey.Split('\\');
                // Keeps every key segment except the last, each followed by "\":
                // "a.module\vdmNode01" gives "a.module\", and a root-level key such as "vdmNode01"
                // gives "".
                resultData = "";
                for (i = 0; i < pathList.Length - 1; i++)
                {
                    resultData = resultData + pathList[i] + "\\";
                }

                keyFolder = resultData;

                // 基本情報を配列に分解
                lines = baseInfo.Split('\n');
                resultData = "";
                foreach (var line in lines)
                {
                    // Splits on KeywordPrefix with empty parts removed. Two parts mean label and
                    // path; any other count treats the first part as the path with no label, so a
                    // line holding the prefix twice keeps only its first part. An empty line
                    // leaves no parts, so confList[0] throws and the catch returns empty for the
                    // whole section.
                    confList = line.Split(new string[] { Constants.KeywordPrefix }, StringSplitOptions.RemoveEmptyEntries);

                    if (confList.Length == 2)
                    {
                        strPrefix = confList[0];
                        pathList = confList[1].Split('\\');
                    }
                    else
                    {
                        strPrefix = "";
                        pathList = confList[0].Split('\\');
                    }

                    // Examples for key "a.module\vdmNode01": "x\y.txt" becomes "a.module\y.txt";
                    // "Label" + KeywordPrefix + "C:\d\in.csv" becomes "Label" + KeywordPrefix +
                    // "a.module\in.csv". With a root-level key only the file name is left, e.g.
                    // "y.txt".
                    if (strPrefix == "" && keyFolder == "")
                    {
                        resultData = resultData + pathList[pathList.Length - 1] + "\n";
                    }

                    else if (strPrefix == "" && keyFolder != "")
                    {
                        resultData = resultData + keyFolder + pathList[pathList.Length - 1] + "\n";
                    }

                    else if (strPrefix != "" && keyFolder == "")
                    {
                        resultData = resultData + strPrefix + Constants.KeywordPrefix + pathList[pathList.Length - 1] + "\n";
                    }

                    else if (strPrefix != "" && keyFolder != "")
                    {
                        resultData = resultData + strPrefix + Constants.KeywordPrefix + keyFolder + pathList[pathList.Length - 1] + "\n";
                    }

                    else
                    {
                        // 折り返し文字
                        resultData = resultData + "\n";
                    }
                }

                // Trim removes the final "\n" and surrounding spaces, so the section has no
                // trailing newline.
                resultData = resultData.Trim();
            }
            catch
            {
                // Any exception, such as the empty-line case above, discards the whole section
                // instead of returning the lines processed so far.
                return "";
            }


            return resultData;
        }

        #endregion
    }
}
