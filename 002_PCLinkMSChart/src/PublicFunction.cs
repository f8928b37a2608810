/*
 * Static helpers that read hour and minute fields from a time string, build a date string and
 * compute a weekday index. Each one locates a token such as hh, mm, yyyy or dd in a format string
 * supplied by the caller, then uses the same character position in the value. The time readers
 * return 0 on any failure, while decideDay lets conversion and date errors propagate.
 * ChartOrientation is a nested enum of orientation codes.
 */
using System;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;

namespace PCLinkMSChart
{
    public static class PublicFunction
    {
        /// <summary>
        /// 解讀傳入時間(時)
        /// </summary>
        /// <param name="sTime">ex:下午 02:00:00</param>
        /// <param name="sTimeFormat">ex:hh:mm:ss</param>
        /// <returns>ex:02</returns>
        public static int transOSTime_Hour(string sTime, string sTimeFormat)
        {
            try
            {
                // The format is lowercased, so "HH" and "hh" both match, and the two characters at
                // that index are taken from sTime. For "14:30:00" with "HH:mm:ss" the index is 0,
                // giving "14" and then 14.
                string sTmp = sTime.Substring(sTimeFormat.ToLower().IndexOf("hh"), 2);
                return Convert.ToInt32(sTmp);
            }
            catch
            {
                // Reached when the token is missing (IndexOf gives -1 and Substring throws), when
                // sTime is too short, or when the two characters are not digits. This is the same
                // value a parsed hour of 00 yields.
                return 0;
            }
        }

        /// <summary>
        /// 解讀傳入時間(分)
        /// </summary>
        /// <param name="sTime">ex:下午 02:00:00</param>
        /// <param name="sTimeFormat">ex:hh:mm:ss</param>
        /// <returns>ex:00</returns>
        public static int transOSTime_Minute(string sTime, string sTimeFormat)
        {
            try
            {
                // With "hh:mm:ss" the index of "mm" is 3, so "02:45:00" yields "45" and then 45.
                string sTmp = sTime.Substring(sTimeFormat.ToLower().IndexOf("mm"), 2);
                return Convert.ToInt32(sTmp);
            }
            catch (Exception)
            {
                // As with the hour, any failure returns 0.
                return 0;
            }
        }

        /// <summary>
        /// 解讀傳入日期
        /// </summary>
        /// <param name="iYear"></param>
        /// <param name="iMonth"></param>
        /// <param name="iDay"></param>
        /// <param name="sDateFormat_tmp">ex:yyyy/MM/dd</param>
        /// <returns>ex:2015/01/01</returns>
        internal static string transOSDate(int iYear,
                                         int iMonth,
                                         int iDay,
                                         string sDateFormat_tmp)
        {
            //正規化日期格式(小寫)
            string sDateFormat = sDateFormat_tmp.ToLower();

            //2015/01/01
            string sDate = sDateFormat;
            // The year is padded to four digits, and the month and day to two, so iMonth 3 and
            // iDay 7 become "03" and "07".
            sDate = sDate.Replace("yyyy", iYear.ToString("0000"));
            // Because the format was lowercased, "MM" and "mm" both take the month. The digits
            // already inserted contain no letters, so this replacement and the next cannot disturb
            // them.
            sDate = sDate.Replace("mm", iMonth.ToString("00"));
            sDate = sDate.Replace("dd", iDay.ToString("00"));

            return sDate;
        }
        /// <summary>
        /// 報告僅限定指定星期幾
        /// </summary>
        /// <param name="sNowDate">ex:2015/01/01</param>
        /// <param name="sDateFormat">ex:yyyy/MM/dd</param>
        /// <returns>0:周一~6:週日</returns>
        /// 
        internal static short decideDay(string sNowDate, string sDateFormat)
        {
            //變更為數字
            int iYear = Convert.ToInt32(sNowDate.Substring(sDateFormat.ToLower().IndexOf("yyyy"), 4));
            // The same lowercasing lets "MM" locate the month. The DateTime constructor below
            // throws for an impossible date, and nothing in this method catches it.
            int iMonth = Convert.ToInt32(sNowDate.Substring(sDateFormat.ToLower().IndexOf("mm"), 2));
            int iDay = Convert.ToInt32(sNowDate.Substring(sDateFormat.ToLower().IndexOf("dd"), 2));

            //宣告日期格式的類別
            DateTime dDate = new DateTime(iYear, iMonth, iDay, 1, 1, 1);

            short iShortDay = 0;
            // DayOfWeek numbers Sunday as 0; this switch shifts to a Monday-first index, so Monday
            // becomes 0 and Sunday becomes 6.
            switch (dDate.DayOfWeek)
            {
                case DayOfWeek.Monday: iShortDay = 0; break;
                case DayOfWeek.Tuesday: iShortDay = 1; break;
                case DayOfWeek.Wednesday: iShortDay = 2; break;
                case DayOfWeek.Thursday: iShortDay = 3; break;
                case DayOfWeek.Friday: iShortDay = 4; break;
                case DayOfWeek.Saturday: iShortDay = 5; break;
                case DayOfWeek.Sunday: iShortDay = 6; break;
                default: break;
            }
            return iShortDay;
        }

        /// <summary>
        /// 趨勢報表的圖型(系列1&2&3)之方向
        /// </summary>
        /// <remarks>
        ///  Auto        : VS2008 Chart control內建屬性。自動調整趨勢遠近大小
        ///  Horizontal  : VS2008 Chart control內建屬性。水平
        ///  Rotated90   : VS2008 Chart control內建屬性。垂直(左右兩側)
        ///  Rotated270  : VS2008 Chart control內建屬性。垂直(右左兩側)
        ///  Stacked     : VS2008 Chart control內建屬性。層疊
        ///  
        ///  PCLINK 使用方式:
        ///  ex : LineChart.Orientation = ChartOrientation.Stacked;
        /// </remarks>
        public enum ChartOrientation
        {
            /// <summary>
            /// Explicit values 0 to 4 fix each member's integer, so casts to and from int stay
            /// stable.
            /// </summary>
            Auto = 0, //自動
            Horizontal = 1, //水平
            Rotated90 = 2, //垂直(左右兩側)
            Rotated270 = 3, //垂直(右左兩側)
            Stacked = 4, //層疊
        }
    }
}
