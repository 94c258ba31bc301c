/*
 * Holds three report option values, two flags and one integer, with no behaviour beyond accessors;
 * since the constructor is empty, a new instance starts with both flags false and the integer
 * zero.
 */
using System;

namespace WaterCost.ReportOption
{
    /// <summary>
    /// 汇总对象
    /// </summary>
    [Serializable]
    public class AssortList
    {
        //构造方法
        public AssortList()
        {

        }
        #region 属性声明
        private bool _Option1;
        /// <summary>
        /// 可选参数1
        /// </summary>
        public bool Option1
        {
            get { return _Option1; }
            set { _Option1 = value; }
        }
        /// <summary>
        /// Serialization of this Serializable class stores private fields by name, so this field's
        /// name is part of the stored form.
        /// </summary>
        private bool _Opiton2;
        /// <summary>
        /// 可选参数2
        /// </summary>
        public bool Option2
        {
            get { return _Opiton2; }
            set { _Opiton2 = value; }
        }
        private int _Opiton3;
        /// <summary>
        /// 可选参数3
        /// </summary>
        public int Option3
        {
            get { return _Opiton3; }
            set { _Opiton3 = value; }
        }

        #endregion
    }
}
