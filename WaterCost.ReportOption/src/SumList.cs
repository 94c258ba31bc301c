/*
 * Carries six report option values: three integers, then a flag, a text value and another flag. It
 * has no methods beyond accessors, so any meaning or valid range for these values lies with the
 * code that reads them. A fresh instance holds zero, zero, zero, false, null and false.
 */
using System;

namespace WaterCost.ReportOption
{
    /// <summary> 汇总对象设置
    /// 
    /// </summary>
    [Serializable]
    public class SumList
    {
        //构造方法
        public SumList()
        {

        }
        #region 属性声明
        private int _Option1;

        /// <summary>
        /// 可选参数1
        /// </summary>
        public int Option1
        {
            get { return _Option1; }
            set { _Option1 = value; }
        }
        private int _Option2;
        /// <summary>
        /// 可选参数2
        /// </summary>
        public int Option2
        {
            get { return _Option2; }
            set { _Option2 = value; }
        }
        private int _Option3;
        /// <summary>
        /// 可选参数3
        /// </summary>
        public int Option3
        {
            get { return _Option3; }
            set { _Option3 = value; }
        }
        private bool _Option4;
        /// <summary>
        /// 可选参数4
        /// </summary>
        public bool Option4
        {
            get { return _Option4; }
            set { _Option4 = value; }
        }

        /// <summary>
        /// Option5 is the only reference-typed option in this class, so it is the only one that can
        /// be null, and it stays null until assigned.
        /// </summary>
        private string _Option5;
        /// <summary>
        /// 可选参数5
        /// </summary>
        public string Option5
        {
            get { return _Option5; }
            set { _Option5 = value; }
        }

        private bool _Option6;
        /// <summary>
        /// 可选参数6
        /// </summary>
        public bool Option6
        {
            get { return _Option6; }
            set { _Option6 = value; }
        }
        #endregion
    }
}
