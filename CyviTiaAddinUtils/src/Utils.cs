/*
 * Static helpers for the add-in that clean strings, handle file paths and names, compare files,
 * check administrator rights, format values, and change TLS protocol settings from app settings.
 * The methods do not depend on one another. The two security protocol methods both modify the
 * process-wide ServicePointManager.SecurityProtocol flags in place, so the order in which they are
 * called decides the final set. Several methods log failures through Log and return a fallback
 * value instead of throwing.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Principal;
using System.Text;
using System.Windows.Forms;

namespace CyviTia.AddinUtils
{
    public static class Utils
    {
        static Utils()
        {
        }

        #region Strings

        /// <summary>
        /// Strips one pair of enclosing single quotes: "'abc'" gives "abc" and "''" gives an empty
        /// string, while a lone "'" is returned as is because the length must exceed one.
        /// </summary>
        public static string StringWithsingleQuotesRemoved(string str)
        {
            if (str.Length > 1 && str.StartsWith("'") && str.EndsWith("'"))
                return str.Substring(1, str.Length - 2);
            return str;
        }

        public static string StringWithControlCharsRemoved(string str)
        {
            var sb = new StringBuilder();
            foreach (var c in str)
            {
                // Keeps every character that is neither a control character nor U+FFFD, the
                // Unicode replacement character, so "a\tb" becomes "ab".
                if (!char.IsControl(c) && c != 0xFFFD)
                {
                    sb.Append(c);
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Doubles each apostrophe, the usual escape inside single-quoted literals: "O'Brien"
        /// becomes "O''Brien".
        /// </summary>
        public static string CheckSearchStringForApostrophes(string str)
        {
            if (str.IndexOf("'") >= 0)
            {
                str = str.Replace("'", "''");
            }
            return str;
        }

        #endregion Strings



        #region Paths and filenames

        public static string GetPathFromDialogBox(string defaultExtension)
        {
            //show the open file dialog box so the user can navigate to the database file
            using var openFileDialog = new OpenFileDialog {DefaultExt = defaultExtension};
            // The dialog result is not read, so the caller gets FileName exactly as it stands once
            // the dialog closes.
            openFileDialog.ShowDialog();
            return openFileDialog.FileName;
        }

        /// <summary>
        /// Deletes each subfolder, with its contents, and each file directly in the app data folder
        /// whose creation date is before today. Items created today stay.
        /// </summary>
        public static void DeleteTempFoldersAndFilesOlderThanToday()
        {
            try
            {
                var tempFolder = Info.AppDataFolderPath;
                if (Directory.Exists(tempFolder))
                {
                    var root = new DirectoryInfo(tempFolder);

                    foreach (var di in root.GetDirectories())
                    {
                        if (di.CreationTime.Date < DateTime.Today)
                        {
                            di.Delete(true);
                        }
                    }

                    foreach (var fi in root.GetFiles())
                    {
                        if (fi.CreationTime.Date < DateTime.Today)
                        {
                            fi.Delete();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // One failure, such as a locked file, ends the whole pass, and items not yet
                // reached stay until a later call.
                Log.Error(ex);
            }
        }

        public static string GetFilenameWithoutIllegalCharacters(string filename)
        {
            // Colons are swapped for a look-alike character before the split, so they survive
            // instead of becoming underscores.
            filename = filename.Replace(":", "꞉");
            // Splitting on the invalid characters and joining with "_" replaces each of them:
            // "a<b>c" becomes "a_b_c".
            return string.Join("_", filename.Split(Path.GetInvalidFileNameChars()));
        }

        public static string GetAttachmentFilePathTrimmedIfTooLong(string path)
        {
            // Keeps the extension and cuts the text before it. For example, a 300-character path
            // ending ".pdf" becomes its first 251 characters plus ".pdf", 255 in all. If trimming
            // throws, the path is logged and returned unchanged.
            try
            {
                //attachment file path must be < 256 characters
                if (path.Length > 255)
                {
                    Log.Record("AttachmentPath: " + path);
                    var extension = GetFilenameWithoutIllegalCharacters(path);
                    extension = Path.GetExtension(path);
                    var lenOfExtAndDot = extension.Length;
                    var lenOfStringToUse = 255 - lenOfExtAndDot;
                    path = path.Substring(0, lenOfStringToUse) + extension;
                }
            }
            catch (Exception)
            {
                Log.Record("Exception. Path: " + path);
            }
            return path;
        }

        public static bool FilesAreEqual(FileInfo first, FileInfo second)
        {
            // Files of different lengths are never equal. Two paths that match ignoring case count
            // as equal without either file being read.
            if (first.Length != second.Length)
                return false;

            if (string.Equals(first.FullName, second.FullName, StringComparison.OrdinalIgnoreCase))
                return true;

            // Counts whole 8-byte blocks, rounded up: a 20-byte file gives 3 blocks, and the last
            // of them holds only 4 new bytes.
            var blockCount = (int)Math.Ceiling((double)first.Length / BYTES_TO_READ);

            using (var fs1 = first.OpenRead())
            using (var fs2 = second.OpenRead())
            {
                var firstBlock = new byte[BYTES_TO_READ];
                var secondBlock = new byte[BYTES_TO_READ];

                for (var i = 0; i < blockCount; i++)
                {
                    fs1.Read(firstBlock, 0, BYTES_TO_READ);
                    fs2.Read(secondBlock, 0, BYTES_TO_READ);

                    // Each pair of blocks is compared as one 64-bit integer, and the first
                    // mismatch returns false.
                    if (BitConverter.ToInt64(firstBlock, 0) != BitConverter.ToInt64(secondBlock, 0))
                        return false;
                }
            }

            return true;
        }

        /// <summary>
        /// One Int64 per comparison, so each read takes 8 bytes.
        /// </summary>
        private const int BYTES_TO_READ = sizeof(Int64);

        #endregion Paths and filenames

        #region Admin privileges

        /// <summary>
        /// Returns true only when the current Windows identity is in the built-in Administrators
        /// role. Any exception is logged and gives false.
        /// </summary>
        public static bool IsUserAdministrator()
        {
            bool isAdmin;
            try
            {
                using var user = WindowsIdentity.GetCurrent();
                var principal = new WindowsPrincipal(user);
                isAdmin = principal.IsInRole(WindowsBuiltInRole.Administrator);
            }
            catch (UnauthorizedAccessException ex)
            {
                Log.Error(ex);
                isAdmin = false;
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                isAdmin = false;
            }

            return isAdmin;
        }

        #endregion Admin privileges

        public static string DateTimeAsStringInLocalFormat(DateTime dt)
        {
            // "f" is the current culture's long date followed by its short time.
            return dt.ToString("f");
        }

        /// <summary>
        /// Joins the items with ", ", so [1, 2, 3] gives "1, 2, 3". For an empty list the trim
        /// throws, the error is logged, and an empty string is returned.
        /// </summary>
        public static string IntListAsString(List<int> intList)
        {
            var sb = new StringBuilder();
            var returnValue = string.Empty;
            try
            {
                foreach (var i in intList)
                {
                    sb.Append(i.ToString());
                    sb.Append(", ");
                }
                returnValue = sb.ToString();
                //trim the final comma and space
                returnValue = returnValue.Substring(0, returnValue.Length - 2);
            }
            catch (Exception ex)
            {
                Log.Error(ex);
            }
            return returnValue;
        }

        public static bool FileIsAnImage(string fileName)
        {
            List<string> imgFileExt = new List<string>(new[] {".JPG", ".JPE", ".BMP", ".GIF", ".PNG"});
            // Matches only five extensions, ignoring case, so ".jpeg", ".tif" or a name with no
            // extension all give false.
            if (imgFileExt.Contains(Path.GetExtension(fileName).ToUpperInvariant()))
            {
                return true;
            }
            return false;
        }
        
        #region Security protocols

        /// <summary>
        /// Reads "SecurityProtocols.Remove" as a comma-separated list of SecurityProtocolType
        /// names, such as "Ssl3, Tls", and clears each one's bit in
        /// ServicePointManager.SecurityProtocol. A missing key does nothing, and names that do not
        /// parse are skipped.
        /// </summary>
        public static void RemoveSecurityProtocols()
        {
            var appSettingsValues = ConfigurationManager.AppSettings["SecurityProtocols.Remove"]?
                .Split(',').Select(o => o.Trim()).ToArray();
            
            if (appSettingsValues == null || appSettingsValues.Length == 0)
            {
                return;
            }

            foreach (var spTypeString in appSettingsValues)
            {
                if (Enum.TryParse(spTypeString, out SecurityProtocolType spType))
                {
                    ServicePointManager.SecurityProtocol &= ~spType;
                }
            }
        }

        /// <summary>
        /// Reads the same list format under "SecurityProtocols.Add" and sets each parsed protocol
        /// with OR. If a name appears in both settings, whichever of the two methods runs last
        /// decides whether that protocol stays enabled.
        /// </summary>
        public static void AddSecurityProtocols()
        {
            var appSettingsValues = ConfigurationManager.AppSettings["SecurityProtocols.Add"]?
                .Split(',').Select(o => o.Trim()).ToArray();
            
            if (appSettingsValues == null || appSettingsValues.Length == 0)
            {
                return;
            }
            
            foreach (var spTypeString in appSettingsValues)
            {
                if (Enum.TryParse(spTypeString, out SecurityProtocolType spType))
                {
                    ServicePointManager.SecurityProtocol |= spType;
                }
            }
        }

        #endregion Security protocols
    }
}
