/*
 * Stores three option values (a flag, a text value and an integer) and does nothing else; because
 * the constructor is empty, a new instance reads false, null and zero until callers assign them.
 */
using System;

namespace WaterCost.ReportOption
{
    /// <summary>
    /// 上交确认明细
    /// </summary>
    [Serializable]
    public class MachineListDetail
    {
        //构造方法
        public MachineListDetail()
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
        /// Serialization of this Serializable class writes private fields keyed by their names, so
        /// renaming this field changes the stored form.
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
