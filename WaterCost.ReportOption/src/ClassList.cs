/*
 * Carries four report option values (two flags, a text value and an integer) as a serializable
 * object with no logic of its own; an untouched instance has both flags false, Option2 null and
 * Option3 zero.
 */
using System;

namespace WaterCost.ReportOption
{
    /// <summary>
    /// 类核算量明细对象
    /// </summary>
    [Serializable]
    public class ClassList
    {
        //构造方法
        public ClassList()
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
        /// Option2 is a string here but a bool in AssortList, so same-named options in these
        /// classes cannot be copied across without conversion.
        /// </summary>
        private string _Opiton2;
        /// <summary>
        /// 可选参数2
        /// </summary>
        public string Option2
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
