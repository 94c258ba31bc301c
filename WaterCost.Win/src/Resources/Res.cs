namespace WaterCost.Win.Resources {
    // This class provides typed access to the resources for CommonCSharp
    // For example, you can use the following code to retrieve a string for the current culture.
    //      string resString = Res.Instance["SharedString"];
    //

    internal sealed class Res {
        private static Res instance;
        private System.Resources.ResourceManager resourceManager;

        // This class instance is cached. The static constructor will only execute once
        // for each application domain that uses this class instance.
        static Res() {
            instance = new Res();
        }

        // This private constructor builds a new ResourceManager.
        // The ResourceManager will be responsible for locating and
        // caching any XYZResources.<culture>.resources file that
        // are associated with this class.
        private Res() {
            // The resource base name is passed through c.AAyrgOPWg.AGndvYpds, so the manifest name
            // cannot be checked by reading this line; a wrong name only fails on the first lookup,
            // not here.
            resourceManager = null;
            resourceManager = new System.Resources.ResourceManager(c.AAyrgOPWg.AGndvYpds("VwBhAHQAZQByAEMAbwBzAHQALgBXAGkAbgAuAHMAdAByAGkAbgBnAHMA"), GetType().Assembly);
        }

        // This instance is used internally to retrieve the singleton instance
        // of this class.
        public static Res Instance {
            get {
                return instance;
            }
        }

        // This method allows you to pass in a string identifier and return the string
        public string this[string key] {
            get {
                // A missing key yields an empty string rather than null, so callers can
                // concatenate or display the result without a null check.
                string value = resourceManager.GetString(key, System.Globalization.CultureInfo.CurrentCulture);
                if (value == null) {
                    return "";
                }
                return value;
            }
        }

        // This method allows you to pass in a string identifier and format arguments
        // and return the formatted string for the current culture.
        public string GetFormatString(string key, params object[] args) {
            // A missing key returns an empty string without formatting, so the args are silently
            // ignored in that case.
            string format = resourceManager.GetString(key, System.Globalization.CultureInfo.CurrentCulture);
            if (format == null) {
                return "";
            }
            // Formatting uses the current culture, so numbers and dates in args follow the user's
            // regional settings; a format string whose placeholders exceed args.Length throws
            // FormatException.
            return string.Format((System.IFormatProvider)System.Globalization.CultureInfo.CurrentCulture, format, args);
        }

        // This method allows you to pass in a string identifier and a separator
        // and return the string of the current culture split into parts.
        public string[] GetStringArray(string key, char separator) {
            // A missing key returns a one-element array holding an empty string, never null or an
            // empty array, so callers can index [0] safely.
            string text = resourceManager.GetString(key, System.Globalization.CultureInfo.CurrentCulture);
            string[] parts, empty;
            char[] separators = new char[1];
            separators[0] = separator;
            if (text == null) {
                empty = new string[1];
                empty[0] = "";
                return empty;
            }
            // Split keeps empty entries, so "a,,b" with ',' gives three parts including an empty
            // middle one.
            parts = text.Split(separators);
            return parts;
        }

        // embedded Resource
        public static System.IO.Stream GetEmbeddedStream(string name) {
            // Looks only in the executing assembly and returns null when the name is not found;
            // the name must include the manifest namespace prefix.
            return System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(name);
        }

        /// <summary>
        /// Unlike the indexer, these helpers read the message with the culture-neutral overload and
        /// do not substitute an empty string, so a missing message key shows a blank box while the
        /// caption still comes through the indexer.
        /// </summary>
        public static void ShowInformation(string key) {
            System.Windows.Forms.MessageBox.Show(
                instance.resourceManager.GetString(key),
                Instance[c.AAyrgOPWg.AGndvYpds("SwBFAFkAXwBDAEEAUABUAEkATwBOAF8ATQBFAFMAUwBBAEcARQA=")],
                System.Windows.Forms.MessageBoxButtons.OK,
                System.Windows.Forms.MessageBoxIcon.Information
                );
        }

        public static void ShowWarning(string key) {
            System.Windows.Forms.MessageBox.Show(
                instance.resourceManager.GetString(key),
                Instance[c.AAyrgOPWg.AGndvYpds("SwBFAFkAXwBDAEEAUABUAEkATwBOAF8AVwBBAFIATgBJAE4ARwA=")],
                System.Windows.Forms.MessageBoxButtons.OK,
                System.Windows.Forms.MessageBoxIcon.Warning
                );
        }

        public static void ShowError(string key) {
            System.Windows.Forms.MessageBox.Show(
                instance.resourceManager.GetString(key),
                Instance[c.AAyrgOPWg.AGndvYpds("SwBFAFkAXwBDAEEAUABUAEkATwBOAF8ARQBSAFIATwBSAA==")],
                System.Windows.Forms.MessageBoxButtons.OK,
                System.Windows.Forms.MessageBoxIcon.Error
                );
        }

        /// <summary>
        /// The default button is Button2 (No), so pressing Enter does not confirm the question;
        /// only an explicit Yes returns true.
        /// </summary>
        public static bool AskYesNo(string key) {
            return System.Windows.Forms.MessageBox.Show(
                instance.resourceManager.GetString(key),
                Instance[c.AAyrgOPWg.AGndvYpds("SwBFAFkAXwBDAEEAUABUAEkATwBOAF8AWQBFAFMATgBPAA==")],
                System.Windows.Forms.MessageBoxButtons.YesNo,
                System.Windows.Forms.MessageBoxIcon.Question,
                System.Windows.Forms.MessageBoxDefaultButton.Button2
                ) == System.Windows.Forms.DialogResult.Yes;
        }
        public static bool AskYesNo(string key, System.Windows.Forms.MessageBoxIcon icon) {
            return System.Windows.Forms.MessageBox.Show(
                instance.resourceManager.GetString(key),
                Instance[c.AAyrgOPWg.AGndvYpds("SwBFAFkAXwBDAEEAUABUAEkATwBOAF8AWQBFAFMATgBPAA==")],
                System.Windows.Forms.MessageBoxButtons.YesNo,
                icon,
                System.Windows.Forms.MessageBoxDefaultButton.Button2
                ) == System.Windows.Forms.DialogResult.Yes;
        }
        /// <summary>
        /// The fixed message key takes two placeholders filled by arg0 and arg1; string.Format
        /// throws if that resource is missing.
        /// </summary>
        public static bool AskYesNoWithArgs(string arg0, string arg1) {
            return System.Windows.Forms.MessageBox.Show(
                string.Format(instance.resourceManager.GetString(c.AAyrgOPWg.AGndvYpds("UwBVAFIARQBfAEQARQBMAEUAVABFAF8AUwBFAEwARQBDAFQARQBEAA==")), arg0, arg1),
                Instance[c.AAyrgOPWg.AGndvYpds("SwBFAFkAXwBDAEEAUABUAEkATwBOAF8AWQBFAFMATgBPAA==")],
                System.Windows.Forms.MessageBoxButtons.YesNo,
                System.Windows.Forms.MessageBoxIcon.Question,
                System.Windows.Forms.MessageBoxDefaultButton.Button2
                ) == System.Windows.Forms.DialogResult.Yes;
        }

        /// <summary>
        /// Returns true only for OK; closing the box or Cancel both give false.
        /// </summary>
        public static bool AskOkCancel(string key) {
            return System.Windows.Forms.MessageBox.Show(
                instance.resourceManager.GetString(key),
                Instance[c.AAyrgOPWg.AGndvYpds("SwBFAFkAXwBDAEEAUABUAEkATwBOAF8ATwBLAEMAQQBOAEMATABFAA==")],
                System.Windows.Forms.MessageBoxButtons.OKCancel,
                System.Windows.Forms.MessageBoxIcon.Warning
                ) == System.Windows.Forms.DialogResult.OK;
        }
    }
}
