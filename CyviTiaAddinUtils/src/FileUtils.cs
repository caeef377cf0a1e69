using System;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace CyviTia.AddinUtils
{
    /// <summary>
    /// Helpers for saving and reading text files.
    /// </summary>
    public static class FileUtils
    {
        static FileUtils()
        {
        }

        /// <summary>
        /// Saves as a Unicode file, necessary for supporting international users.
        /// </summary>
        /// <param name="name"></param>
        /// <param name="text"></param>
        public static void SaveTextFileToAppData(string name, string text)
        {
            // Joined with a literal backslash, so name should be a bare file name with no leading
            // separator.
            string path = Info.AppDataFolderPath + "\\" + name;
            SaveTextFile(path, text);
        }

        /// <summary>
        /// Saves as a Unicode file, necessary for supporting international users.
        /// </summary>
        /// <param name="path"></param>
        /// <param name="text"></param>
        public static void SaveTextFile(string path, string text)
        {
            try
            {
                // FileMode.Create truncates the file, so the seek to the end lands at position 0
                // and the file is overwritten, not appended to.
                using FileStream fstream = new FileStream(path, FileMode.Create, FileAccess.Write) ;
                // A StreamWriter with no encoding argument writes UTF-8 without a byte order mark.
                using StreamWriter sw = new StreamWriter(fstream);
                sw.BaseStream.Seek(0, SeekOrigin.End);
                sw.Write(text);
                sw.Flush();
                sw.Close();
            }
            catch (Exception ex)
            {
                // Failures are shown as a message box and not thrown, so the caller cannot tell
                // the save failed.
                MessageBox.Show(ex.ToString());
            }
        }

        public static string ReadHTMLFromAppData(string fileName)
        {
            // ".html" is added here, so fileName must not include an extension.
            string path = Info.AppDataFolderPath + "\\" + fileName + ".html";
            return ReadTextFile(path);
        }

        public static string ReadTextFile(string path)
        {
            string text = string.Empty;
            try
            {
                // UTF-8 is the default, but a byte order mark for another encoding in the file
                // takes precedence.
                using (StreamReader sr = new StreamReader(path, Encoding.UTF8))
                {
                    text = sr.ReadToEnd();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString(), "Error");
            }
            // Returns an empty string on failure, after the error has been shown to the user.
            return text;
        }




    }


}
