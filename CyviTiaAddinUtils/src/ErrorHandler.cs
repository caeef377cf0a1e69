using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Reflection;
using System.Windows.Forms;
using System.IO;
using System.Configuration;
using Microsoft.Office.Interop.Outlook;
using Outlook = Microsoft.Office.Interop.Outlook;
using Exception = System.Exception;

namespace CyviTia.AddinUtils
{
    /// <summary>
    /// Static, so the duplicate tracking and the attached mail item are shared by every caller in
    /// the process. Handle assumes one error at a time and takes no lock around them.
    /// </summary>
    public static class ErrorHandler
    {
        /// <summary>
        /// Signature of the error being handled now. It is also used as the subject and ID line of
        /// the report email, so SendErrorMessage depends on Handle setting it first.
        /// </summary>
        static string errorSignature = string.Empty;
        /// <summary>
        /// Starts empty, and a built signature always begins with "Error in", so the first error
        /// can never count as a repeat.
        /// </summary>
        static string lastErrorSignature = string.Empty;
        /// <summary>
        /// Counts back-to-back repeats of one signature. It returns to zero when a different error
        /// arrives.
        /// </summary>
        static int errorLoopCounter = 0;
        
        /// <summary>
        /// String used in exceptions when a date cannot be parsed correctly.
        /// Used when notifying user of an error.
        /// </summary>
        public static string notRecognizedAsDateTime = "String was not recognized as a valid DateTime.";

        /// <summary>
        /// Holds the last item passed through the MailItem setter until it is replaced. There is no
        /// getter, so only the report code reads it.
        /// </summary>
        private static MailItem oMail;


        /// <summary>
        /// To be called by add-ins put together with LicenceMessage and MailItem, to make sure that
        /// if an error occurs the developers get the most complete information possible.
        /// </summary>
        /// <param name="outlookApp"></param>
        internal static void Init(Outlook._Application outlookApp)
        {
            // SendErrorMessage creates the report email from this application object, so a report
            // can only be sent after it is set.
            OutlookApplication = outlookApp;
        }

        /// <summary>
        /// Set by add-ins so that if an error occurs we always have the user's licence information
        /// to send with the error report.
        /// </summary>
        public static string LicenceMessage { get; set; }

        /// <summary>
        /// When showing an email or appointment an add-in should pass the current mail or
        /// appointment item here. This makes sure that if an error occurs, user can send the 
        /// email or appointment item with their message to the developers to help debug.
        /// </summary>
        public static MailItem MailItem
        {
            set { oMail = value; }
        }

        /// <summary>
        /// Outlook._Application.  Utilities need to retrieve this at startup.
        /// </summary>
        public static Outlook._Application OutlookApplication { get; set; }

        /// <summary>
        /// Central location for error handling code.
        /// </summary>
        /// <param name="ex"></param>
        /// <param name="context">Details of what the user was doing when the error occurred.
        /// Sometimes useful, but long context text means this information is not accessible
        /// when users receive email notification of the error.</param>
        /// <param name="parameters">Details of the data item being worked on when the error occured.</param>
        public static void Handle(Exception ex, string context = "", string parameters = "")
        {
            // Writes out the log first, so the log file attached to any report includes entries
            // made before this error.
            Log.WriteToFile();
            #region Handling an Outlook error
            // Date parse failures get a short hint about date format, with no report and no
            // duplicate check. The same message repeated will show the hint each time.
            if (ExceptionWasNotValidDateTime(ex))
            {
                // This is notification that the user has entered something the software cannot recgonize as a valid date/time.
                MessageBox.Show("Your entry was not recognised as a valid date or time. Please try using a different format.", "ACal");
                Log.Error(ex, context, parameters, false);
                return;
            }
            else if (ex.InnerException != null)
            {
                // The inner message must match this text exactly. It is logged and ignored before
                // the duplicate check, so it never becomes lastErrorSignature.
                if (ex.InnerException.Message == @"Public member 'Path' on type 'MAPIFolder' not found.")
                {
                    // This error message is shown when the Academic Calendar does a Find to look for open appointment forms.  
                    // Sometimes the form is open but is displaying an email item when this error happens.
                    // Silently log and ignore
                    Log.Error(ex, "", "", false);
                    return;
                }
            }
            #endregion
            // The signature includes product, target site, exception type, innermost message,
            // context and version. Two errors with the same signature count as the same error.
            errorSignature = ErrorSignatureCompiledAndTrimmed(ex, context, parameters);
            // A repeat of the immediately previous error is only logged, so a failing loop cannot
            // show the dialog again and again.
            if (ErrorLoggedAsSameAsLastError())
            {
                return;
            }
            // Stored before the user is asked, so the same error raised while the dialog is open
            // is treated as a repeat.
            lastErrorSignature = errorSignature;
            // Known messages are shown to the user without asking to send a report. Anything else
            // offers to email the developers.
            if (ErrorRequiresNotificationToCyviTia(ex))
            {
                if (UserShownErrorMessageAndConfirmsSendingDetails(ex, context))
                {
                    // The last argument changes from true to false depending on whether the user
                    // saw the error; Log.Error uses it to mark the report as displayed or only logged.
                    Log.Error(ex, context, parameters, true);
                    SendErrorMessage(ex, context, parameters);
                }
                else
                {
                    Log.Error(ex, context, parameters, false);
                }
            }
            else
            {
                // A filtered error can still be shown as a plain message box unless it is on the
                // silent list.
                if (ShowErrorMessageToUser(ex))
                {
                    MessageBox.Show(ex.Message, Info.ProductName, MessageBoxButtons.OK);
                    Log.Error(ex, context, parameters, true);
                }
                else
                {
                    Log.Error(ex, context, parameters, false);
                }
            }
        }

