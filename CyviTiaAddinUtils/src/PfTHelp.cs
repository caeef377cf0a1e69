/*
 * Opens online help for the part of the add-in the user is in. ShowWebPage maps a WebPage value to
 * a fixed help address and passes it to Process.Start. Any exception from starting it goes to
 * ErrorHandler and is not passed to the caller. currentWebPage is a public static value shared by
 * all callers and starts at WizardLoad.
 */
using System;
using System.Diagnostics;

namespace CyviTia.AddinUtils
{
    public static class PfTHelp
    {
        #region Declarations
        /// <summary>
        /// Several values point at anchors on one shared page; others have pages of their own.
        /// </summary>
        public enum WebPage
        {
            WizardLoad,
            Welcome,
            SplittingMessages,
            Register,
            Senders,
            MessageTabs,
            MessageGrid,
            Layout,
            Cover,
            Preview,
            Output,
            Feedback,
            Registered,
            About,
            Menu3,
            SearchAssistant3,
            Process3
        }
        /// <summary>
        /// Public mutable static field; it is not read in this class, so callers set and read it
        /// themselves.
        /// </summary>
        public static WebPage currentWebPage = WebPage.WizardLoad;
        #endregion
        // Context help
        public static void ShowWebPage(WebPage page)
        {
            string url = string.Empty;
            // WizardLoad and Process3 have no case, so url stays empty for them.
            switch (page)
            {
                case WebPage.Welcome:
                    url = "http://product-help.example/how-it-works/#Welcome";
                    break;
                case WebPage.SplittingMessages:
                    url = "http://product-help.example/how-pft-splits-messages/";
                    break;
                case WebPage.Register:
                    url = "http://product-help.example/how-it-works/#Register";
                    break;
                case WebPage.Senders:
                    url = "http://product-help.example/how-it-works/#Senders";
                    break;
                case WebPage.MessageTabs:
                    url = "http://product-help.example/how-it-works/#MessageTabs";
                    break;
                case WebPage.MessageGrid:
                    url = "http://product-help.example/how-it-works/#MessagesGrid";
                    break;
                case WebPage.Layout:
                    url = "http://product-help.example/how-it-works/#LayoutOptions";
                    break;
                case WebPage.Cover:
                    url = "http://product-help.example/how-it-works/#Cover";
                    break;
                case WebPage.Preview:
                    url = "http://product-help.example/how-it-works/#Preview";
                    break;
                case WebPage.Output:
                    url = "http://product-help.example/how-it-works/#Output";
                    break;
                case WebPage.Feedback:
                    url = "http://product-help.example/how-it-works/#Feedback";
                    break;
                case WebPage.Registered:
                    url = "http://product-help.example/how-it-works/#RegistrationDetails";
                    break;
                case WebPage.About:
                    url = "http://product-help.example/how-it-works/#About";
                    break;
                case WebPage.Menu3:
                    url = "http://product-help.example/menu/";
                    break;
                case WebPage.SearchAssistant3:
                    url = "http://product-help.example/search-assistant/";
                    break;
            }
            try
            {
                // The address is handed to the operating system as a process start request, not
                // fetched by this code.
                Process.Start(url);
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex, "", "");
            }
        }
    }
}
