/*
 * Six shared colors, three for averages and three for lines. The series classes read COLOR_Line1
 * and COLOR_Avg1 as field defaults, and because these statics are writable, changes affect only
 * objects created afterwards.
 */
using System.Drawing;

namespace PCLinkMSChart
{
    /// <summary>
    /// 定義整個MSCHART的主要線段顏色
    /// </summary>
    public struct default_COLOR
    {
        public static Color COLOR_Avg1 = System.Drawing.Color.FromArgb(0, 128, 192); //第一組藍色
        public static Color COLOR_Avg2 = System.Drawing.Color.FromArgb(194, 41, 137);//第二組洋紅色
        public static Color COLOR_Avg3 = System.Drawing.Color.FromArgb(242, 121, 0); //第三組橘色
        public static Color COLOR_Line1 = System.Drawing.Color.FromArgb(0, 0, 160);
        public static Color COLOR_Line2 = System.Drawing.Color.FromArgb(113, 23, 115);
        public static Color COLOR_Line3 = System.Drawing.Color.FromArgb(174, 87, 0);
    }
}
