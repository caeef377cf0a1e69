using System.Drawing.Printing;

namespace CyviTia.AddinUtils
{
    /// <summary>
    /// The default printer chosen through SetWindowsDefaultPrinter is kept here (there is no
    /// default-printer API to set under Mono); until one is chosen, the system default is given.
    /// </summary>
    public static class Printer
    {
        private static string chosenDefaultPrinterName;
        private static string previousDefaultPrinterName;

        public static string CurrentWindowsDefaultPrinterName
        {
            get { return chosenDefaultPrinterName ?? new PrinterSettings().PrinterName; }
        }

        /// <summary>
        /// Remembers the default in use before the first change, for ResetPrinterToPreviousWindowsDefault.
        /// </summary>
        public static void SetWindowsDefaultPrinter(string name)
        {
            if (previousDefaultPrinterName == null) previousDefaultPrinterName = CurrentWindowsDefaultPrinterName;
            chosenDefaultPrinterName = name;
        }

        /// <summary>
        /// Without an earlier SetWindowsDefaultPrinter, the system default stays in use.
        /// </summary>
        public static void ResetPrinterToPreviousWindowsDefault()
        {
            chosenDefaultPrinterName = previousDefaultPrinterName;
            previousDefaultPrinterName = null;
        }
    }
}
