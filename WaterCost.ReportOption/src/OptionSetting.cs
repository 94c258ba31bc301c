/*
 * Holds three option values (a flag, a text value and an integer) with plain accessors; with the
 * empty constructor they start as false, null and zero.
 */
using System;

namespace WaterCost.ReportOption
{

    /// <summary>
    /// 用户信息查询打印设置
    /// </summary>
    [Serializable]
    public class OptionSetting
    {
        //构造方法
        public OptionSetting()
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
        /// Serialization of this Serializable class stores fields by name, so renaming this field
        /// alters the serialized shape of the object.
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
