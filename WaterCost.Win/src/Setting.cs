/*
 * Keeps the application's UI configuration and a per-screen column-width table in static fields.
 * Read loads both through ConfigManager and Save writes both back. Read must run first, because
 * every property dereferences uiConfig or widthTable, and both start null. The properties read and
 * change the loaded objects, so changes persist only when Save is called later.
 */
namespace WaterCost.Win {
    public class Setting {
        static private UIConfig uiConfig;
        static private XmlSerializableHashtable widthTable;
        static private string sectionKey;

        private Setting() {
        }

        /// <summary>
        /// Stores the width key so that Save writes back to the same section. A missing UI section
        /// quietly falls back to a new UIConfig. The return value only reports whether a stored
        /// width table existed; false means an empty table was created in its place.
        /// </summary>
        public static bool Read(string widthSectionKey) {
            sectionKey = widthSectionKey;
            uiConfig = (UIConfig)ConfigManager.Read(c.AAyrgOPWg.AGndvYpds("VQBJAEMAbwBuAGYAaQBnAA=="));
            if (uiConfig == null) {
                uiConfig = new UIConfig();
            }

            widthTable = (XmlSerializableHashtable)ConfigManager.Read(sectionKey);
            if (widthTable == null) {
                widthTable = new XmlSerializableHashtable();
                return false;
            } else {
                return true;
            }
        }

        public static void Save() {
            ConfigManager.Write(c.AAyrgOPWg.AGndvYpds("VQBJAEMAbwBuAGYAaQBnAA=="), uiConfig);
            ConfigManager.Write(sectionKey, widthTable);
        }

        #region 屬性
        public static bool GridColorUseDefault {
            get {
                return uiConfig.GridColor.UseDefault;
            }

            set {
                uiConfig.GridColor.UseDefault = value;
            }
        }

        public static UIConfig.CurrThemeEnum CurrTheme {
            get {
                return uiConfig.CurrTheme;
            }

            set {
                uiConfig.CurrTheme = value;
            }
        }

        public static UIConfig.GridColorGroup GridColor {
            get {
                return uiConfig.GridColor;
            }

            set {
                uiConfig.GridColor = value;
            }
        }

        public static UIConfig.UIThemeEnum UITheme {
            get {
                return uiConfig.MenuTheme;
            }

            set {
                uiConfig.MenuTheme = value;
            }
        }



        /// <summary>
        /// 用key值回傳欄位寬度陣列
        /// </summary>
        /// <param name="key">key值表示一個畫面</param>
        public static int[] get_Widths(string key) {
            // Returns null when the key has no entry, because the Hashtable indexer yields null
            // and the cast passes it through.
            return (int[])WidthGroup[key];
        }

        /// <summary>
        /// 設定某個key值的欄位寬度陣列
        /// </summary>
        /// <param name="key">key值表示一個畫面</param>
        /// <param name="Value">寬度陣列</param>
        public static void set_Widths(string key, int[] Value) {
            WidthGroup[key] = Value;
        }

        /// <summary>
        /// widths 是專門存每個欄位的寬度設定，是以欄位全稱為Key值的Hashtable
        /// </summary>
        public static System.Collections.Hashtable WidthGroup {
            get {
                // Both get_Widths and set_Widths go through this property, so they share the
                // contents of the widthTable that Read loaded.
                return widthTable.InnerHashtable;
            }
        }
        #endregion
    }
}
