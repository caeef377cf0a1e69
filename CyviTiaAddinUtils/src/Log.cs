/*
 * Buffers a plain-text trace of activity in one shared StringBuilder and appends it to a log file
 * in an "Add-in Express" folder under the user's Documents folder. The static constructor calls
 * Init, which deletes the previous file and writes a header with an environment summary once
 * Info.ProductCode is non-null. Callers then add lines through NewMethod/EndMethod pairs, Record,
 * List and Error, and text reaches disk only when WriteToFile runs (directly, from Error or from
 * ShowLog) and clears the buffer. NewMethod and EndMethod share a name stack and an indent
 * counter, so nested entries move right by three columns per level. Error drops a report whose
 * signature matches the previous one.
 */
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Collections.Concurrent;

namespace CyviTia.AddinUtils
{
    public static class Log
    {
        /// <summary>
        /// Runs Init on first use of the class. If Info.ProductCode is still null then, nothing is
        /// written and initialized stays false, so a later explicit Init call can still do the
        /// setup.
        /// </summary>
        static Log()
        {
            Init();
        }

        /// <summary>
        /// The one buffer every writer appends to and BufferedText reads. It is emptied by setting
        /// Length to 0 after each successful flush.
        /// </summary>
        public static readonly StringBuilder sb = new StringBuilder();
        private static readonly int incrementUnit = 3;
        private static string fileName = string.Empty;
        private static string filePath;
        private static int indentCount = 0;
        private static Stack<string> methodNameStack = new Stack<string>();
        private static bool initialized = false;
        /// <summary>
        /// Only one signature is remembered, so only back-to-back duplicates are dropped. Errors A,
        /// B, A produce three reports.
        /// </summary>
        private static string lastErrorSignature = string.Empty;