        /// <summary>
        /// Checks error message and, if necessary, any Inner Exceptions, to see and this routine can handle an error
        /// where Windows cannot parse a string into a date or time because it is not accepted as valid.
        /// This situation arose because Windows 10 uses a UK locale for date/time by default and this is more rigid in what it accepts
        /// as a valid date or time.
        /// </summary>
        /// <param name="ex"></param>
        /// <returns></returns>
        public static bool ExceptionWasNotValidDateTime(Exception ex)
        {
            // Exact, case-sensitive comparison with notRecognizedAsDateTime. Only the top
            // exception and its direct inner exception are checked, not deeper ones.
            if (ex.Message == notRecognizedAsDateTime)
            {
                return true;
            }
            else if (ex.InnerException != null)
            {
                if (ex.InnerException.Message == notRecognizedAsDateTime)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else return false;
        }

        /// <summary>
        /// This routine looks at the type of exception to check it is one that is raised when the user has no live
        /// Internet connection.  If so the method displays a message. If not, it assumes the exception is raised by software
        /// logic and returns false to the caller.
        /// </summary>
        /// <param name="ex"></param>
        /// <returns></returns>
        public static bool WebServiceExceptionHandled(Exception ex)
        {
            // Starts true. Any match below sets it false, and false means "a network problem was
            // recognised and the message has been shown".
            bool RequiresAltMessage = true;
            // Checked against the message text. For the inner exception, further down, ToString()
            // is used instead, which also includes the type name.
            if (ex.Message.Contains("SoapException"))
            {
                RequiresAltMessage = false;
            }
            else if (ex.Message.Contains("SoapException"))
            {
                RequiresAltMessage = false;
            }
            else if (ex.Message.Contains("The underlying connection was closed"))
            {
                RequiresAltMessage = false;
            }
            else if (ex.Message.Contains("The operation has timed out"))
            {
                RequiresAltMessage = false;
            }
            else if (ex.Message.Contains("The request failed"))
            {
                RequiresAltMessage = false;
            }
            else if (ex.Message.Contains("The request was aborted: The request was canceled."))
            {
                RequiresAltMessage = false;
            }
            else if (ex.Message == "The remote name could not be resolved: 'www.licence-service.example'")
            {
                RequiresAltMessage = false;
            }
            else if (ex.Message.Contains("The request failed with HTTP status 417: Expectation Failed"))
            {
                RequiresAltMessage = false;
            }
            else if (ex.Message.Contains("Unable to connect to the remote server"))
            {
                RequiresAltMessage = false;
            }
            else if (ex.Message.Contains("Proxy Authentication Required"))
            {
                // This message arises when user is on a network they are not authorised to access, eg
                // a corporate network WiFi
                RequiresAltMessage = false;
            }
            else if (ex.InnerException != null)
            {
                if (ex.InnerException.ToString().Contains("SoapException"))
                {
                    RequiresAltMessage = false;
                }
                else if (ex.InnerException.Message.Contains("The underlying connection was closed"))
                {
                    RequiresAltMessage = false;
                }
                else if (ex.InnerException.Message.Contains("The request failed"))
                {
                    RequiresAltMessage = false;
                }
                else if (ex.InnerException.Message.Contains("The request was aborted: The request was canceled."))
                {
                    RequiresAltMessage = false;
                }
                else if (ex.InnerException.Message == "The remote name could not be resolved: 'www.licence-service.example'")
                {
                    RequiresAltMessage = false;
                }
                else if (ex.InnerException.Message.Contains("The request failed with HTTP status 417: Expectation Failed"))
                {
                    RequiresAltMessage = false;
                }
                else if (ex.InnerException.Message.Contains("Unable to connect to the remote server"))
                {
                    RequiresAltMessage = false;
                }
                else if (ex.InnerException.Message.Contains("Proxy Authentication Required"))
                {
                    // This message arises when user is on a network they are not authorised to access, eg
                    // a corporate network WiFi
                    RequiresAltMessage = false;
                }
            }
            // Returns true once the user has been told. The caller should then treat the error as
            // handled and not report it.
            if (!RequiresAltMessage)
            {
                StringBuilder sb = new StringBuilder();
                sb.AppendLine("Academic Calendar could not contact its on-line licence service.");
                sb.AppendLine();
                sb.AppendLine("This could be because you do not have Internet access at the moment.");
                sb.Append("If you definitely have live access to the Internet then it is almost certainly");
                sb.Append(" because your establishment has a proxy server which is blocking");
                sb.AppendLine("access to www.addin-vendor.example.");
                sb.AppendLine();
                sb.AppendLine("Your network manager may be able to do something about this.");
                MessageBox.Show(sb.ToString(), "ACal Web Licence Service", MessageBoxButtons.OK);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Handles a specific, common error that can be caused by a corrupt user.config file.
        /// Allows handling to be delegated from an Initialisation.Init routine's own error handling,
        /// but if the error is not what this routine recognises as a common problem then it returns false.
        /// </summary>
        /// <param name="ex"></param>
        /// <returns></returns>
        /// <remarks>
        /// Returns true and deletes user.config file if exception 'appears' to flag an issue with user.config file.
        /// Code that uses this routine asks user to restart the add-in they are using.
        /// Typically these problems arise in column set up routines which, once an issue with user.config is raised,
        /// cannot complete but which do not break the PC otherwise.
        /// </remarks>
        public static bool HandlingConfigErrorRequiresRestart(ConfigurationException ex)
        {
            // User's config path should be in the exception parameters, but 
            // on Windows 7 it's buried in an inner exception messsage.
            string userConfigPath = UserConfigPathFromErrorMessage(ex);
            // An empty path means the exception was not recognised as a user.config problem, so
            // nothing is deleted.
            if (!string.IsNullOrEmpty(userConfigPath))
            {
                try
                {
                    // If the file has already gone, the method falls through and returns false, so
                    // no restart is requested.
                    if (File.Exists(userConfigPath))
                    {
                        File.Delete(userConfigPath);
                        // This text is built but never shown or returned. Only the true result
                        // tells the caller about the deletion.
                        StringBuilder sb = new StringBuilder();
                        sb.AppendLine("There was a problem with your user settings file and it has been deleted.");
                        sb.AppendLine();
                        sb.AppendLine("This means any options you set will revert to their default settings.");
                        if (Info.ProductCode.ToLower() == "acal")
                        {
                            sb.AppendLine();
                            sb.AppendLine("It will not affect any Setup data or you have entered or appointments you have created.");
                        }
                        sb.AppendLine();
                        sb.AppendLine("Please restart Outlook.");

                        // Returns true only after the file has actually been deleted.
                        return true;                                                 
                    }
                }
                catch (Exception e)
                {
                    // A delete that fails, for example because the file is locked, is logged and
                    // the method returns false.
                    Log.Error(e, "", "User config path: " + userConfigPath, false);        
                }
            }
            // We're unable to identify and delete user.config, so no problem to report when restart is advised.
            return false;
        }

        /// <summary>
        /// Extracts the user's config file path from an exception.
        /// </summary>
        /// <param name="ex"></param>
        /// <returns></returns>
        /// <remarks>
        /// BTW: The routine only returns something if it's confident the exception is caused by a corrupt user.config file.
        /// </remarks>
        public static string UserConfigPathFromErrorMessage(ConfigurationException ex)
        {
            string path = string.Empty;
            // The Filename property is used when it names a user.config file. The message text is
            // parsed only as a fallback.
            if (!string.IsNullOrEmpty(ex.Filename) && ex.Filename.EndsWith("user.config", StringComparison.OrdinalIgnoreCase))
            {
                path = ex.Filename;
            }
            else
            {
                string exMsg = string.Empty;
                if (ex.Message.Contains("user.config"))
                {
                    exMsg = ex.Message;
                }
                else if (ex.InnerException != null && ex.InnerException.Message.Contains("user.config"))
                {
                    exMsg = ex.InnerException.Message;
                }
                if (!string.IsNullOrEmpty(exMsg))
                {
                    int p1 = exMsg.IndexOf("(") + 1;
                    // 11 is the length of "user.config", so p2 is the index just after it.
                    int p2 = exMsg.IndexOf("user.config") + 11;
                    path = exMsg.Substring(p1, p2 - p1);
                }
            }
            return path;
        }


        /// <summary>
        /// Builds a signature of at most 255 characters. The version suffix is always kept and the
        /// context is left out when the text is trimmed.
        /// </summary>
        static string ErrorSignatureCompiledAndTrimmed(Exception ex, string context, string parameters)
        {
            string signature = string.Empty;
            string innermostErrorMessage = InnermostErrorMessage(ex);
            string siteName = string.Empty;
            if (ex.TargetSite != null)
                siteName = ex.TargetSite.Name;
            signature = string.Format(@"Error in {0} at {1} : {2}.{3} {4} {5} (v.{6})",
                new object[] { Info.ProductName, siteName, ex.GetType().Namespace, ex.GetType().Name, innermostErrorMessage, context, Info.ProductVersion });
            // For example, with "(v.1.2.3.4)" being 11 characters, the front part is cut to 244
            // characters. The version is kept so that the same error in different releases stays
            // distinct.
            if (signature.Length > 254)
            {
                // Trim the signature to 255 characters.   
                string endPortion = string.Format(@"(v.{0})", Info.ProductVersion);
                string beginningPortion = string.Format(@"Error in {0} at {1} : {2}.{3} {4} {5} ", new object[] 
                { Info.ProductName, siteName, ex.GetType().Namespace, ex.GetType().Name, innermostErrorMessage, @"" });
                int lenRemaining = 255 - endPortion.Length;
                if (beginningPortion.Length > lenRemaining)
                {
                    beginningPortion = beginningPortion.Substring(0, lenRemaining);
                }
                signature = beginningPortion + endPortion;
            }
            return signature;
        }

        /// <summary>
        /// Every repeat increments the counter. The repeat notice is logged only on the first
        /// repeat, so a long loop adds one notice and not one per occurrence.
        /// </summary>
        static bool ErrorLoggedAsSameAsLastError()
        {
            if (errorSignature == lastErrorSignature)
            {
                errorLoopCounter = errorLoopCounter + 1;
                if (errorLoopCounter == 1)
                {
                    Log.ErrorRepeating();
                }
                Log.WriteToFile();
                return true;
            }
            else
            {
                errorLoopCounter = 0;
                return false;
            }
        }

        /// <summary>
        /// Returns false for messages on the known list: environment, printing, network, permission
        /// and config faults. Those are not offered as reports. Matching is case-sensitive on the
        /// top-level message only.
        /// </summary>
        static bool ErrorRequiresNotificationToCyviTia(Exception ex)
        {
            // switch (true) with "when" guards. The first guard that is true falls through to the
            // shared return false.
            switch (true)
            {
                // This calls up duplicate errors - testing why Feb 2018
                case bool when ex.Message.Contains("ACal4.Module1.ScanFolder"):
                case bool when ex.Message.Contains("ConfigurationException"): // When this reads from General.SetupFolderPath
                case bool when ex.Message.Contains("Configuration system failed to initialize"): // When this reads from General.SetupFolderPath
                case bool when ex.Message.StartsWith("Initialization failure"):
                // Emails received in Exchange - which are also in Outlook, but synchronised
                case bool when ex.Message.StartsWith(@"Microsoft Exchange is not available."):
                case bool when ex.Message.StartsWith(@"Network problems are preventing connection to Microsoft Exchange."):
                // If the email about to be printed has an attachment that is open
                case bool when ex.Message.StartsWith("Outlook cannot print the item with the attachment open"):
                 // Seeing one in the log from ACal 3.3.3.4, but doesn't look to be a problem with add-ins:
                 // Outlook cannot print the item with the attachment open. Close the attachment and use Print Preview.
                // Seeing this when calling up setup after an initialisation failure
                case bool when ex.Message.StartsWith("Print Preview requires a printer to be selected"):
                case bool when ex.Message.Contains("The cloud operation was unsuccessful. "):
                case bool when ex.Message.Contains("The cloud file provider is not running."):
                // Emails received in Exchange - which are also in Outlook, but synchronised
                case bool when ex.Message.StartsWith(@"The connection to Microsoft Exchange is unavailable."):
                // A network-type error that I not sure I'll see again since adding the code
                // to catch web application errors earlier in the sequence. Currently thinking
                // it must have been EwsEmailSearch from AddressSearch in .NET 4.0.
                case bool when ex.Message.StartsWith(@"The operation failed due to network or other communication problems.  Check your connections and try again."):
                case bool when ex.Message.StartsWith(@"The password is incorrect. Word cannot open the document."):
                // These normally seem to be cased by attempts to print emails with attachments so are not a sore
                // point for the developers, but could be a problem with add-ins?
                case bool when ex.Message.StartsWith("There was an error when printing started."):
                case bool when ex.Message.StartsWith("This method or property is not available because a document window is not active."):
                case bool when ex.Message.StartsWith(@"This file is currently not available for use on this computer."):
                // Not sure why I'm seeing these so often now
                case bool when ex.Message.Contains(@"user.config"):
                case bool when ex.Message.StartsWith("We can't complete this because we can't contact the server right now."):
                // User chooses the printer at the relevant time
                case bool when ex.Message.StartsWith("Windows cannot print due to a problem with the current printer setup"):
                case bool when ex.Message.StartsWith("You don't have appropriate permission to perform this operation."):
                // I don't want to chase these up
                case bool when ex.Message.StartsWith("You don't have permission to create an entry in this folder"):
                    return false;
            }
            return true;
        }


        /// <summary>
        /// Only printing-start errors are kept silent. Every other filtered error is shown.
        /// </summary>
        static bool ShowErrorMessageToUser(Exception ex)
        {
            switch (true)
            {
                // User chooses the printer at the relevant time
                case bool when ex.Message.StartsWith("There was an error when printing started."):
                    return false;
            }
            return true;
        }


        /// <summary>
        /// Shows the message, target site and context, and returns true only if the user clicks
        /// Yes.
        /// </summary>
        static bool UserShownErrorMessageAndConfirmsSendingDetails(Exception ex, string context)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine(ex.Message);
            sb.AppendLine();
            if (ex.TargetSite != null)
                sb.AppendLine("at " + ex.TargetSite.Name);
            if (!string.IsNullOrEmpty(context))
            {
                sb.AppendLine();
                sb.AppendLine(context);
            }
            sb.AppendLine();
            sb.AppendLine();
            sb.AppendLine("If you click Yes an email will sent to CyviTia with details of the error.");
            sb.AppendLine();
            sb.AppendLine("This will help them track down and fix problems as they come to light.");
            if (
                MessageBox.Show(sb.ToString(), "The was a problem in " + Info.ProductName, MessageBoxButtons.YesNo)
                == DialogResult.Yes)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Sends through the user's own Outlook profile. Either or both attachments are added
        /// before the send is tried.
        /// </summary>
        static void SendErrorMessage(Exception ex, string errorContext, string errorParameters)
        {

            // Call up default email client
            MailItem mailItem = (MailItem)OutlookApplication.CreateItem(OlItemType.olMailItem);
            // Email subject - usually listed in Exchange
            mailItem.Subject = errorSignature;
            // Email address
            mailItem.To = @"support@addin-vendor.example";
            mailItem.Body = ErrorEmailBody(ex, errorContext, errorParameters);
            AttachLogFile(mailItem);
            AttachProblemEmailIfUserGivesPermission(mailItem);
            try
            {
                // If Send throws, the draft is displayed so the user can send it by hand. "Error
                // message sent" is logged in both cases.
                mailItem.Send();
            }
            catch (Exception)
            {
                mailItem.Display(Type.Missing);
            }
            Log.Record("Error message sent");
        }

        static string ErrorEmailBody(Exception ex, string errorContext, string errorParameters)
        {
            var sb = new StringBuilder();
            sb.AppendLine("*** Error details ***");
            sb.Append("ID: ");
            sb.AppendLine(errorSignature);
            sb.Append("     Type: ");
            sb.Append(ex.GetType().Namespace);
            sb.Append(".");
            sb.AppendLine(ex.GetType().Name);
            sb.Append("Message: ");
            sb.AppendLine(ex.Message);
            string exSite = string.Empty;
            if (ex.TargetSite != null)
            {
                sb.Append("Site: ");
                sb.AppendLine(ex.TargetSite.Name);
            }
            sb.Append("Context: ");
            sb.AppendLine(errorContext);
            sb.Append("Parameters: ");
            sb.AppendLine(errorParameters);
            if (ex.StackTrace != null)
            {
                sb.Append("Stack Trace: ");
                sb.AppendLine(ex.StackTrace);
            }
            if (ex.InnerException != null)
            {
                // The full inner exception chain is appended, one level per recursive call.
                sb.AppendLine(InnerExceptionDetails(ex.InnerException));
            }
            sb.AppendLine();
            sb.AppendLine("*** Licence Info ***");
            // If LicenceMessage was never set, this adds an empty line.
            sb.AppendLine(ErrorHandler.LicenceMessage);
            sb.AppendLine();
            sb.AppendLine("*** Software ***");
            sb.AppendLine(Info.EnvironmentSummary);
            return sb.ToString();
        }

        static string InnerExceptionDetails(Exception ex)
        {
            var sb = new StringBuilder();
            sb.AppendLine("Inner exception message: ");
            sb.AppendLine(ex.Message);
            string exSite = string.Empty;
            if (ex.TargetSite != null)
            {
                sb.AppendLine("Inner exception target site: ");
                sb.AppendLine(ex.TargetSite.Name);
            }
            sb.AppendLine("Inner exception source: ");
            sb.AppendLine(ex.Source);
            if (ex.StackTrace != null)
            {
                sb.AppendLine("Inner exception stack trace: ");
                sb.AppendLine(ex.StackTrace);
            }
            if (ex.InnerException != null)
            {
                // Recursion stops at the first exception whose InnerException is null.
                sb.AppendLine(InnerExceptionDetails(ex.InnerException));
            }
            return sb.ToString();
        }

        /// <summary>
        /// This is the file that will be sent after it has been flushed to disk
        /// </summary>
        /// <param name="mailItem"></param>
        static void AttachLogFile(MailItem mailItem)
        {
            // Attached only if the file exists on disk. Handle writes the log to file first, so it
            // is up to date.
            if (File.Exists(Log.FilePath))
            {
                // Position 1 puts the attachment at the start of the message body. The display
                // name is taken from Log.FileName.
                mailItem.Attachments.Add(Log.FilePath, OlAttachmentType.olByValue, 1, Log.FileName);
            }
        }

        /// <summary>
        /// User is asked for permission to send a copy of the email that triggered this error.
        /// </summary>
        /// <param name="mailItem"></param>
        static void AttachProblemEmailIfUserGivesPermission(MailItem mailItem)
        {
            // The user is only asked when an item has been set through the MailItem property.
            if (oMail != null)
            {
                StringBuilder sb = new StringBuilder();
                sb.AppendLine(@"It would be helpful if you sent a copy of the email message that triggered this error to CyviTia.");
                sb.AppendLine(@"This will help them find exactly what went wrong and fix the software.");
                sb.AppendLine();
                sb.AppendLine(@"CyviTia will repect the confidentiality of the email and will destroy it once the technical work is completed.");
                sb.AppendLine(@"Click Yes to send the email along with the error details.");
                sb.AppendLine(@"Click No to send just the error details without the emial that triggered them.");
                DialogResult dr = MessageBox.Show(sb.ToString(), "Send copy of email?", MessageBoxButtons.YesNo,
                                    MessageBoxIcon.Question, MessageBoxDefaultButton.Button1);
                if (dr == DialogResult.Yes)
                {
                    // Attaches the Outlook item itself, which becomes an embedded item in the
                    // report.
                    mailItem.Attachments.Add(oMail, Type.Missing, Type.Missing, Type.Missing);
                }
            }
        }

        /// <summary>
        /// Follows the InnerException chain to the end and returns the deepest message.
        /// </summary>
        internal static string InnermostErrorMessage(Exception ex)
        {
            if (ex.InnerException == null)
            {
                return ex.Message;
            }
            else
            {
                return InnermostErrorMessage(ex.InnerException);
            }
        }

        /// <summary>
        /// Finds path to secman.dll which may be installed beside the add-in, beside the host application
        /// or in:
        /// 
        /// Common Files\Outlook Security Manager\
        /// 
        /// </summary>
        /// <returns></returns>
        /// <remarks>
        /// Copy of routine in MasterWrapper which was implmented after discovering that in Windows 10
        /// all run as administrator, the routine failed to find the dll. Outlook may be putting a 
        /// different strength of run-time security in place.
        /// </remarks>
        public static string GetDllPath()
        {
            // Searched in order: beside this assembly's Location, beside its CodeBase, beside the
            // calling assembly, Common Files, then Common Files (x86). The first file found is
            // returned.
            string path = string.Empty;
            string dllName = "secman.dll";

            try
            {
                #region Look in same directory as the assembly using Assembly.CodeBase
                // Location can be a shadow-copy folder, which is why the CodeBase URI is tried
                // next.
                path = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), dllName);
                Log.Record("Assembly path: " + path);
                if (System.IO.File.Exists(path))
                {
                    // It's in the GAC
                    return path;
                }
                else
                {
                    Log.Record("File does not exist");
                    // It may be in a shadow copy folder
                    // but previous code had no luck, possibly because code assumed ...
                    // "file:///C:/MyFolder/MyFile.dll" 
                    // when actual path was
                    // "file:///C:\\MyFolder\\MyFile.dll"
                    // Change to System.Uri, which converts slashes correctly
                    try
                    {
                        System.Uri codeBaseUri;
                        if (Uri.TryCreate(Assembly.GetExecutingAssembly().CodeBase, UriKind.RelativeOrAbsolute, out codeBaseUri))
                        {
                            // LocalPath turns the file URI into a Windows path, so the directory
                            // part can be extracted.
                            path = Path.Combine(Path.GetDirectoryName(codeBaseUri.LocalPath), dllName);
                            Log.Record("Shadow copy: " + path);
                            if (System.IO.File.Exists(path))
                                return path;
                        }
                    }
                    catch { }
                }
                #endregion

                #region Look in same place as hosting application using Assembly.CodeBase

                try
                {
                    System.Uri codeBaseUri;
                    // GetCallingAssembly reports whatever called this method, so the result
                    // depends on which caller is running.
                    if (Uri.TryCreate(Assembly.GetCallingAssembly().CodeBase, UriKind.RelativeOrAbsolute, out codeBaseUri))
                    {
                        // COM assembly is in same directory as host application, so now return dllName assuming this directory also
                        path = Path.Combine(Path.GetDirectoryName(codeBaseUri.LocalPath), dllName);
                        Log.Record("GAC: " + path);
                        if (System.IO.File.Exists(path))
                            return path;
                    }
                }
                catch { }
                #endregion

                #region more absolute path
                string cf = Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles);
                string cf32 = Path.Combine(Path.Combine(cf, @"Outlook Security Manager"), dllName);
                Log.Record("CommonFilesPath: " + cf32);
                if (System.IO.File.Exists(cf32))
                    return cf32;
                // This variable is null on 32-bit Windows, so the second Common Files lookup is
                // skipped there.
                string pf64 = Environment.GetEnvironmentVariable(@"COMMONPROGRAMFILES(x86)");
                if (pf64 != null)
                {
                    string cf64 = Path.Combine(Path.Combine(pf64, @"Outlook Security Manager"), dllName);
                    Log.Record("CommonFilesPath64: " + cf64);
                    if (System.IO.File.Exists(cf64))
                        return cf64;
                }
                #endregion
            }
            finally
            {
            }
            // When it's not found we return empty string
            return @"";
        }

    }
}
