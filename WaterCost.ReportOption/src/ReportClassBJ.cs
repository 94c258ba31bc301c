/*
 * Keeps a flag, a text value and an integer as serializable option values with no behaviour; the
 * empty constructor leaves them false, null and zero.
 */
using System;

namespace WaterCost.ReportOption
{
    /// <summary>
    /// 工本汇总对象
    /// </summary>
    [Serializable]
    public class ReportClassBJ
    {
        //构造方法
        public ReportClassBJ()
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
        /// Because the class is Serializable, this private field's name is part of its serialized
        /// form, so renaming it changes what gets stored.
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
