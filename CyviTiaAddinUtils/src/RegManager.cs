using Microsoft.Win32;

namespace CyviTia.AddinUtils
{
    /// <summary>
    /// Settings are string values under HKEY_CURRENT_USER\Software\{company}\{product}, named by
    /// the RegKey fields here and in PfTOptions. Read also takes a full path starting with
    /// "HKEY_", whose last part is the value name.
    /// </summary>
    public static class RegManager
    {
        public static string RegKeyEvalsUsed = "EvalsUsed";
        public static string RegKeyFormHeight = "FormHeight";
        public static string RegKeyFormLeft = "FormLeft";
        public static string RegKeyFormTop = "FormTop";
        public static string RegKeyFormWidth = "FormWidth";
        public static string RegKeyFormWindowState = "FormWindowState";
        public static string RegKeyLastVersionNumberFromWeb = "LastVersionNumberFromWeb";

        private static string ProductKeyPath
        {
            get { return @"HKEY_CURRENT_USER\Software\" + Info.CompanyName + @"\" + Info.ProductName; }
        }

        /// <summary>
        /// Returns null when the value or its key is missing.
        /// </summary>
        public static string Read(string name)
        {
            string keyPath = ProductKeyPath;
            if (name.StartsWith("HKEY_"))
            {
                keyPath = name.Substring(0, name.LastIndexOf('\\'));
                name = name.Substring(name.LastIndexOf('\\') + 1);
            }
            return Registry.GetValue(keyPath, name, null)?.ToString();
        }

        /// <summary>
        /// A null value is stored as an empty string.
        /// </summary>
        public static void Write(string name, string value)
        {
            Registry.SetValue(ProductKeyPath, name, value ?? string.Empty);
        }

        /// <summary>
        /// True only for a stored "True" (any case); missing or other text gives false.
        /// </summary>
        public static bool BooleanFromRegValue(string name)
        {
            return bool.TryParse(Read(name), out bool value) && value;
        }

        /// <summary>
        /// 0 when the value is missing or not a whole number.
        /// </summary>
        public static int IntFromRegValue(string name)
        {
            int.TryParse(Read(name), out int value);
            return value;
        }
    }
}
