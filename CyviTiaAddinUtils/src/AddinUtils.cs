/*
 * Sets up the add-in's shared helpers from the Outlook application and assembly details: error
 * handling, product info, logging, date lookup tables, then messages.
 */
using Microsoft.Office.Interop.Outlook;

namespace CyviTia.AddinUtils
{
    public static class AddinUtils
    {
        public static void Init(_Application olApp, Microsoft.VisualBasic.ApplicationServices.AssemblyInfo addinInfo)
        {
            ErrorHandler.Init(olApp);
            Info.Init(olApp,addinInfo); 
            Log.Init(); 
            DateUtils.Init();
            MessageUtils.Init();
        }
    }
}
