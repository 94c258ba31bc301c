/*
 * Stores a flag, a text value and an integer as serializable options with no logic; a fresh
 * instance holds false, null and zero until callers set them.
 */
using System;

namespace WaterCost.ReportOption
{
    /// <summary>
    /// 发卡信息小票设置
    /// </summary>
    [Serializable]
    public class OptionItem
    {
        //构造方法
        public OptionItem()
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
        /// Serialization of this Serializable class records private fields by name, so this field's
        /// name is part of what gets stored.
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
