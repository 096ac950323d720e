/*
 * Turns the parsed settings into the CSV result table: it opens the FromTable and, when needed,
 * the ToTable and Offset tables, writes one header line, then one row per FromTable line. The
 * three inputs are read in lockstep, so the i-th To date and i-th offset belong to the i-th From
 * date. Requested item names are mapped to fixed column indices by the get…ItemTable methods, and
 * both the header and every row walk those indices in ascending order, which keeps each value
 * under its header. Date calculations go to CalcDate; an unparsable date gives placeholder values
 * and exit code 2, while file errors end the process at once.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace DateProc
{
    class OutputProc
    {
        /// <summary>
        /// Number of column slots per section: 17 basic items, 10 period items, 7 offset items. The
        /// header arrays, the item tables and the index tests in the line builders all share these
        /// sizes and indices.
        /// </summary>
        private const int basicInfoNum = 17;
        private const int periodNum = 10;
        private const int offsetNum = 7;

        /// <summary>
        /// Settings source, consulted again for every row rather than copied.
        /// </summary>
        Parameter m_prm;
        /// <summary>
        /// First line of the FromTable, set only when HeaderInfo is on; getHeader prefixes it to
        /// every column name.
        /// </summary>
        string    m_headerName;
        /// <summary>
        /// Index i names the column written when flag i of the matching item table is set.
        /// </summary>
        string[]  m_basicInfoHeader;
        string[]  m_periodHeader;
        string[]  m_offsetHeader;

        /// <summary>
        /// Fills the three header arrays in index order; the names for indices 0 to 14 and 16 match
        /// the item names getBasicInfoItemTable accepts.
        /// </summary>
        public OutputProc(Parameter prm)
        {
            m_prm = prm;

            m_basicInfoHeader = new string[basicInfoNum];
            m_periodHeader    = new string[periodNum];
            m_offsetHeader    = new string[offsetNum];

            m_basicInfoHeader[0] = "年";
            m_basicInfoHeader[1] = "月";
            m_basicInfoHeader[2] = "日";
            m_basicInfoHeader[3] = "時";
            m_basicInfoHeader[4] = "分";
            m_basicInfoHeader[5] = "秒";
            m_basicInfoHeader[6] = "午前・午後";
            m_basicInfoHeader[7] = "曜日";
            m_basicInfoHeader[8] = "年通算週";
            m_basicInfoHeader[9] = "月通算週";
            m_basicInfoHeader[10] = "年通算日";
            m_basicInfoHeader[11] = "休日フラグ";
            m_basicInfoHeader[12] = "休日名";
            m_basicInfoHeader[13] = "月末";
            m_basicInfoHeader[14] = "次月初";

            // Index 15's name repeats the closing day from the first BasicInfo item containing
            // 日締め: for 月_25日締め, removing 月_ and 日締め leaves 25, giving 月_25日締め. With no such item
            // cut stays -1 and the name becomes 月_-1日締め. The remaining text must be an integer, or
            // int.Parse throws.
            int cut = -1;
            string[] strs = m_prm.getBasicInfo();
            for (int i = 0; i < strs.GetLength(0); i++)
            {
                if (m_prm.HasString(strs[i], "日締め"))
                {
                    string s = strs[i].Replace("月_", "");
                    s = s.Replace("日締め", "");
                    cut = int.Parse(s);
                    break;
                }
            }
            
            m_basicInfoHeader[15] = "月_" + cut + "日締め";
            m_basicInfoHeader[16] = "初旬・中旬・下旬";

            // Period and offset headers share their base names; Output appends .Offset to the
            // offset ones so the columns differ.
            m_periodHeader[0] = "年数";
            m_periodHeader[1] = "月数";
            m_periodHeader[2] = "週数";
            m_periodHeader[3] = "日数";
            m_periodHeader[4] = "時数";
            m_periodHeader[5] = "分数";
            m_periodHeader[6] = "秒数";
            m_periodHeader[7] = "満年数";
            m_periodHeader[8] = "満月数";
            m_periodHeader[9] = "満週数";

            m_offsetHeader[0] = "年数";
            m_offsetHeader[1] = "月数";
            m_offsetHeader[2] = "週数";
            m_offsetHeader[3] = "日数";
            m_offsetHeader[4] = "時数";
            m_offsetHeader[5] = "分数";
            m_offsetHeader[6] = "秒数";
        }

        /// <summary>
        /// Runs the whole conversion. retVal ends as 0, or 2 if any From or To date or any offset
        /// failed to parse. Files open in the order result, FromTable, ToTable, Offset, and an open failure
        /// exits with 8, 3, 5 or 4 respectively.
        /// </summary>
        public void Output(ref int retVal)
        {
            retVal = 0;

            // 休日判定有無
            bool HolidayCalc = false;

            // Holiday data is only needed when a holiday flag or name column is requested; the
            // result is handed to CalcDate together with the property file name.
            string[] BasicInfo = m_prm.getBasicInfo();
            int i;
            for (i = 0; i < BasicInfo.GetLength(0); i++)
            {
                if (BasicInfo[i] == "休日フラグ" || BasicInfo[i] == "休日名")
                {
                    HolidayCalc = true;
                    break;
                }
            }

            // 計算対象期間の取得
            String[] Period = m_prm.getPeriod();

            // 日付処理クラスのインスタンス取得
            CalcDate calcDate = new CalcDate(HolidayCalc, m_prm.getPropFileName());

            // 出力ファイル
            System.IO.StreamWriter resultWriter = null;
            try
            {
                // Code page 932 is the Windows Japanese (Shift_JIS) encoding; false overwrites any
                // existing file.
                resultWriter = new System.IO.StreamWriter(m_prm.getResultTableFileName(), false, System.Text.Encoding.GetEncoding(932));
            }
            catch
            {
                System.Console.WriteLine("Error8:出力ファイルが開けません");
                System.Environment.Exit(8);
            }

            bool HeaderInfo = m_prm.getHeaderInfo();

            System.IO.StreamReader fromReader = null;
            try
            {
                fromReader = new System.IO.StreamReader(m_prm.getFromTableFileName(), System.Text.Encoding.Default);
                // Reading the FromTable header here keeps it out of the data loop and supplies the
                // prefix getHeader uses.
                if (HeaderInfo)
                {
                    m_headerName = fromReader.ReadLine();
                }
            }
            catch
            {
                System.Console.WriteLine("Error3:FromTableファイル{0}が読み込めません", m_prm.getFromTableFileName());
                System.Environment.Exit(3);
            }

            // Starts as null; the first += treats null as an empty string.
            string line = null;

            // ヘッダを書き込む
            // 付加情報
            bool[] basicInfoItemTable = getBasicInfoItemTable(m_prm.getBasicInfo());
            // Columns follow the index order of the item table, not the order in which the
            // settings list them.
            for (int itemIndex = 0; itemIndex < basicInfoItemTable.GetLength(0); itemIndex++)
            {
                if (basicInfoItemTable[itemIndex])
                {
                    // getHeader can return several comma-joined names for one item, so one flag
                    // may add more than one column.
                    line += getHeader(m_basicInfoHeader[itemIndex]) + ",";
                }
            }

            // 期間情報
            bool[] periodItemTable = getPeriodItemTable(m_prm.getPeriod());
            for (int itemIndex = 0; itemIndex < periodItemTable.GetLength(0); itemIndex++)
            {
                if (periodItemTable[itemIndex])
                {
                    line += getHeader(m_periodHeader[itemIndex]) + ",";
                }
            }

            // オフセット情報
            bool[] offsetUnitItemTable = getOffsetUnitItemTable(m_prm.getOffsetUnit());
            for (int itemIndex = 0; itemIndex < offsetUnitItemTable.GetLength(0); itemIndex++)
            {
                if (offsetUnitItemTable[itemIndex])
                {
                    // Offset columns reuse the period names, so .Offset tells them apart, e.g.
                    // 日数.Offset.
                    line += getHeader(m_offsetHeader[itemIndex]) + ".Offset" + ",";
                }
            }

            String[] OffsetUnit = m_prm.getOffsetUnit();

            // Drops the trailing comma left by the last column.
            line = line.Remove(line.Length - 1, 1);
            resultWriter.WriteLine(line);

            System.IO.StreamReader toReader = null;
            // The ToTable is opened only when Period lists items, and the Offset file only when
            // OffsetUnit does; their header lines are read and discarded so their first data line
            // pairs with the first FromTable data line.
            if (Period.GetLength(0) > 0)
            {
                try
                {
                    toReader = new System.IO.StreamReader(m_prm.getToTableFileName(), System.Text.Encoding.Default);
                    if (HeaderInfo)
                    {
                        toReader.ReadLine();
                    }
                }
                catch
                {
                    System.Console.WriteLine("Error5:ToTableファイル{0}が読み込めません", m_prm.getToTableFileName());
                    System.Environment.Exit(5);
                }
            }

            System.IO.StreamReader offsetReader = null;
            if (OffsetUnit.GetLength(0) > 0)
            {
                try
                {
                    offsetReader = new System.IO.StreamReader(m_prm.getOffsetFileName(), System.Text.Encoding.Default);
                    if (HeaderInfo)
                    {
                        offsetReader.ReadLine();
                    }
                }
                catch
                {
                    System.Console.WriteLine("Error4:Offsetファイル{0}が開けません", m_prm.getOffsetFileName());
                    System.Environment.Exit(4);
                }
            }

            // Each FromTable line produces exactly one output row, even when it fails to parse, so
            // input and output rows stay matched.
            while (fromReader.Peek() >= 0)
            {
                string fromLine = fromReader.ReadLine();

                /* 年月日時分秒の計算 */
                
                // FromTable取得
                bool fromExchanged = true;
                System.DateTime fromDt;
                try
                {
                    // 自動検出 uses DateTime.Parse with the current culture; any other value is taken
                    // as an exact .NET format string applied with the invariant culture.
                    if (m_prm.getFromDateFormat() == "自動検出")
                    {
                        fromDt = System.DateTime.Parse(fromLine);
                    }
                    else
                    {
                        fromDt = System.DateTime.ParseExact(fromLine, m_prm.getFromDateFormat(), System.Globalization.DateTimeFormatInfo.InvariantInfo, System.Globalization.DateTimeStyles.None);
                    }
                }
                catch
                {
                    // A failed date becomes DateTime's default value and is flagged so the line
                    // builders write placeholders; retVal becomes 2 but the run continues.
                    fromDt = new DateTime();
                    fromExchanged = false;
                    retVal = 2;
                }

                // Each row is rebuilt from empty; every builder appends a value and a comma per
                // column.
                line = "";

                getBasicInfoLine(ref line, fromExchanged, calcDate, fromDt);
                                
                /* 計算対象期間 */
                bool toExchanged = true;
                // The To line is read only when periods are requested, which keeps toReader in step
                // with fromReader row for row.
                if (Period.GetLength(0) > 0)
                {
                    System.DateTime toDt;

                    string toLine = toReader.ReadLine();

                    // ToTable取得
                    try
                    {
                        if (m_prm.getToDateFormat() == "自動検出")
                        {
                            toDt = System.DateTime.Parse(toLine);
                        }
                        else
                        {
                            toDt = System.DateTime.ParseExact(toLine, m_prm.getToDateFormat(), System.Globalization.DateTimeFormatInfo.InvariantInfo, System.Globalization.DateTimeStyles.None);
                        }
                    }
                    catch
                    {
                        toDt = new DateTime();
                        toExchanged = false;
                        retVal = 2;
                    }

                    // Both parse flags are passed on, so a failure in either date turns every
                    // period column into placeholders.
                    getPeriodLine(ref line, fromExchanged, toExchanged, calcDate, fromDt, toDt);
                }

                /* オフセット計算 */
                if (OffsetUnit.GetLength(0) > 0)
                {
                    // One offset per From row, applied to every requested unit; a missing or
                    // non-integer line gives placeholders and retVal 2, as a failed date does.
                    string offsetLine = offsetReader.ReadLine();
                    int offset;
                    bool offsetExchanged = int.TryParse(offsetLine, out offset);
                    if (!offsetExchanged)
                    {
                        retVal = 2;
                    }

                    getOffsetUnitLine(ref line, fromExchanged && offsetExchanged, calcDate, fromDt, offset);
                }

                // Removes the trailing comma from the row.
                line = line.Remove(line.Length - 1, 1);
                resultWriter.WriteLine(line);
            }

            if (fromReader != null)
            {
                fromReader.Close();
            }
            if (toReader != null)
            {
                toReader.Close();
            }
            if (offsetReader != null)
            {
                offsetReader.Close();
            }

            // Closing the writer flushes rows still held in its buffer.
            resultWriter.Close();
        }

        /// <summary>
        /// 付加情報データを生成する
        /// </summary>
        /// 
        /// <params>
        /// 出力データ
        ///</params>
        /// 
        /// <params>
        /// 計算対象のFromTableデータ取得結果(true:FromTableデータ取得時にエラー発生なし、false:FromTableデータ取得時にエラー発生あり)
        ///</params>
        /// 
        /// <params>
        /// 計算処理クラスのインスタンス
        ///</params>
        /// 
        /// <params>
        /// 算対象のFromTableデータ
        ///</params>
        private void getBasicInfoLine(ref string line, bool fromExchanged, CalcDate calcDate, DateTime fromDt)
        {
            // 付加情報
            bool[] basicInfoItemTable = getBasicInfoItemTable(m_prm.getBasicInfo());
            // The raw list is kept only to look up the closing day again for index 15.
            string[] BasicInfo = m_prm.getBasicInfo();

            // Walks the fixed indices so the values line up with the header written in Output.
            for (int itemIndex = 0; itemIndex < basicInfoItemTable.GetLength(0); itemIndex++)
            {
                if (basicInfoItemTable[itemIndex])
                {
                    // Placeholders keep the column count fixed for a date that could not be
                    // parsed.
                    if (!fromExchanged)
                    {
                        // 変換失敗
                        if (itemIndex == 7)
                        {
                            // For the weekday the eighth configured week name is used when more
                            // than seven exist, otherwise NA.
                            string[] weekName = m_prm.getWeekName();
                            if (weekName.GetLength(0) > 7)
                            {
                                line += weekName[7] + ",";
                            }
                            else
                            {
                                line += "NA" + ",";
                            }
                        }
                        else if (itemIndex == 6 || itemIndex == 7 || itemIndex == 11 || itemIndex == 12 || itemIndex == 13 || itemIndex == 14 || itemIndex == 16)
                        {
                            // Indices 6, 11, 12, 13, 14 and 16 get NA; the remaining numeric items
                            // 0 to 5, 8 to 10 and 15 get -99999.
                            line += "NA" + ",";
                        }
                        else
                        {
                            line += "-99999" + ",";
                        }
                    }
                    else
                    {
                        string str = null;
                        if (itemIndex == 0)
                        {
                            str = calcDate.calcBasicInfoYear(fromDt);
                        }
                        else if (itemIndex == 1)
                        {
                            str = calcDate.calcBasicInfoMonth(fromDt);
                        }
                        else if (itemIndex == 2 )
                        {
                            str = calcDate.calcBasicInfoDay(fromDt);
                        }
                        else if (itemIndex == 3)
                        {
                            str = calcDate.calcBasicInfoHour(fromDt);
                        }
                        else if (itemIndex == 4)
                        {
                            str = calcDate.calcBasicInfoMinutes(fromDt);
                        }
                        else if (itemIndex == 5)
                        {
                            str = calcDate.calcBasicInfoSecond(fromDt);
                        }
                        else if (itemIndex == 6)
                        {
                            str = calcDate.calcBasicInfoGozenGogo(fromDt);
                        }
                        else if (itemIndex == 7)
                        {
                            string[] weekName = m_prm.getWeekName();
                            // The configured week names go to CalcDate together with the date.
                            str = calcDate.calcBasicInfoDayOfWeek(fromDt, weekName);
                        }
                        else if (itemIndex == 8)
                        {
                            str = calcDate.calcBasicInfoSumWeekOfYear(fromDt);
                        }
                        else if (itemIndex == 9)
                        {
                            str = calcDate.calcBasicInfoSumWeekOfMonth(fromDt);
                        }
                        else if (itemIndex == 10)
                        {
                            str = calcDate.calcBasicInfoSumDayOfYear(fromDt);
                        }
                        else if (itemIndex == 11)
                        {
                            str = calcDate.calcBasicInfoHolidayFlag(fromDt);
                        }
                        else if (itemIndex == 12)
                        {
                            str = calcDate.calcBasicInfoHolidayName(fromDt);
                        }
                        else if (itemIndex == 13)
                        {
                            // Month-end and next-month-start results are formatted with the From
                            // format; under auto-detection there is no format to reuse, so
                            // yyyy/MM/dd HH:mm:ss is used.
                            string strFormat = m_prm.getFromDateFormat();
                            if (strFormat == "自動検出")
                            {
                                strFormat = "yyyy/MM/dd HH:mm:ss";
                            }
                            str = calcDate.calcBasicInfoEndOfMonth(fromDt, strFormat);
                        }
                        else if (itemIndex == 14)
                        {
                            string strFormat = m_prm.getFromDateFormat();
                            if (strFormat == "自動検出")
                            {
                                strFormat = "yyyy/MM/dd HH:mm:ss";
                            }
                            str = calcDate.calcBasicInfoStartOfNextMonth(fromDt, strFormat);
                        }
                        else if (itemIndex == 15)
                        {
                            // Re-derives the closing day for each row in the same way as the
                            // constructor; -1 is passed when no item contains 日締め.
                            int cut = -1;
                            for (int i = 0; i < BasicInfo.GetLength(0); i++)
                            {
                                if (m_prm.HasString(BasicInfo[i], "日締め"))
                                {
                                    string s = BasicInfo[i].Replace("月_", "");
                                    s = s.Replace("日締め", "");
                                    cut = int.Parse(s);
                                    break;
                                }
                            }
                            str = calcDate.calcBasicInfoCloseDay(fromDt, cut);
                        }
                        else if (itemIndex == 16)
                        {
                            str = calcDate.calcBasicInfoTimeOfMonth(fromDt);
                        }
                        // Each requested index appends exactly one value string and a comma.
                        line += str + ",";
                    }
                }
            }
        }

        /// <summary>
        /// 期間情報データを生成する
        /// </summary>
        /// 
        /// <params>
        /// 出力データ
        ///</params>
        /// 
        /// <params>
        /// 計算対象のFromTableデータ取得結果(true:FromTableデータ取得時にエラー発生なし、false:FromTableデータ取得時にエラー発生あり)
        ///</params>
        /// 
        /// <params>
        /// 計算対象のToTableデータ取得結果(true:ToTableデータ取得時にエラー発生なし、false:ToTableデータ取得時にエラー発生あり)
        ///</params>
        /// 
        /// <params>
        /// 計算処理クラスのクラスインスタンス
        ///</params>
        /// 
        /// <params>
        /// 計算対象のFromTableデータ
        ///</params>
        /// 
        /// <params> 
        /// 計算対象のToTableデータ
        ///</params>
        private void getPeriodLine(ref string line, bool fromExchanged, bool toExchanged, CalcDate calcDate, DateTime fromDt, DateTime toDt)
        {
            // 計算対象期間
            bool[] periodItemTable = getPeriodItemTable(m_prm.getPeriod());
            
            // Index order matches the header written in Output.
            for (int itemIndex = 0; itemIndex < periodItemTable.GetLength(0); itemIndex++)
            {
                if (periodItemTable[itemIndex])
                {
                    // If either date failed, each column of the item gets -99999: 満年数 spans three
                    // columns and 満月数 and 満週数 two, the same split getHeader uses, so the row keeps
                    // the header's width.
                    if (!fromExchanged || !toExchanged)
                    {
                        if (itemIndex ==  7)
                        {
                            line += "-99999" + "," + "-99999" + ","  + "-99999" + ",";
                        }
                        else if (itemIndex == 8 || itemIndex == 9) 
                        {
                            line += "-99999" + "," + "-99999" + ",";
                            
                        }
                        else
                        {
                            line += "-99999" + ",";
                        }
                    }
                    else
                    {
                        string str = null;
                        
                        if (itemIndex == 0)
                        {
                            str = calcDate.calcPeriodYear(fromDt, toDt);
                        }
                        else if (itemIndex == 1)
                        {
                            str = calcDate.calcPeriodMonth(fromDt, toDt);
                        }
                        else if (itemIndex == 2)
                        {
                            str = calcDate.calcPeriodWeek(fromDt, toDt);
                        }
                        else if (itemIndex == 3)
                        {
                            str = calcDate.calcPeriodDay(fromDt, toDt);
                        }
                        else if (itemIndex == 4)
                        {
                            str = calcDate.calcPeriodHour(fromDt, toDt);
                        }
                        else if (itemIndex == 5)
                        {
                            str = calcDate.calcPeriodMinutes(fromDt, toDt);
                        }
                        else if (itemIndex == 6)
                        {
                            str = calcDate.calcPeriodSecond(fromDt, toDt);
                        }
                        else if (itemIndex == 7)
                        {
                            str = calcDate.calcPeriodFullYear(fromDt, toDt);
                        }
                        else if (itemIndex == 8)
                        {
                            str = calcDate.calcPeriodFullMonth(fromDt, toDt);
                        }
                        else if (itemIndex == 9)
                        {
                            str = calcDate.calcPeriodFullWeek(fromDt, toDt);
                        }
                        line += str + ",";
                    }
                }
            }
        }
        /// <summary>
        /// Appends one shifted date per requested unit, each moved by the same offset from fromDt
        /// and formatted as text; an unparsed From date gives NA in every offset column.
        /// </summary>
        private void getOffsetUnitLine(ref string  line, bool fromExchanged, CalcDate calcDate, DateTime fromDt, int offset)
        {
            // オフセット情報
            bool[] offsetUnitItemTable = getOffsetUnitItemTable(m_prm.getOffsetUnit());
                                
            for (int itemIndex = 0; itemIndex < offsetUnitItemTable.GetLength(0); itemIndex++)
            {
                if (offsetUnitItemTable[itemIndex])
                {
                    if (!fromExchanged)
                    {
                        line += "NA" + ",";
                    }
                    else
                    {
                        // The output format follows the From format; auto-detection falls back to
                        // yyyy/MM/dd HH:mm:ss.
                        string offsetFormat = m_prm.getFromDateFormat();
                        if (offsetFormat == "自動検出")
                        {
                            offsetFormat = "yyyy/MM/dd HH:mm:ss";
                        }
                        else
                        {
                            // For hour, minute and second offsets a format with none of h, H, m or
                            // s would show no time, so  HH:mm:ss is added: yyyy/MM/dd becomes
                            // yyyy/MM/dd HH:mm:ss, while yyyy/MM/dd HH:mm stays as it is because
                            // it contains H. MM does not count, as the test is case-sensitive.
                            if (itemIndex == 4 || itemIndex == 5 || itemIndex == 6)
                            {
                                if (!m_prm.HasString(offsetFormat, "h")
                                    && !m_prm.HasString(offsetFormat, "H")
                                    && !m_prm.HasString(offsetFormat, "m")
                                    && !m_prm.HasString(offsetFormat, "s"))
                                {
                                    offsetFormat += " HH:mm:ss";
                                }
                            }
                        }
                        string str = null;
                        if (itemIndex == 0)
                        {
                            str = calcDate.calcOffsetYear(fromDt, offset, offsetFormat);
                        }
                        else if (itemIndex == 1)
                        {
                            str = calcDate.calcOffsetMonth(fromDt, offset, offsetFormat);
                        }
                        else if (itemIndex == 2)
                        {
                            str = calcDate.calcOffsetWeek(fromDt, offset, offsetFormat);
                        }
                        else if (itemIndex == 3)
                        {
                            str = calcDate.calcOffsetDay(fromDt, offset, offsetFormat);
                        }
                        else if (itemIndex == 4)
                        {
                            str = calcDate.calcOffsetHour(fromDt, offset, offsetFormat);
                        }
                        else if (itemIndex == 5)
                        {
                            str = calcDate.calcOffsetMinutes(fromDt, offset, offsetFormat);
                        }
                        else if (itemIndex == 6)
                        {
                            str = calcDate.calcOffsetSecond(fromDt, offset, offsetFormat);
                        }
                        line += str + ",";
                    }
                }
            }
        }

        /// <summary>
        /// BasicInfoのアイテムに対応する配列を返します。
        /// </summary>
        /// 
        /// <params>
        /// BasicInfoのアイテム情報
        ///</params>
        /// 
        /// <returns>
        /// BasicInfoアイテムに対応する配列
        ///</returns>
        private bool[] getBasicInfoItemTable(String[] basicInfo)
        {
            // One flag per basic column. Names not listed below are ignored and repeated names set
            // the same flag again, so each column appears at most once.
            bool[] basicInfoItem = new bool[basicInfoNum];

            // Repeats the default false of a new bool array.
            for (int i = 0; i < basicInfoItem.GetLength(0); i++)
            {
                basicInfoItem[i] = false;
            }

            for (int i = 0; i < basicInfo.GetLength(0); i++)
            {
                if (basicInfo[i] == "年")
                {
                    basicInfoItem[0] = true;
                }
                else if (basicInfo[i] == "月")
                {
                    basicInfoItem[1] = true;
                }
                else if (basicInfo[i] == "日")
                {
                    basicInfoItem[2] = true;
                }
                else if (basicInfo[i] == "時")
                {
                    basicInfoItem[3] = true;
                }
                else if (basicInfo[i] == "分")
                {
                    basicInfoItem[4] = true;
                }
                else if (basicInfo[i] == "秒")
                {
                    basicInfoItem[5] = true;
                }
                else if (basicInfo[i] == "午前・午後")
                {
                    basicInfoItem[6] = true;
                }
                else if (basicInfo[i] == "曜日")
                {
                    basicInfoItem[7] = true;
                }
                else if (basicInfo[i] == "年通算週")
                {
                    basicInfoItem[8] = true;
                }
                else if (basicInfo[i] == "月通算週")
                {
                    basicInfoItem[9] = true;
                }
                else if (basicInfo[i] == "年通算日")
                {
                    basicInfoItem[10] = true;
                }
                else if (basicInfo[i] == "休日フラグ")
                {
                    basicInfoItem[11] = true;
                }
                else if (basicInfo[i] == "休日名")
                {
                    basicInfoItem[12] = true;
                }
                else if (basicInfo[i] == "月末")
                {
                    basicInfoItem[13] = true;
                }
                else if (basicInfo[i] == "次月初")
                {
                    basicInfoItem[14] = true;
                }
                else if (m_prm.HasString(basicInfo[i], "締め"))
                {
                    // Index 15 accepts any name containing 締め, a looser test than the 日締め lookup
                    // that derives the closing day.
                    basicInfoItem[15] = true;
                }
                else if (m_prm.HasString(basicInfo[i], "初旬・中旬・下旬"))
                {
                    // Index 16 matches by containment, so extra text around 初旬・中旬・下旬 is accepted.
                    basicInfoItem[16] = true;
                }
            }

            return basicInfoItem;
        }

        /// <summary>
        /// Periodのアイテムに対応する配列を返します。
        /// </summary>
        /// 
        /// <params>
        /// Periodのアイテム情報
        ///</params>
        /// 
        /// <returns>
        /// Periodアイテムに対応する配列
        ///</returns>
        private bool[] getPeriodItemTable(String[] period)
        {
            // Same rules as the basic table: unknown names are ignored and duplicates collapse
            // into one flag.
            bool[] periodItem = new bool[periodNum];

            for (int i = 0; i < periodItem.GetLength(0); i++)
            {
                periodItem[i] = false;
            }

            for (int i = 0; i < period.GetLength(0); i++)
            {
                if (period[i] == "年数")
                {
                    periodItem[0] = true;
                }
                else if (period[i] == "月数")
                {
                    periodItem[1] = true;
                }
                else if (period[i] == "週数")
                {
                    periodItem[2] = true;
                }
                else if (period[i] == "日数")
                {
                    periodItem[3] = true;
                }
                else if (period[i] == "時数")
                {
                    periodItem[4] = true;
                }
                else if (period[i] == "分数")
                {
                    periodItem[5] = true;
                }
                else if (period[i] == "秒数")
                {
                    periodItem[6] = true;
                }
                else if (period[i] == "満年数")
                {
                    periodItem[7] = true;
                }
                else if (period[i] == "満月数")
                {
                    periodItem[8] = true;
                }
                else if (period[i] == "満週数")
                {
                    periodItem[9] = true;
                }
            }

            return periodItem;
        }

        /// <summary>
        /// OffsetUnitのアイテムに対応する配列を返します。
        /// </summary>
        /// 
        /// <params>
        /// OffsetUnitのアイテム情報
        ///</params>
        /// 
        /// <returns>
        /// OffsetUnitアイテムに対応する配列
        ///</returns>
        private bool[] getOffsetUnitItemTable(String[] offsetUnit)
        {
            // Accepts the same names as the first seven period items.
            bool[] offsetUnitItem = new bool[offsetNum];

            for (int i = 0; i < offsetUnitItem.GetLength(0); i++)
            {
                offsetUnitItem[i] = false;
            }

            for (int i = 0; i < offsetUnit.GetLength(0); i++)
            {
                if (offsetUnit[i] == "年数")
                {
                    offsetUnitItem[0] = true;
                }
                else if (offsetUnit[i] == "月数")
                {
                    offsetUnitItem[1] = true;
                }
                else if (offsetUnit[i] == "週数")
                {
                    offsetUnitItem[2] = true;
                }
                else if (offsetUnit[i] == "日数")
                {
                    offsetUnitItem[3] = true;
                }
                else if (offsetUnit[i] == "時数")
                {
                    offsetUnitItem[4] = true;
                }
                else if (offsetUnit[i] == "分数")
                {
                    offsetUnitItem[5] = true;
                }
                else if (offsetUnit[i] == "秒数")
                {
                    offsetUnitItem[6] = true;
                }
            }

            return offsetUnitItem;
        }

        /// <summary>
        /// Builds one header cell, or several for the 満 items, each prefixed with the FromTable
        /// header text and a dot when HeaderInfo is on; otherwise header stays null and adds
        /// nothing. With header Date, 満月数 gives Date.満月数.月,Date.満月数.日.
        /// </summary>
        public string getHeader(string item)
        {
            string header = null;
            bool headerInfo = m_prm.getHeaderInfo();

            if (headerInfo)
            {
                header += m_headerName + ".";
            }

            // 満年数 expands to year, month and day columns, matching the three placeholders
            // getPeriodLine writes on failure.
            if (item == "満年数")
            {
                return header + "満年数.年" + "," + header + "満年数.月" + "," + header + "満年数.日";
            }
            else if (item == "満月数")
            {
                return header + "満月数.月" + "," + header + "満月数.日";
            }
            else if (item == "満週数")
            {
                return header + "満週数.週" + "," + header + "満週数.日";
            }
            else
            {
                // Plain items give a single column name.
                return header + item;
            }
        }
    }
}
