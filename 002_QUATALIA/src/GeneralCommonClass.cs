/*
 * Static helpers for 2D geometry on AutoCAD Point2d values. One gives the angle in radians between
 * two lines from their endpoints, and the other gives the distance between two points. The methods
 * are independent and share no state.
 */
using System;
using System.Windows.Forms;

using Autodesk;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace QUATALIA
{
    class GeneralCommonClass
    {
        #region//两直线的夹角
        /// <summary>
        /// 计算两条线的夹角
        /// </summary>
        /// <param name="_cross1_start">第一条线起点</param>
        /// <param name="_cross1_end">第一条线终点</param>
        /// <param name="_cross2_start">第二条线起点</param>
        /// <param name="_cross2_end">第二条线终点</param>
        internal static double TwoCrossAngle(Point2d _cross1_start, Point2d _cross1_end, Point2d _cross2_start, Point2d _cross2_end)
        {
            double start_cross1_px = _cross1_start.X;//定义线1起点X坐标
            double start_cross1_py = _cross1_start.Y;//定义线1起点Y坐标
            double end_cross1_px = _cross1_end.X;//定义线1终点X坐标
            double end_cross1_py = _cross1_end.Y;//定义线1终点Y坐标
            double start_cross2_px = _cross2_start.X;//定义线2起点X坐标
            double start_cross2_py = _cross2_start.Y;//定义线2起点Y坐标
            double end_cross2_px = _cross2_end.X;//定义线2终点X坐标
            double end_cross2_py = _cross2_end.Y;//定义线2终点Y坐标

            double angle1 = 0;
            double angle2 = 0;

            #region//提取出两条线的进积Th1和Th2
            // Only an exactly zero X span counts as vertical, and a vertical line takes the
            // direction π/2.
            if (end_cross1_px - start_cross1_px == 0)
            {
                // A degenerate line whose two points coincide also lands here and is treated as
                // vertical.
                angle1 = Math.PI / 2;
            }
            if (end_cross2_px - start_cross2_px == 0)
            {
                angle2 = Math.PI / 2;
            }

            // Atan of the slope ignores which end is the start, so reversing a line keeps its
            // value, which lies in (-π/2, π/2).
            if (end_cross1_px - start_cross1_px != 0) angle1 = Math.Atan((end_cross1_py - start_cross1_py) / (end_cross1_px - start_cross1_px));
            if (end_cross2_px - start_cross2_px != 0) angle2 = Math.Atan((end_cross2_py - start_cross2_py) / (end_cross2_px - start_cross2_px));
            #endregion


            // The result is in [0, π) and is not reduced to the acute angle. For example, slope -1
            // gives -π/4 and a vertical line gives π/2, so the result is 3π/4. Lines (0,0)-(1,1)
            // and (0,0)-(0,2) give π/4.
            return Math.Abs(angle1 - angle2);
        }
        #endregion


        #region//求两点间直线距离
        /// <summary>
        /// 求两点间的长度
        /// </summary>
        /// <param name="_line_start">直线起点</param>
        /// <param name="_line_end">直线终点</param>
        internal static double TwoPointDistance(Point2d _line_start, Point2d _line_end)
        {
            double temp1, temp2;
            double start_px = _line_start.X;//定义线1起点X坐标
            double start_py = _line_start.Y;//定义线1起点Y坐标
            double end_px = _line_end.X;//定义线1终点X坐标
            double end_py = _line_end.Y;//定义线1终点Y坐标
            // The differences are squared, so point order does not matter. For example, (1,2) to
            // (4,6) gives 3 and 4, so the distance is 5.
            temp1 = end_px - start_px;
            temp2 = end_py - start_py;

            //获取直线距离
            return Math.Sqrt(temp1 * temp1 + temp2 * temp2);

        }
        #endregion
    }
}
