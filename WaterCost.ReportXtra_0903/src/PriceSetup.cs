/*
 * Declares public static fields (flags, short codes and strings) that any code in the process can
 * read or write; the class has no methods, so each field starts at its default of false, 0 or null
 * until something assigns it.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using WaterCost;

namespace WaterCost.ReportXtra_0903
{
    public class priceSetup
    {
        public static bool blnReportRepeated;

        public static short intDjFw;

        public static string CodeandName;

        public static short intGljCode;

        public static String strGljcode;

        public static bool blnReportContinuous;

        private int i;
    }
}
