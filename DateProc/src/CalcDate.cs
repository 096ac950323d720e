/*
 * Date calculations behind OutputProc: one method per result column, each returning the value as
 * text. Holidays come from the property file, one "yyyy/MM/dd=name" a line, read only when a
 * holiday column is requested; a property file that cannot be read ends the process with 6.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

namespace DateProc
{
    /// <summary>
    /// The holiday dictionary is filled only by the constructor and read only by
    /// calcBasicInfoHolidayFlag and calcBasicInfoHolidayName; when holidayCalc is false it stays
    /// empty, so those two give "0" and "" for every date.
    /// </summary>
    class CalcDate
    {
        /// <summary>
        /// Indexed by (int)DayOfWeek, so Sunday (0) must come first.
        /// </summary>
        private static readonly string[] defaultWeekName = { "日", "月", "火", "水", "木", "金", "土" };
        /// <summary>
        /// Keys come from a date-only pattern, so they are midnight values; lookups use dt.Date so
        /// that the time part of an input never stops a match.
        /// </summary>
        private Dictionary<DateTime, string> m_holidays = new Dictionary<DateTime, string>();

        public CalcDate(bool holidayCalc, string propFile)
        {
            if (!holidayCalc)
            {
                return;
            }
            try
            {
                foreach (string line in System.IO.File.ReadAllLines(propFile, System.Text.Encoding.Default))
                {
                    // A count of 2 keeps any further '=' inside the holiday name, and a line with
                    // no '=' gives one part and is skipped.
                    string[] strs = line.Split(new char[] { '=' }, 2);
                    if (strs.Length == 2)
                    {
                        // Assigning through the indexer lets a repeated date keep the last name
                        // instead of throwing; a malformed date throws FormatException and so ends
                        // in the same exit 6 as an unreadable file.
                        m_holidays[DateTime.ParseExact(strs[0].Trim(), "yyyy/MM/dd", DateTimeFormatInfo.InvariantInfo)] = strs[1].Trim();
                    }
                }
            }
            catch
            {
                System.Console.WriteLine("Error6:プロパティファイル{0}が読み込めません", propFile);
                System.Environment.Exit(6);
            }
        }

        public string calcBasicInfoYear(DateTime dt) { return dt.Year.ToString(); }
        public string calcBasicInfoMonth(DateTime dt) { return dt.Month.ToString(); }
        public string calcBasicInfoDay(DateTime dt) { return dt.Day.ToString(); }
        public string calcBasicInfoHour(DateTime dt) { return dt.Hour.ToString(); }
        public string calcBasicInfoMinutes(DateTime dt) { return dt.Minute.ToString(); }
        public string calcBasicInfoSecond(DateTime dt) { return dt.Second.ToString(); }

        public string calcBasicInfoGozenGogo(DateTime dt)
        {
            // Hours 0 to 11 give 午前 and 12 to 23 give 午後.
            return dt.Hour < 12 ? "午前" : "午後";
        }

        /// <summary>
        /// The first seven week names, Sunday first, replace the default 日 to 土.
        /// </summary>
        public string calcBasicInfoDayOfWeek(DateTime dt, string[] weekName)
        {
            // Names past the seventh are ignored, and with fewer than seven all defaults are used
            // rather than a mix.
            string[] names = weekName.GetLength(0) >= 7 ? weekName : defaultWeekName;
            return names[(int)dt.DayOfWeek];
        }

        /// <summary>
        /// Week of the year, weeks starting on Sunday and the week of 1 January being week 1.
        /// </summary>
        public string calcBasicInfoSumWeekOfYear(DateTime dt)
        {
            int offset = (int)new DateTime(dt.Year, 1, 1).DayOfWeek;
            // Offset counts the days of week 1 that fall before 1 January: 1 January 2026 is a
            // Thursday (4), so 3 January gives (2+4)/7+1 = 1 and Sunday 4 January gives (3+4)/7+1
            // = 2.
            return ((dt.DayOfYear - 1 + offset) / 7 + 1).ToString();
        }

        /// <summary>
        /// Week of the month, counted like the week of the year from the 1st of the month.
        /// </summary>
        public string calcBasicInfoSumWeekOfMonth(DateTime dt)
        {
            int offset = (int)new DateTime(dt.Year, dt.Month, 1).DayOfWeek;
            // 1 March 2026 is a Sunday (offset 0), so 26 March gives 25/7+1 = 4.
            return ((dt.Day - 1 + offset) / 7 + 1).ToString();
        }

        public string calcBasicInfoSumDayOfYear(DateTime dt) { return dt.DayOfYear.ToString(); }

        public string calcBasicInfoHolidayFlag(DateTime dt)
        {
            return m_holidays.ContainsKey(dt.Date) ? "1" : "0";
        }

        public string calcBasicInfoHolidayName(DateTime dt)
        {
            string name;
            return m_holidays.TryGetValue(dt.Date, out name) ? name : "";
        }

        public string calcBasicInfoEndOfMonth(DateTime dt, string format)
        {
            // DaysInMonth handles leap years: February 2028 ends on the 29th.
            DateTime end = new DateTime(dt.Year, dt.Month, DateTime.DaysInMonth(dt.Year, dt.Month));
            return end.ToString(format, DateTimeFormatInfo.InvariantInfo);
        }

        public string calcBasicInfoStartOfNextMonth(DateTime dt, string format)
        {
            // Going through the 1st keeps AddMonths from clamping a late day, and December rolls
            // over to January of the next year.
            return new DateTime(dt.Year, dt.Month, 1).AddMonths(1).ToString(format, DateTimeFormatInfo.InvariantInfo);
        }

        /// <summary>
        /// The month whose closing day (cut) the date falls on or before: with cut 25, 3/25 gives 3
        /// and 3/26 gives 4. A cut past the month's last day closes on the last day.
        /// </summary>
        public string calcBasicInfoCloseDay(DateTime dt, int cut)
        {
            // With cut 31 in February 2026, last is 28, so 28 February gives 2.
            int last = Math.Min(cut, DateTime.DaysInMonth(dt.Year, dt.Month));
            // AddMonths(1).Month turns a December date past the cut into 1.
            return (dt.Day <= last ? dt.Month : dt.AddMonths(1).Month).ToString();
        }

        public string calcBasicInfoTimeOfMonth(DateTime dt)
        {
            // Days 1 to 10 give 初旬, 11 to 20 give 中旬, and 21 onward give 下旬.
            return dt.Day <= 10 ? "初旬" : (dt.Day <= 20 ? "中旬" : "下旬");
        }

        /// <summary>
        /// Only the year fields are compared, so 2026/12/31 to 2027/01/01 gives 1.
        /// </summary>
        public string calcPeriodYear(DateTime from, DateTime to) { return (to.Year - from.Year).ToString(); }

        public string calcPeriodMonth(DateTime from, DateTime to)
        {
            return ((to.Year - from.Year) * 12 + to.Month - from.Month).ToString();
        }

        /// <summary>
        /// Integer division truncates toward zero, so a negative span of 10 days gives -1 rather
        /// than -2.
        /// </summary>
        public string calcPeriodWeek(DateTime from, DateTime to) { return ((to.Date - from.Date).Days / 7).ToString(); }
        public string calcPeriodDay(DateTime from, DateTime to) { return (to.Date - from.Date).Days.ToString(); }
        /// <summary>
        /// The cast truncates, so 90 minutes gives 1 hour.
        /// </summary>
        public string calcPeriodHour(DateTime from, DateTime to) { return ((long)(to - from).TotalHours).ToString(); }
        public string calcPeriodMinutes(DateTime from, DateTime to) { return ((long)(to - from).TotalMinutes).ToString(); }
        public string calcPeriodSecond(DateTime from, DateTime to) { return ((long)(to - from).TotalSeconds).ToString(); }

        /// <summary>
        /// Completed years, then the completed months and days left over: "years,months,days".
        /// </summary>
        public string calcPeriodFullYear(DateTime from, DateTime to)
        {
            int months = fullMonths(from, to);
            // 2026/03/26 to 2026/05/01: fullMonths gives 1, from.AddMonths(1) is 2026/04/26,
            // leaving 5 days, so the result is "0,1,5".
            return (months / 12) + "," + (months % 12) + "," + (to - from.AddMonths(months)).Days;
        }

        public string calcPeriodFullMonth(DateTime from, DateTime to)
        {
            int months = fullMonths(from, to);
            return months + "," + (to - from.AddMonths(months)).Days;
        }

        public string calcPeriodFullWeek(DateTime from, DateTime to)
        {
            // 424 days gives "60,4"; C# % keeps the sign of days, so a negative span yields two
            // negative parts.
            int days = (to - from).Days;
            return (days / 7) + "," + (days % 7);
        }

        /// <summary>
        /// Starts from the calendar month difference and steps one back toward zero when adding
        /// that many months overshoots to. AddMonths clamps to month end, so 1/31 to 2/28 counts as
        /// one full month.
        /// </summary>
        private int fullMonths(DateTime from, DateTime to)
        {
            int months = (to.Year - from.Year) * 12 + to.Month - from.Month;
            if (months > 0 && from.AddMonths(months) > to)
            {
                months--;
            }
            else if (months < 0 && from.AddMonths(months) < to)
            {
                months++;
            }
            return months;
        }

        /// <summary>
        /// AddYears clamps 29 February to 28 February in a non-leap year.
        /// </summary>
        public string calcOffsetYear(DateTime dt, int offset, string format) { return dt.AddYears(offset).ToString(format, DateTimeFormatInfo.InvariantInfo); }
        public string calcOffsetMonth(DateTime dt, int offset, string format) { return dt.AddMonths(offset).ToString(format, DateTimeFormatInfo.InvariantInfo); }
        public string calcOffsetWeek(DateTime dt, int offset, string format) { return dt.AddDays(7 * offset).ToString(format, DateTimeFormatInfo.InvariantInfo); }
        public string calcOffsetDay(DateTime dt, int offset, string format) { return dt.AddDays(offset).ToString(format, DateTimeFormatInfo.InvariantInfo); }
        public string calcOffsetHour(DateTime dt, int offset, string format) { return dt.AddHours(offset).ToString(format, DateTimeFormatInfo.InvariantInfo); }
        public string calcOffsetMinutes(DateTime dt, int offset, string format) { return dt.AddMinutes(offset).ToString(format, DateTimeFormatInfo.InvariantInfo); }
        public string calcOffsetSecond(DateTime dt, int offset, string format) { return dt.AddSeconds(offset).ToString(format, DateTimeFormatInfo.InvariantInfo); }
    }
}