        public static void Init()
        {
            try
            {
                if (initialized)
                    return;

                if (Info.ProductCode == null)
                    return;

                // Each session starts a fresh file. This call also sets filePath, which the
                // AppendAllText below uses.
                DeletePreviousLog();
                AddLogHeader();
                sb.Append(Info.EnvironmentSummary);
                sb.AppendLine("Windows default printer: " + Printer.CurrentWindowsDefaultPrinterName);
                sb.AppendLine(Info.StartupLog);
                // Leaves indentCount at one step (3), so later top-level entries are indented
                // rather than flush with the header.
                IncrementIndent();
                File.AppendAllText(filePath, sb.ToString());
                sb.Length = 0;
                // Set only after the write succeeds. If anything above throws, a message box shows
                // the error and Init can run again on a later call.
                initialized = true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        public static void AddLogHeader()
        {
            // Clears the buffer first, so any text still pending is discarded when this is called.
            sb.Length = 0;
            sb.AppendLine("-----------------------------------------------------------");
            sb.AppendLine(string.Format("{0} Log file: {1} {2}", Info.ProductName, DateTime.Now.ToLongDateString(), DateTime.Now.ToShortTimeString()));
            sb.AppendLine("-----------------------------------------------------------");
        }

        private static void DeletePreviousLog()
        {
            filePath = GetFilePath();
            if (File.Exists(filePath))
            {
                File.Delete(filePath);
            }
        }

        /// <summary>
        /// Recomputed on every flush, so the name follows the current Info.ProductName. Creates the
        /// folder as a side effect. Example: ProductName "Foo" gives "&lt;Documents&gt;\Add-in
        /// Express\Foo Log.txt".
        /// </summary>
        private static string GetFilePath()
        {
            if (string.IsNullOrEmpty(Info.ProductName))
            {
                fileName = "CyviTia Log.txt";
            }
            else
            {
                fileName = string.Format("{0} Log.txt", Info.ProductName);
            }

            string userDocumentsPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            userDocumentsPath += @"\Add-in Express";
            if (!Directory.Exists(userDocumentsPath))
            {
                Directory.CreateDirectory(userDocumentsPath);
            }

            return string.Format(@"{0}\{1}", userDocumentsPath, fileName);
        }

        /// <summary>
        /// Lists the names of all assemblies loaded in the current AppDomain, sorted with the
        /// default string comparer, between blank lines.
        /// </summary>
        private static string AssemblyList()
        {
            StringBuilder sb = new StringBuilder();

            AppDomain currentDomain = AppDomain.CurrentDomain;
            System.Reflection.Assembly[] assembliesInMemory = currentDomain.GetAssemblies();

            sb.AppendLine();
            sb.AppendLine("*** Installed assemblies ***");

            List<string> lst = new List<string>();
            foreach (System.Reflection.Assembly currentAssembly in assembliesInMemory)
            {
                lst.Add(currentAssembly.ToString());
            }

            lst.Sort();
            foreach (string str in lst)
                sb.AppendLine(str);

            sb.AppendLine();
            return sb.ToString();
        }

        /// <summary>
        /// Empty until GetFilePath has run at least once.
        /// </summary>
        public static string FileName
        {
            get
            {
                return fileName;
            }
        }
        /// <summary>
        /// Null until Init, WriteToFile or DeleteFile sets it.
        /// </summary>
        public static string FilePath
        {
            get
            {
                return filePath;
            }
        }
        public static string BufferedText
        {
            get
            {
                return sb.ToString();
            }
        }


        // use method names in your recording as "method_name" as a convention to make recording traceable
        public static void NewMethod(string methodName)
        {
            // A name starting with "***" marks a section. It gets a blank line before it and no
            // "In " prefix, and EndMethod likewise omits "Leaving " for it.
            methodNameStack.Push(methodName);
            if (methodName.StartsWith("***"))
            {
                sb.AppendLine();
            }
            sb.Append(DateTime.Now.ToLongTimeString());
            sb.Append(IndentString());
            if (!methodName.StartsWith("***"))
            {
                sb.Append("In ");
            }
            sb.AppendLine(methodName);
            // The indent is raised after the line is written, so the method's own line sits at the
            // outer level and its nested entries one step deeper.
            IncrementIndent();
        }

        /// <summary>
        /// A null or empty action gives a bare blank line with no timestamp.
        /// </summary>
        public static void Record(string action)
        {
            if (string.IsNullOrEmpty(action))
            {
                sb.AppendLine();
            }
            else
            {
                sb.Append(DateTime.Now.ToLongTimeString());
                sb.Append(IndentString());
                sb.AppendLine(action);
            }
        }

        /// <summary>
        /// Writes the item with no timestamp or indent. Null or empty items are skipped.
        /// </summary>
        public static void List(string item)
        {
            if (!(string.IsNullOrEmpty(item)))
            {
                sb.AppendLine(item);
            }
        }

        public static void BlankLine()
        {
            sb.AppendLine();
        }

        public static void EndMethod()
        {
            // The indent is lowered before writing, so the "Leaving" line lines up with its "In"
            // line. Example: NewMethod at 3 writes at 3 and raises to 6; EndMethod drops back to 3
            // and writes at 3.
            DecrementIndent();
            // An EndMethod with no matching NewMethod only lowers the indent (never below 0) and
            // writes nothing.
            if ((methodNameStack.Count > 0))
            {
                string previousMethodName = methodNameStack.Pop();
                sb.Append(DateTime.Now.ToLongTimeString());
                sb.Append(IndentString());

                if (!previousMethodName.StartsWith("***"))
                {
                    sb.Append("Leaving ");
                }

                sb.AppendLine(previousMethodName);
            }
        }

        public static void RecordAsSeparateParagraph(string action)
        {
            if (string.IsNullOrEmpty(action))
            {
                sb.AppendLine();
            }
            else
            {
                sb.AppendLine();
                sb.Append(DateTime.Now.ToLongTimeString());
                sb.Append(IndentString());
                sb.AppendLine(action);
            }
        }

        public static void Clear()
        {
            sb.Length = 0;
        }

        /// <summary>
        /// Recurses down the InnerException chain, appending each level after its parent, without
        /// the five-space indent used in Error.
        /// </summary>
        private static string InnerExceptionDetails(Exception ex)
        {
            string site = string.Empty;
            if ((ex.TargetSite != null))
                site = ex.TargetSite.Name;

            StringBuilder sb = new StringBuilder();

            sb.AppendLine("Inner exception message: ");
            sb.AppendLine(ex.Message);

            sb.AppendLine("Inner exception target site: ");
            sb.AppendLine(site);

            sb.AppendLine("Inner exception source: ");
            sb.AppendLine(ex.Source);

            if (ex.StackTrace != null)
            {
                sb.AppendLine("Inner exception stack trace: ");
                sb.AppendLine(ex.StackTrace);
            }

            if (ex.InnerException != null)
            {
                sb.AppendLine(InnerExceptionDetails(ex.InnerException));
            }

            return sb.ToString();
        }

        /// <summary>
        /// The signature includes the product, site, exception type, message, context and version,
        /// but not the parameters or stack trace. Two errors that differ only in those count as
        /// repeats.
        /// </summary>
        public static void Error(Exception ex, string context = "", string parameters = "", bool messageShownToUser = false)
        {
            string signature = string.Empty;

            string site = string.Empty;
            if ((ex.TargetSite != null))
                site = ex.TargetSite.Name;

            // Example: product "P", site "Open", an System.IO.IOException with message "Denied",
            // empty context and version "1.0" give "Error in P at Open : System.IO.IOException
            // Denied  (v.1.0)".
            signature = string.Format("Error in {0} at {1} : {2}.{3} {4} {5} (v.{6})", new object[]{
                Info.ProductName,
                site,
                ex.GetType().Namespace,
                ex.GetType().Name,
                ex.Message,
                context,
                Info.ProductVersion});

            // A repeat of the immediately previous signature appends nothing and does not flush.
            if (signature == lastErrorSignature)
            {
            }
            else
            {
                lastErrorSignature = signature;

                sb.AppendLine();
                if ((messageShownToUser))
                    sb.AppendLine("     !!!!! Error details (displayed to user) !!!!!");
                else
                    sb.AppendLine("     !!!!! Error details (logged but not displayed) !!!!!");

                sb.AppendLine("     Error Signature: " + signature);

                sb.Append("     Message: ");
                sb.AppendLine(ex.Message);

                sb.Append("     Site: ");
                sb.AppendLine(site);

                sb.Append("     Context: ");
                sb.AppendLine(context);

                sb.Append("     Parameters: ");
                sb.AppendLine(parameters);

                if (ex.StackTrace != null)
                {
                    sb.Append("     Stack Trace: ");
                    sb.AppendLine(ex.StackTrace);
                }

                if (ex.InnerException != null)
                {
                    sb.AppendLine(InnerExceptionDetails(ex.InnerException));
                }

                sb.AppendLine("     !!!!! Error report end !!!!!");
                sb.AppendLine();

                // Flushes at once, so the report reaches disk together with any trace lines
                // buffered before it.
                WriteToFile();
            }
        }

        /// <summary>
        /// Appends only. The text stays in the buffer until the next flush.
        /// </summary>
        public static void ErrorRepeating()
        {
            sb.AppendLine("     Error repeating");
            sb.AppendLine();
        }

        public static void WriteToFile()
        {
            try
            {
                // With an empty buffer nothing happens: the file is not touched and the folder is
                // not created.
                if (sb.Length > 0)
                {

                    filePath = GetFilePath();
                    File.AppendAllText(filePath, sb.ToString());
                    sb.Length = 0;
                }
            }
            catch (Exception ex)
            {
                // On failure the buffer is kept, so the same text is tried again on the next
                // flush.
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Removes only the file. The buffered text is left in place.
        /// </summary>
        public static void DeleteFile()
        {
            try
            {
                filePath = GetFilePath();
                File.Delete(filePath);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        public static void ShowLog()
        {
            WriteToFile();
            try
            {
                // Flushes first so the opened file includes buffered text, then hands the path to
                // the shell to open with its associated program.
                System.Diagnostics.Process.Start(filePath);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        #region helper_functions

        private static void IncrementIndent()
        {
            indentCount = indentCount + incrementUnit;
        }

        private static void DecrementIndent()
        {
            indentCount = indentCount - incrementUnit;
            // Clamped so that extra EndMethod calls cannot drive the indent negative.
            if (indentCount < 0)
            {
                indentCount = 0;
            }
        }

        private static string IndentString()
        {
            // PadRight pads " " to indentCount characters but never shortens it. Counts 0 and 3
            // both give a string of 1 and 3 spaces respectively, and 6 gives 6 spaces.
            return " ".PadRight(indentCount);
        }
        #endregion
    }
}
