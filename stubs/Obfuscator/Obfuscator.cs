// Stands in for the runtime of the obfuscator that 001's C# files were built with (their hidden
// strings and its message helper). Nothing is decoded: a hidden string stays as written.
namespace c {
    internal static class AAyrgOPWg {
        internal static string AGndvYpds(string text) {
            return text;
        }
    }
}

namespace b {
    internal static class ACJroXLq {
        internal static void ADJV1HnCDmXd(string text) {
            System.Windows.Forms.MessageBox.Show(text);
        }
    }
}
