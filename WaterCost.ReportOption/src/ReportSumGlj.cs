/*
 * Holds three integer option values with plain get and set accessors; all start at zero, and
 * nothing here limits their range, so any int a caller assigns is kept as is.
 */
using System;

namespace WaterCost.ReportOption
{
    /// <summary> 管理人员导出至其它文件_可选参数设置
    /// 
    /// </summary>
    [Serializable]
    public class ReportSumGlj
    {
        /// <summary>
        /// Serialization of this Serializable class writes these private fields under their names.
        /// </summary>
        private int _Option1;
        private int _Opiton2;
        private int _Opiton3;
        //构造方法
        public ReportSumGlj()
        {

        }
        /// <summary> 可选参数1
        /// 
        /// </summary>
        public int Option1
        {
            get { return _Option1; }
            set { _Option1 = value; }
        }
        /// <summary> 可选参数2
        /// 
        /// </summary>
        public int Option2
        {
            get { return _Opiton2; }
            set { _Opiton2 = value; }
        }
        /// <summary> 可选参数3
        /// 
        /// </summary>
        public int Option3
        {
            get { return _Opiton3; }
            set { _Opiton3 = value; }
        }

    }
}
