/*
 * Keeps three option values plus a table that maps fee sort ids to report names. Callers record
 * names with SetReportName and read them back with GetReportName, and the two together keep at
 * most one name per id.
 */
using System;
using System.Collections;
namespace WaterCost.ReportOption
{
    /// <summary> 核算量查询打印对象
    /// 
    /// </summary>
    [Serializable]
    public class FeeSort_ReportName
    {
        /// <summary>
        /// Keys are boxed int fee sort ids and values are report name strings; the constructor
        /// creates the table so both methods can use it without a null check.
        /// </summary>
        private Hashtable _Opitons;
        private bool _Option1;
        private string _Opiton2;
        private int _Opiton3;
        //构造方法
        public FeeSort_ReportName()
        {
            _Opitons = new Hashtable();
        }
        /// <summary> 可选参数1
        /// 
        /// </summary>
        public bool Option1
        {
            get { return _Option1; }
            set { _Option1 = value; }
        }
        /// <summary> 可选参数2
        /// 
        /// </summary>
        public string Option2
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
        /// <summary> 设置报表名
        /// 
        /// </summary>
        /// <param name="reportName">报表名</param>
        public void SetReportName(int feeSortId, string reportName)
        {
            // Replacing an existing entry instead of calling Add avoids the ArgumentException that
            // Hashtable.Add throws on a duplicate key; for example, setting id 3 to "A" and then
            // to "B" leaves "B".
            if (_Opitons.ContainsKey(feeSortId))
            {
                _Opitons[feeSortId] = reportName;
            }
            else
            {
                _Opitons.Add(feeSortId, reportName);
            }
        }
        /// <summary> 读取报表名
        /// 
        /// </summary>
        public string GetReportName(int feeSortId)
        {
            if (_Opitons.ContainsKey(feeSortId))
            {
                return _Opitons[feeSortId].ToString();
            }
            // An id that was never set yields an empty string rather than null.
            return "";
        }
    }
}
