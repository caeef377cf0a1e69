/*
 * Collects facts about the running environment and caches them in static fields behind static
 * properties: the Windows version, bitness and culture, the Outlook version and bitness, the
 * user's SMTP address, the add-in's assembly metadata, and its data and log folders. Init has to
 * run first, because it fills these fields in a dependent order and most other members only read
 * them. The SMTP address comes from a chain of fallbacks: the Exchange user object, a raw MAPI
 * address-book lookup over hand-built native structures, a late-bound object-model call, the
 * registry, and finally an input dialog. Diagnostic lines go into a shared StringBuilder that
 * StartupLog exposes. The nested MAPI declarations supply the native entry points, property tags
 * and COM vtable layouts that the address-book lookup needs.
 */
using Microsoft.Office.Interop.Outlook;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.Devices;
using Microsoft.Win32;
using System;
using System.Collections;
using System.IO;
using System.Net.NetworkInformation;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using ApplicationServices = Microsoft.VisualBasic.ApplicationServices;
using Exception = System.Exception;

namespace CyviTia.AddinUtils
{
    /// <summary>
    /// All state is static and shared by every caller. A value stays as it is until Init runs again
    /// or a public setter replaces it.
    /// </summary>
    public static class Info
    {
        #region Windows Info

        /// <summary>
        /// Windows text such as "Win 10 Pro (64 bit)". GetWindowsVersion assigns it and also
        /// returns it.
        /// </summary>
        private static string windowsVersion;
        /// <summary>
        /// Holds "(32 bit)", "(64 bit)" or "bitness not known". It must be set before
        /// windowsVersion, which appends it.
        /// </summary>
        private static string windowsBitness;
        private static string windowsCulture;

        /// <summary>
        /// Diagnostic trail for the email-address search. The code only appends to it and never
        /// clears it, and StartupLog returns its current text.
        /// </summary>
        private static StringBuilder sbLog = new StringBuilder();

        #endregion

        #region Outlook Info

        /// <summary>
        /// COM reference to the host Outlook application, stored by Init. GetOutlookMajorVersion,
        /// GetOutlookInfo and the mailbox lookups dereference it, so it has to be non-null before
        /// they run.
        /// </summary>
        private static Microsoft.Office.Interop.Outlook._Application olApp;
        private static int outlookMajorVersion;
        /// <summary>
        /// The four dot-separated parts of olApp.Version, kept as text. GetOutlookMajorVersion
        /// fills them, and OutlookBuild exposes the third part.
        /// </summary>
        private static string strOutlookMajorVersion;
        private static string strOutlookMinorVersion;
        private static string strOutlookBuild;
        private static string strOutlookRevision;
        private static string outlookVersionName = string.Empty;
        private static string outlookFullVersion = string.Empty;
        private static string outlookBuild = string.Empty;
        private static string outlookBitness = string.Empty;
        private static string outlookNameWithBitness = string.Empty;
        /// <summary>
        /// Starts as a readable placeholder, but GetOutlookInfo overwrites it with whatever
        /// GetUsersSMTPAddress returns, and that may be an empty string.
        /// </summary>
        private static string usersSMTPAddress = "Email address not found";
        /// <summary>
        /// The text after the "@" in usersSMTPAddress. It is assigned only when that address is
        /// non-empty, so otherwise it stays empty.
        /// </summary>
        private static string usersEmailDomain = string.Empty;
        private static string outlookUserName = string.Empty;
        /// <summary>
        /// GetUsersSMTPAddress sets this from the address entry's user type. It stays false if no
        /// address entry is found.
        /// </summary>
        private static bool isExchangeUser = false;

        public static bool StartupComplete;
        #endregion

        #region AddinInfo

        private static ApplicationServices.AssemblyInfo myAddin;
        /// <summary>
        /// Read from the add-in assembly's version. GetAddinInfo calls ToString on it, so a null
        /// version would throw there.
        /// </summary>
        private static Version productVersion;
        /// <summary>
        /// Taken from the assembly Title. It decides the data folder name, the strap line and the
        /// web address, and all of these lower-case it.
        /// </summary>
        private static string productCode;
        private static string productName;
        /// <summary>
        /// Cached once in GetAddinInfo and read by GetEnvironmentSummary. The public property
        /// getter ignores this field.
        /// </summary>
        private static string productNameAndVersion;
        private static string companyName;
        private static string productDescription;
        private static string addinUtilsVersion;
        /// <summary>
        /// Resolved data folder, created on disk if absent. It can come from the registry or from
        /// the default AppData location.
        /// </summary>
        private static string appDataFolderPath;
        private static string logFolderPath;
        #endregion

        #region Diagnostic utilities

        /// <summary>
        /// Multi-line text built once at the end of Init. Later changes to the fields it quotes do
        /// not refresh it.
        /// </summary>
        private static string environmentSummary;
        /// <summary>
        /// Assigned only inside the CompanyWebAddress getter, so it keeps its last value between
        /// calls.
        /// </summary>
        private static string companyWebAddress;
        #endregion

        /// <summary>
        /// Order matters. Windows info comes first, add-in info next because the email prompts use
        /// productName and the data folder uses productCode, then the Outlook reference is stored
        /// before GetOutlookInfo reads it. The folders come after that, and the summary comes last
        /// because it concatenates everything set before it. An exception in any step leaves the
        /// later fields unset.
        /// </summary>
        internal static void Init(_Application outlookApp, ApplicationServices.AssemblyInfo myAddin)
        {
            GetWindowsInfo();
            GetAddinInfo(myAddin);
            // GetOutlookInfo and every mailbox lookup go through this reference, so it has to be
            // stored before them.
            Info.OutlookApplication = outlookApp;
            // This can show input or confirmation dialogs during startup if no valid address is
            // found automatically.
            Info.GetOutlookInfo();
            // On its default branch GetWindowsAppDataFolder also writes appDataFolderPath itself.
            // The assignment here covers the registry-override branch as well.
            Info.appDataFolderPath = Info.GetWindowsAppDataFolder();
            Info.logFolderPath = GetLogFolder();
            // Must stay last: it reads productNameAndVersion, outlookNameWithBitness,
            // windowsVersion, windowsCulture and both folder paths.
            Info.environmentSummary = Info.GetEnvironmentSummary();
        }

        #region Windows info properties
        public static string WindowsVersion
        {
            get { return windowsVersion; }
        }

        public static string WindowsBitness
        {
            get
            {
                return windowsBitness;
            }
        }

        public static string WindowsCulture
        {
            get { return windowsCulture; }
        }

        #endregion

        #region Get Windows info methods

        private static void GetWindowsInfo()
        {
            // Bitness is computed first because GetWindowsVersion appends windowsBitness to the OS
            // name. Swapping these two lines would leave the suffix empty.
            windowsBitness = GetWindowsBitness();
            windowsVersion = GetWindowsVersion();
            windowsCulture = GetWindowsCulture();
        }

        /// <summary>
        /// Reads the Identifier value of the first CPU entry under HKLM. An identifier containing
        /// "x86" gives "(32 bit)", and any other text gives "(64 bit)". If the key is absent,
        /// OpenSubKey returns null and the chained call throws; ErrorHandler then handles the
        /// exception and the result is "bitness not known".
        /// </summary>
        private static string GetWindowsBitness()
        {
            try
            {
                string keyPath =  @"Hardware\Description\System\CentralProcessor\0";
                string cpuIdentifier = Registry.LocalMachine.OpenSubKey(keyPath).GetValue("Identifier").ToString();
                if (cpuIdentifier.Contains("x86"))
                {
                    return "(32 bit)";
                }
                else
                {
                    return "(64 bit)";
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex);
                return "bitness not known";
            }
        }

        private static string GetWindowsVersion()
        {
            try
            {
                Microsoft.VisualBasic.Devices.Computer myComputer = new Microsoft.VisualBasic.Devices.Computer();
                // Example: "Microsoft Windows 10 Pro" becomes " Windows 10 Pro", then " Win 10
                // Pro", then after Trim "Win 10 Pro". With windowsBitness "(64 bit)" the result is
                // "Win 10 Pro (64 bit)".
                windowsVersion =  myComputer.Info.OSFullName.Replace("Microsoft", "").Replace("Windows", "Win").Trim() + " " + windowsBitness;
                return windowsVersion;
            }
            catch (Exception ex)
            {
                // On failure the error is logged and an empty string is returned. The Init
                // sequence then goes on.
                Log.Error(ex);
                return string.Empty;
            }
        }

        /// <summary>
        /// Returns the installed UI culture name, for example "en-GB". There is no try/catch here,
        /// so any exception reaches the caller of Init.
        /// </summary>
        private static string GetWindowsCulture()
        {
            Microsoft.VisualBasic.Devices.Computer myComputer = new Microsoft.VisualBasic.Devices.Computer();
                windowsCulture = myComputer.Info.InstalledUICulture.Name; 
            return windowsCulture;
        }


        #endregion

        #region Outlook info properties

        /// <summary>
        /// The setter only stores the reference. It does not refresh the cached Outlook fields;
        /// GetOutlookInfo has to run for that.
        /// </summary>
        public static Microsoft.Office.Interop.Outlook._Application OutlookApplication
        {
            get
            {
                return olApp;
            }
            set
            {
                olApp = value;
            }
        }

        /// <summary>
        /// Holds 0 when the first version part is not a number. GetOutlookVersionName then reports
        /// the version as not known.
        /// </summary>
        public static int OutlookMajorVersion
        {
            get { return outlookMajorVersion; }
        }

        public static string OutlookVersionName
        {
            get
            {
                return outlookVersionName; ; 
            }
        }

        /// <summary>
        /// The raw Outlook version string, for example "16.0.4266.1001", copied from olApp.Version
        /// in GetOutlookInfo.
        /// </summary>
        public static string OutlookFullVersion
        {
            get { return outlookFullVersion; }
            set { outlookFullVersion = value; }
        }

        /// <summary>
        /// Reads and writes strOutlookBuild, the third version part (e.g. "4266" from
        /// "16.0.4266.1001"), not the outlookBuild field.
        /// </summary>
        public static string OutlookBuild
        {
            get { return strOutlookBuild; }
            set { strOutlookBuild = value; }
        }

        /// <summary>
        /// Holds "(32 bit)" or "(64 bit)" with the parentheses included, so it can be concatenated
        /// directly into display text.
        /// </summary>
        public static string OutlookBitness
        {
            get { return outlookBitness; }
            set { outlookBitness = value; }
        }

        public static string OutlookNameWithBitness
        {
            get { return outlookNameWithBitness; }
            set { outlookNameWithBitness = value; }
        }

        public static string UsersSMTPAddress { get => usersSMTPAddress; set => usersSMTPAddress = value; }

        /// <summary>
        /// Returns a snapshot of the diagnostic text gathered so far. Later appends do not change
        /// an earlier result.
        /// </summary>
        public static string StartupLog
        {
            get { return sbLog.ToString(); }
        }

        #endregion

        #region Outlook Info methods

        /// <summary>
        /// Splits olApp.Version on dots. For "16.0.4266.1001" it stores "16", "0", "4266" and
        /// "1001" and returns 16. The version must have at least four parts; with fewer, the index
        /// access throws, and nothing here catches it. A non-numeric first part returns 0.
        /// </summary>
        private static int GetOutlookMajorVersion()
        {   
            string version = olApp.Version;
            string[] parts = version.Split('.');
            strOutlookMajorVersion = parts[0];
            strOutlookMinorVersion = parts[1];
            strOutlookBuild = parts[2];
            strOutlookRevision = parts[3];
            string majorVersion = olApp.Version.Substring(0, olApp.Version.IndexOf('.'));
            int outlookMajorVersion = 0;
            if (Int32.TryParse(strOutlookMajorVersion, out outlookMajorVersion))
            {
                return outlookMajorVersion;
            }
            else
            {
                return 0;
            }
      }

        /// <summary>
        /// Maps the cached outlookMajorVersion, which must already be set, to a display name. Any
        /// major version above 16 gives "Outlook version not known", and every build reporting
        /// major version 16 is shown as "Outlook 2016".
        /// </summary>
        private static string GetOutlookVersionName()
        {
            string versionName = string.Empty;

            switch (outlookMajorVersion)
            {
                case 9:
                    versionName = "Outlook 2000";
                    break;
                case 10:
                    versionName = "Outlook 2002 (XP)";
                    break;
                case 11:
                    versionName = "Outlook 2003";
                    break;
                case 12:
                    versionName = "Outlook 2007";
                    break;
                // Major version 13 leaves versionName at its initial empty string.
                case 13:
                    break;
                case 14:
                    versionName = "Outlook 2010";
                    break;
                case 15:
                    versionName = "Outlook 2013";
                    break;
                case 16:
                    versionName = "Outlook 2016";
                    break;
                default:
                    versionName = "Outlook version not known";
                    break;
            }
            return versionName;
        }

        /// <summary>
        /// Without a registry path, meaning any major version other than 14–16, it assumes 32 bit.
        /// Otherwise a Bitness value containing "x86" means 32 bit, and anything else means 64 bit.
        /// Because a failed lookup returns an empty string, which does not contain "x86", a failed
        /// lookup is reported as "(64 bit)".
        /// </summary>
        private static string GetOutlookBitness()
        {
            string keyPath = GetOutlookBitnessPath();
            if (string.IsNullOrEmpty(keyPath))
            {
                return "(32 bit)";
            }
            else
            {
                if (GetOutlookBitnessValue(keyPath).Contains("x86"))
                {
                    return "(32 bit)";
                }
                else
                {
                    return "(64 bit)";
                }
            }

        }

        /// <summary>
        /// Builds the Office registry path from the major version. For example, 16 gives
        /// "Software\Microsoft\Office\16.0\Outlook". The same relative path is later opened under
        /// both HKLM and HKCU.
        /// </summary>
        private static string GetOutlookBitnessPath()
        {
            string keyPath = string.Empty;
            switch (outlookMajorVersion)
            {
                case  14:
                    keyPath = @"Software\Microsoft\Office\14.0\Outlook";
                    break;
                case  15:
                    keyPath = @"Software\Microsoft\Office\15.0\Outlook";
                    break;
                case  16:
                    keyPath = @"Software\Microsoft\Office\16.0\Outlook";
                    break;
                default:
                    keyPath = string.Empty;
                    break;
            }
            return keyPath;
        }

        /// <summary>
        /// Every registry read here throws if the key or value is missing. The catch logs the
        /// exception and returns an empty string. The current-user lookup runs only when the
        /// local-machine value exists but is an empty string.
        /// </summary>
        private static string GetOutlookBitnessValue(string subKeyPath)
        {
            string outlookBitness = string.Empty;
            try
            {
                    outlookBitness = Registry.LocalMachine.OpenSubKey(subKeyPath).GetValue("Bitness").ToString();
                    string foundBitness = string.Empty;
                    foundBitness = GetOutlookBitnessValueFromLocalMachine(subKeyPath);
                    if (string.IsNullOrEmpty(foundBitness))
                    {
                        foundBitness = GetOutlookBitnessFromCurrentUser(subKeyPath);
                    }
                    return foundBitness;
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                return string.Empty;
            }
        }

        /// <summary>
        /// OpenSubKey returns null for a missing key, so this call throws. GetOutlookBitnessValue
        /// catches that exception.
        /// </summary>
        private static string GetOutlookBitnessValueFromLocalMachine(string subKeyPath)
        {
            return Registry.LocalMachine.OpenSubKey(subKeyPath).GetValue("Bitness").ToString();
        }

        /// <summary>
        /// Same lookup as the local-machine one, but under HKCU. The value found is written to the
        /// log.
        /// </summary>
        private static string GetOutlookBitnessFromCurrentUser(string subKeyPath)
        {
            string currentUserOutlookBitness = string.Empty;
            currentUserOutlookBitness = Registry.CurrentUser.OpenSubKey(subKeyPath).GetValue("Bitness").ToString();
            Log.Record("currentUserOutlookBitnessSubKey " + currentUserOutlookBitness);
            return currentUserOutlookBitness;
        }

        /// <summary>
        /// Filled as a side effect of GetUserAddressEntry, from the current user's display name.
        /// </summary>
        public static string OutlookUserName
        {
            get { return outlookUserName; }
        }
        private static void GetOutlookInfo()
        {
           
            outlookMajorVersion = GetOutlookMajorVersion();
            outlookBitness = GetOutlookBitness();
            outlookFullVersion = olApp.Version;
            outlookVersionName = GetOutlookVersionName();
            outlookNameWithBitness = outlookVersionName + " (" + outlookFullVersion + ") " + outlookBitness;
            usersSMTPAddress = GetUsersSMTPAddress();
            if (!string.IsNullOrEmpty(usersSMTPAddress))
            {
                usersEmailDomain = usersSMTPAddress.Substring(usersSMTPAddress.IndexOf("@") + 1);
            }
        }

        /// <summary>
        /// Tries sources in turn and moves on while the address fails IsValidEmailAddress. For
        /// Exchange users: ExchangeUser, then the MAPI address book, then a late-bound ExchangeUser
        /// call. For other users: the entry's Address. Then, for everyone, the registry and finally
        /// a prompt. Each step writes the shared usersSMTPAddress field, and the address entry is
        /// released in finally whatever path is taken.
        /// </summary>
        public static string GetUsersSMTPAddress()
        {
            AddressEntry usersAddressEntry = null;
            string userType = string.Empty;
            try
            {
                usersAddressEntry = GetUserAddressEntry();
                // No address entry returns an empty string immediately. None of the later
                // fallbacks (registry, prompt) run in that case.
                if (usersAddressEntry == null) return string.Empty;
                userType = usersAddressEntry.AddressEntryUserType.ToString();
                sbLog.AppendLine("userType: " + userType);
                // The user type enum is compared as text, and either spelling counts as an
                // Exchange user.
                if (userType == "EX" || userType == "olExchangeUserAddressEntry")
                {
                    isExchangeUser = true;
                    usersSMTPAddress = GetUsersSMTPEmailAddressFromExchange(usersAddressEntry);
                    if (!OLUtils.IsValidEmailAddress(usersSMTPAddress))
                    {
                        // The entry's Address is passed here, and for an Exchange entry that value
                        // is resolved through the MAPI address book.
                        usersSMTPAddress = GetSMTPAddressFromAddressBook(usersAddressEntry.Address);
                    }
                    if (!OLUtils.IsValidEmailAddress(usersSMTPAddress))
                    {
                        usersSMTPAddress = GetSMTPAddressViaOutlookObjectModel(usersAddressEntry);
                    }
                }
                else
                {
                    isExchangeUser = false;
                    // For non-Exchange accounts, such as SMTP or POP profiles, the entry's Address
                    // is taken as is.
                    usersSMTPAddress = usersAddressEntry.Address;
                }

                if (!OLUtils.IsValidEmailAddress(usersSMTPAddress))
                {
                    // Reads an address that an earlier run saved after the user typed it at the
                    // prompt below.
                    usersSMTPAddress = GetSMTPAddressFromRegistry();
                }

                if (!OLUtils.IsValidEmailAddress(usersSMTPAddress))
                {
                    // Only reached when every automatic source failed. Only a valid typed address
                    // is saved, so the registry fallback finds it on the next start.
                    usersSMTPAddress = GetUserToInputEmailAddress();
                    if (OLUtils.IsValidEmailAddress(usersSMTPAddress)) {
                        RegManager.Write("EmailAddress", usersSMTPAddress);
                    }
                }

                sbLog.AppendLine("Returning " + usersSMTPAddress);
                return usersSMTPAddress;
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                // On an exception it returns whatever the field holds at that point: the initial
                // placeholder, a previous value, or a partly resolved address.
                return usersSMTPAddress;
            }
            finally
            {
                if (usersAddressEntry != null) if (Marshal.IsComObject(usersAddressEntry)) Marshal.ReleaseComObject(usersAddressEntry);
            }
        }

        /// <summary>
        /// Reads the "EmailAddress" value through RegManager. It returns whatever RegManager gives
        /// back, and the caller validates it.
        /// </summary>
        private static string GetSMTPAddressFromRegistry()
        {
            sbLog.AppendLine("GetSMTPAddressFromRegistry");
            return RegManager.Read("EmailAddress");  
        }

        /// <summary>
        /// Returns the current user's AddressEntry, or null if the namespace, the user or the entry
        /// is missing, or if anything throws. As a side effect it stores outlookUserName. The
        /// namespace and recipient are released here, but the returned entry is not; the caller
        /// releases it.
        /// </summary>
        private static AddressEntry GetUserAddressEntry()
        {
            NameSpace ns = null;
            Recipient olCurrentUser = null;

            try
            {
                ns = OutlookApplication.GetNamespace("MAPI");
                if (ns == null) return null;
                olCurrentUser = ns.CurrentUser;
                if (olCurrentUser == null)
                {
                    sbLog.AppendLine("olCurrentUser is null");
                    return null;
                }
                outlookUserName = olCurrentUser.Name;
                if (olCurrentUser.AddressEntry == null)
                {
                    sbLog.AppendLine("olCurrentUser.Addressentry is null");
                    return null;
                }
                return olCurrentUser.AddressEntry;
            }
            catch (Exception ex)
            {
               Log.Error(ex);
                return null;
            }
            finally
            {
                if (olCurrentUser != null) if (Marshal.IsComObject(olCurrentUser)) Marshal.ReleaseComObject(olCurrentUser);
                if (ns != null) if (Marshal.IsComObject(ns)) Marshal.ReleaseComObject(ns);
            }
        }

        /// <summary>
        /// Prefers PrimarySmtpAddress and falls back to the ExchangeUser Address when the primary
        /// address is empty. The caller checks the result with IsValidEmailAddress. Exceptions are
        /// logged and give an empty string, and the ExchangeUser is released in every case.
        /// </summary>
        private static string GetUsersSMTPEmailAddressFromExchange(AddressEntry olAddressEntry)
        {
            ExchangeUser olExchangeUser = null;

            try 
            {
                olExchangeUser = olAddressEntry.GetExchangeUser();
                if (olExchangeUser == null)
                {
                    sbLog.AppendLine("olExchangeUser is null");
                    return string.Empty;
                }

                sbLog.AppendLine("Exchange user type: " + olExchangeUser.AddressEntryUserType.ToString());
                sbLog.AppendLine("Exchange user address: " + olExchangeUser.Address);
                sbLog.AppendLine("Exchange user primary smtp address: " + olExchangeUser.PrimarySmtpAddress);
                if (!string.IsNullOrEmpty(olExchangeUser.PrimarySmtpAddress))
                {
                    return olExchangeUser.PrimarySmtpAddress;
                }
                return olExchangeUser.Address;
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                return string.Empty;
            }
            finally
            {
                if (olExchangeUser != null) if (Marshal.IsComObject(olExchangeUser)) Marshal.ReleaseComObject(olExchangeUser);
            }
        }

        /// <summary>
        /// Offers each candidate address gathered from the Inbox for confirmation. Yes returns that
        /// address, No moves to the next one, and Cancel stops offering candidates. After the
        /// candidates run out or are cancelled, it falls back to the typed-input prompt.
        /// </summary>
        private static string GetUsersEmailAddressFromInbox(string exchangeName)
        {
            string emailAddress = string.Empty;
            ArrayList possibleEmails = new ArrayList();
            CompileListOfPossibleEmailAddresses(exchangeName, possibleEmails);

            foreach (string address in possibleEmails)
            {
                DialogResult dlgResult = EmailAddressConfirmed(address);
                if (dlgResult == DialogResult.Yes)
                {
                    sbLog.AppendLine("User confirmed email address from Inbox: " + address);
                    return address;
                }
                else if (dlgResult == DialogResult.Cancel)
                {
                    break;
                }
            }
            return GetUserToInputEmailAddress();
        }

        /// <summary>
        /// Takes the last "/"-separated segment and returns the text after its first "-" or, if
        /// there is none, after its first "=". Example: "/o=Org/ou=Site/cn=Recipients/cn=user1"
        /// gives "cn=user1", which becomes "user1". A segment with neither character gives IndexOf
        /// -1 + 1 = 0, so the whole segment is returned.
        /// </summary>
        internal static string GetSMTPAddressName(string exchangeAddress)
        {
            string[] delimited = exchangeAddress.Split('/');
            string name = delimited[delimited.GetUpperBound(0)];
            string smtpName = string.Empty;
            if (name.Contains ("-")) smtpName =  name.Substring(name.IndexOf("-") + 1);
            else smtpName = name.Substring(name.IndexOf("=") + 1);
            return smtpName;
        }

        /// <summary>
        /// Loops until the user confirms an address (Yes) or the loop ends with Cancel. An invalid
        /// entry shows a message and sets No, so the prompt shows again. A valid entry goes to
        /// EmailAddressConfirmed, where No repeats the prompt and Cancel ends it with an empty
        /// result.
        /// </summary>
        private static string GetUserToInputEmailAddress()
        {
            string emailAddress = string.Empty;
            StringBuilder sb = new StringBuilder();
            sb.AppendLine(productName + " needs to know your email address as it will be used to check your licence.");
            sb.AppendLine();
            sb.AppendLine("Please enter it now.");

            DialogResult dlgResult;
            do
            {
                // InputBox returns an empty string both when the user clears the box and when the
                // user presses Cancel, so both cases follow the empty-input branch.
                emailAddress = Microsoft.VisualBasic.Interaction.InputBox(sb.ToString(), "Input email", "");
                sbLog.AppendLine("User input email address: " + emailAddress);
                if (string.IsNullOrEmpty(emailAddress))
                {
                    // Clears the prompt builder so the same instance can hold the cancel notice.
                    sb.Length = 0;
                    sb.AppendLine("If you do not enter an email address " + productName + " may not be able to check your licence.");
                    sb.AppendLine();
                    sb.AppendLine("You will be asked again the next time you start Outlook");
                    sb.AppendLine();
                    sb.AppendLine("Click Yes to cancel and No to go back to entering your email address.");
                    DialogResult sureToCancel = MessageBox.Show(sb.ToString(), "Are you sure you want to cancel?", MessageBoxButtons.YesNo);
                    // After the notice the result is set to Cancel, which ends the loop, so an
                    // empty input always makes the method return an empty string.
                    dlgResult = DialogResult.Cancel;
                }
                else
                {

                    if (!OLUtils.IsValidEmailAddress(emailAddress))
                    {
                        MessageBox.Show("That is not a valid email address");
                        dlgResult = DialogResult.No;
                    }
                    else dlgResult = EmailAddressConfirmed(emailAddress);
                    if (dlgResult == DialogResult.Cancel) sbLog.AppendLine("User canceled");
                    if (dlgResult == DialogResult.OK) sbLog.AppendLine("User confirmed email address");
                    if (dlgResult == DialogResult.No) sbLog.AppendLine("User rejected email address");
                    if (dlgResult == DialogResult.Yes) return emailAddress;
                }
            } while (dlgResult != DialogResult.Yes && dlgResult != DialogResult.Cancel);
            return string.Empty;
        }

        /// <summary>
        /// Shows the address with Yes/No/Cancel buttons and returns the button clicked. The
        /// evaluation-mode paragraph is added unless the network domain or the user domain contains
        /// a specific marker text. IPDomain never returns null, so the ToLower call on it is safe
        /// from that.
        /// </summary>
        private static DialogResult EmailAddressConfirmed(string address)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("Is your email address  " + address + "?");
            sb.AppendLine();
            sb.AppendLine("Click Yes to use this address to register as a user of " + productName + ".");
            sb.AppendLine();
            sb.AppendLine("Click No to enter it again.");
            sb.AppendLine();
            sb.AppendLine("Click Cancel to give up entering your email address. ");
            sb.AppendLine();

            if (IPDomain.ToLower().Contains("welsaro") || UserDomain.ToLower().Contains("welsaro"))
            {

            }
            else 
            {
                sb.Append("Canceling will usually mean " + ProductName + " cannot check your licence and you will be running in evaluation mode. ");
                sb.AppendLine("In this case, you will be asked again the next time you start Outlook.");
            }
            DialogResult dlgResult = MessageBox.Show(sb.ToString(), "Confirm email address", MessageBoxButtons.YesNoCancel);
            return dlgResult;
        }

        /// <summary>
        /// Reads the sender address of the first item in Sent Items; the Items collection is
        /// 1-based. A first item that is not a MailItem gives an empty string. Any exception, such
        /// as an index error on an empty folder, is passed to ErrorHandler and also gives an empty
        /// string.
        /// </summary>
        private static string GetEmailAddressFromSentItems()
        {
            NameSpace ns = null;
            MAPIFolder sentFolder = null;
            MailItem olMail = null;

            try
            {
                ns = olApp.GetNamespace("MAPI");
                sentFolder = ns.GetDefaultFolder(OlDefaultFolders.olFolderSentMail);
                olMail = sentFolder.Items[1] as MailItem;
                if (olMail != null)
                {
                    return olMail.SenderEmailAddress;
                }
                else
                {
                    return string.Empty;
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex);
                return string.Empty;
            }
            finally
            {
                if (olMail != null) if (Marshal.IsComObject(olMail)) Marshal.ReleaseComObject(olMail);
                if (sentFolder != null) if (Marshal.IsComObject(sentFolder)) Marshal.ReleaseComObject(sentFolder);
                if (ns != null) if (Marshal.IsComObject(ns)) Marshal.ReleaseComObject(ns);
            }
        }

                /// <summary>
                /// Walks Inbox items from index 1, the first in this 1-based collection. For each
                /// mail item it resolves the first recipient and keeps addresses that are valid,
                /// start with exchangeName and are not already listed. An exception stops the scan,
                /// but addresses already added stay in the caller's list. The finally block
                /// releases only the last item and recipient it held.
                /// </summary>
                private static void CompileListOfPossibleEmailAddresses(string exchangeName, ArrayList possibleEmails)
        {
            NameSpace olNs = null;
            MAPIFolder inbox = null;
            Recipient recip = null;
            MailItem olMail = null;

            try
            {
                olNs = olApp.GetNamespace("MAPI");
                inbox = olNs.GetDefaultFolder(OlDefaultFolders.olFolderInbox);
                if (inbox.Items.Count > 0)
                {
                    for (int i = 1; i < inbox.Items.Count; i++)
                    {
                        olMail = inbox.Items[i] as MailItem;
                        if (olMail == null) continue;

                        recip = olMail.Recipients[1];
                        recip.Resolve();
                        string addr = recip.Address;
                        if (string.IsNullOrEmpty(addr)) continue;
                        if (!OLUtils.IsValidEmailAddress(addr)) continue;
                        if (!addr.StartsWith(exchangeName)) continue;
                        if (!possibleEmails.Contains(addr))
                        {
                            possibleEmails.Add(addr);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex);
            } 
            finally
            {
                if (olMail != null) if (Marshal.IsComObject(olMail)) Marshal.ReleaseComObject(olMail);
                if (olNs != null) if (Marshal.IsComObject(olNs)) Marshal.ReleaseComObject(olNs);
                if (inbox != null) if (Marshal.IsComObject(inbox)) Marshal.ReleaseComObject(inbox);
                if (recip != null) if (Marshal.IsComObject(recip)) Marshal.ReleaseComObject(recip);
            }
        }

        public static bool IsExchangeUser
        {
            get { return isExchangeUser; }
            set { isExchangeUser = value; }
        }

        public static string UsersEmailDomain
        {
            get
            {
                return usersEmailDomain;
            }
        }
        #endregion

        #region AddinInfo properties

        /// <summary>
        /// Taken from the assembly Title by GetAddinInfo. It also forms the last folder name of the
        /// default data path.
        /// </summary>
        public static string ProductCode
        {
            get { return productCode; }
            set { productCode = value; }
        }

        /// <summary>
        /// Taken from the assembly name, not its product attribute. It appears in the email prompts
        /// and in the summary.
        /// </summary>
        public static string ProductName
        {
            get { return productName; }
            set { productName = value; }
        }

        public static Version ProductVersion
        {
            get { return productVersion; }
            set { productVersion = value; }
        }

        public static string CompanyName
        {
            get { return companyName; }
            set { companyName = value; }
        }

        public static string ProductDescription
        {
            get { return productDescription; }
            set { productDescription = value; }
        }

        /// <summary>
        /// Returns a fixed support address. It does not depend on any product field.
        /// </summary>
        public static string SupportEmailAddress
        {
            get 
            {
                return "support@cyvitia.example";
            }
        }
        #endregion

        #region AddinInfo methods

        private static void GetAddinInfo(ApplicationServices.AssemblyInfo myAddin)
        {
            productCode = myAddin.Title;
            productName = myAddin.AssemblyName;
            productVersion = myAddin.Version;
            productNameAndVersion = string.Format("{0} ({1})", productName, productVersion.ToString());
            companyName = myAddin.CompanyName;
            productDescription = myAddin.Description;
        }

        /// <summary>
        /// The getter rebuilds the text from productName and productVersion on every call. The
        /// setter changes only the cached field, which GetEnvironmentSummary reads.
        /// </summary>
        public static string ProductNameAndVersion
        {
            get
            {
                return string.Format("{0} ({1})", productName, productVersion.ToString());
            }
            set
            {
                productNameAndVersion = value;
            }
        }

        /// <summary>
        /// Reports the version of the assembly that contains this class, which is the utilities
        /// library and not the add-in. It refreshes the cached field on every read.
        /// </summary>
        public static string AddinUtilsVersion
        {
            get
            {
                addinUtilsVersion =  Assembly.GetExecutingAssembly().GetName().Version.ToString();
                return addinUtilsVersion;
            }
        }

        /// <summary>
        /// Matches the product code without regard to case by lower-casing it. Codes not listed
        /// return an empty string, and a null productCode throws.
        /// </summary>
        public static string StrapLine ()
        {
            switch (productCode.ToLower ())
            {
                case "pj1":
                case "pp1":
                    return "Save paper, ink and time.";
                case "pft":
                    return "Print email messages in date order.";
                default:
                    return string.Empty;
            }
        }

        public static string AppDataFolderPath
        {
            get { return appDataFolderPath; }
        }

        public static string LogFolderPath
        {
            get { return logFolderPath; }
            set { logFolderPath = value; }
        }

        /// <summary>
        /// A registry "DataFilePath" overrides the default. Otherwise the path is the roaming
        /// AppData base plus "CyviTia\" and the product code, with "CyviTia" not added a second
        /// time. The folder is created if absent.
        /// </summary>
        private static string GetWindowsAppDataFolder()
        {
            string appFolder = string.Empty;
            try
            {
                // A failed registry read is only logged, and the empty appFolder then sends
                // control to the default path below.
                appFolder = RegManager.Read("DataFilePath");
            }
            catch (Exception ex)
            {
                Log.Error(ex, "Getting DatafilePath from Registry");
            }
            

            if (string.IsNullOrEmpty(appFolder))
            {
                StringBuilder sb = new StringBuilder();
                sb.Append(GetWindowsAppDataFolderBase());
                if (!sb.ToString().Contains("CyviTia"))
                {
                    sb.Append("CyviTia\\");
                }
                sb.Append(productCode);
                appDataFolderPath = sb.ToString();
                Directory.CreateDirectory(appDataFolderPath);
                return appDataFolderPath;
            }
            else
            {
                // A registry path is used exactly as stored. It is created if missing, and in this
                // branch appDataFolderPath is not written here.
                if (!Directory.Exists(appFolder))
                {
                    Directory.CreateDirectory(appFolder);
                }
                return appFolder;
            }
        }

        private static string GetWindowsAppDataFolderBase()
        {
            string appDataFolder = Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData);
            // A path that also parses as a URI is converted to its local file path before
            // splitting.
            if (Uri.IsWellFormedUriString(appDataFolder, UriKind.RelativeOrAbsolute))
            {
                Log.Record("GettingWindowsAppFolderBase returned as URI: " + appDataFolder);
                appDataFolder = new Uri(appDataFolder).LocalPath;
                Log.Record("URI converted to path: " + appDataFolder);
            }

            StringBuilder sb = new StringBuilder();
            string[] stringSeparators = new string[] { "\\" };
            // RemoveEmptyEntries drops the empty parts, so a UNC path loses its leading "\\" here
            // and must be rebuilt below.
            string[] parts = appDataFolder.Split(stringSeparators, StringSplitOptions.RemoveEmptyEntries);
            for (int x = 0; x < parts.Length; x++)
            {
                if (parts[x] == "Microsoft Corporation")
                {
                    return sb.ToString();
                }
                sb.Append(parts[x] + "\\");
            }

            string returnValue = sb.ToString();

            // A second character of ":" marks a drive path, which needs no prefix.
            if (returnValue.ToString ().Substring (1, 1 )== ":")
            {
                //drive letter so don't need to fuss with UNC
            }
            else
            {
                if (returnValue.StartsWith("//"))
                {
                    returnValue = sb.ToString();
                }
                else if (returnValue.StartsWith("/"))
                {
                    returnValue = "/" + sb.ToString();
                }
                else
                {
                    // Example: "\\server\share\AppData" splits to "server\share\AppData\", gets
                    // the prefix "//", and the Replace below turns that into
                    // "\\server\share\AppData\".
                    returnValue = "//" + sb.ToString();
                }
            }

            if (returnValue.Contains("//"))
            {
                returnValue = returnValue.Replace("//", "\\\\");
            }
            return returnValue;
        }

        /// <summary>
        /// Uses the user's Documents folder, given by SpecialFolder.Personal, plus a fixed
        /// subfolder, and creates the folder if it is absent.
        /// </summary>
        private static string GetLogFolder()
        {
            string logFolder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal);
            logFolder += "\\Add-in Express";
            if (!Directory.Exists(logFolder))
            {
                Directory.CreateDirectory(logFolder);
            }
            return logFolder;
        }

        #endregion

        #region  Environment Details

        public static string UserDomain
        {
            get
            {
                // Returns the Windows logon domain name, for example the machine name when the
                // user is not on a domain.
                return SystemInformation.UserDomainName;
            }
        }

        /// <summary>
        /// Returns the host's DNS domain. An empty one is replaced by "not returned", so callers
        /// such as EmailAddressConfirmed can call ToLower without a null check.
        /// </summary>
        public static string IPDomain
        {
            get
            {
                IPGlobalProperties ipGlobProp = IPGlobalProperties.GetIPGlobalProperties();
                string ipDomain = ipGlobProp.DomainName;
                if (string.IsNullOrEmpty(ipDomain))
                {
                    return "not returned";
                } else
                {
                    return ipDomain;
                }

            }
        }

        public static string EnvironmentSummary
        {
            get
            {
                return environmentSummary;
            }
            set { environmentSummary = value; }
        }

        /// <summary>
        /// Builds a block of text, one line per item: a header, the product and version, the
        /// utilities version, the Outlook name with bitness, the Windows version, the culture and
        /// both folders. It stores the text in environmentSummary and returns it.
        /// </summary>
        private static string GetEnvironmentSummary()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("*** Basic details ***");
            sb.AppendLine(productNameAndVersion);
            sb.AppendLine("AddinUtils (" + AddinUtilsVersion + ")");
            sb.AppendLine(outlookNameWithBitness);
            sb.AppendLine(windowsVersion);
            sb.AppendLine("Culture: " + windowsCulture);
            sb.AppendLine("Data folder: " + AppDataFolderPath);
            sb.AppendLine("Log folder: " + logFolderPath);

            environmentSummary = sb.ToString();
            return environmentSummary;
        }

        /// <summary>
        /// Updates the cached field only for the listed product codes and compares them
        /// case-insensitively. For any other code it returns the previous value, which is null on
        /// the first call. A null productCode throws.
        /// </summary>
        public static string CompanyWebAddress
        {
            get
            {
               switch (productCode.ToLower())
               {
                    case "pj1" :
                        companyWebAddress = "www.product-one.example";
                        break;
                    case "p4t":
                        companyWebAddress = "www.product-two.example";
                        break;
                    case "acal" :
                        companyWebAddress = "www.product-three.example";
                        break;

               }
                return companyWebAddress;
            }
        }
        #endregion

        #region Methods for finding email address using MAPI

        /// <summary>
        /// Calls GetExchangeUser and then PrimarySmtpAddress by late binding through reflection,
        /// instead of through the typed interop interface. A null entry or null Exchange user
        /// returns an empty string. An exception, including a null property value reaching
        /// ToString, is logged and gives an empty string.
        /// </summary>
        private static string GetSMTPAddressViaOutlookObjectModel(AddressEntry entry)
        {
            sbLog.AppendLine("GetSMTPAddressViaOutlookObjectModel");

            try
            {
                if (entry != null)
                {
                    object exchangeUser = entry.GetType().InvokeMember("GetExchangeUser", BindingFlags.InvokeMethod, null, entry, new object[] { });
                    if (exchangeUser != null)
                        try
                        {
                            return exchangeUser.GetType().InvokeMember("PrimarySmtpAddress", BindingFlags.GetProperty, null, exchangeUser, new object[] { }).ToString();
                        }
                        finally { if (Marshal.IsComObject(exchangeUser)) Marshal.ReleaseComObject(exchangeUser); }
                }
                return String.Empty;
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                return string.Empty;
            }
        }

        private static string GetSMTPAddressFromAddressBook(string exchangeAddress)
        {
            sbLog.AppendLine("GetSMTPAddressFromAddressBook");
            string smtpAddr = string.Empty;

            // GetAddrBook throws ApplicationException if MAPI cannot be initialized. That
            // exception is not caught here and reaches the catch in GetUsersSMTPAddress.
            IAddrBook adrBook = GetAddrBook();
            if (adrBook != null)
                try
                {
                    IntPtr lpbinAddr = IntPtr.Zero;
                    // Builds one 16-byte SPropValue by hand: the tag PR_DISPLAY_NAME at offset 0,
                    // padding at 4, and at 8 a pointer to an ANSI copy of exchangeAddress.
                    // ResolveName resolves by display name.
                    IntPtr lpSPropName = Marshal.AllocHGlobal(16);
                    IntPtr lpAdrList = Marshal.AllocHGlobal(16);
                    Marshal.WriteInt32(lpSPropName, unchecked((int)MAPI.PR_DISPLAY_NAME));
                    Marshal.WriteInt32(new IntPtr(lpSPropName.ToInt32() + 4), 0);
                    lpbinAddr = Marshal.StringToHGlobalAnsi(exchangeAddress);
                    // The pointer is widened into the 8-byte value slot, which matches the long
                    // Value field of SPropValue.
                    Marshal.WriteInt64(new IntPtr(lpSPropName.ToInt32() + 8), lpbinAddr.ToInt32());
                    // Builds an ADRLIST with 4-byte fields: the entry count 1 at offset 0, then
                    // one ADRENTRY with a reserved field at 4, the property count 1 at 8, and the
                    // property-array pointer at 12. All offset arithmetic here goes through
                    // ToInt32.
                    Marshal.WriteInt32(lpAdrList, 1);
                    Marshal.WriteInt32(new IntPtr(lpAdrList.ToInt32() + 4), 0);
                    Marshal.WriteInt32(new IntPtr(lpAdrList.ToInt32() + 8), 1);
                    Marshal.WriteInt32(new IntPtr(lpAdrList.ToInt32() + 12), lpSPropName.ToInt32());
                    try
                    {
                        // On success the resolved entry's count and array pointer are read back
                        // from the same offsets, because the provider replaces the single
                        // display-name property with the resolved properties.
                        if (adrBook.ResolveName(0, MAPI.MAPI_DIALOG, null, lpAdrList) == MAPI.S_OK)
                        {
                            SPropValue pval = new SPropValue();
                            int cValues = Marshal.ReadInt32(new IntPtr(lpAdrList.ToInt32() + 8));
                            IntPtr rgPropVals = new IntPtr(Marshal.ReadInt32(new IntPtr(lpAdrList.ToInt32() + 12)));
                            for (int i = 0; i < cValues; i++)
                            {
                                // Steps through the returned array at 16 bytes per property, which
                                // is the size of SPropValue.
                                pval = (SPropValue)Marshal.PtrToStructure(new IntPtr(rgPropVals.ToInt32() + ((16) * i)), typeof(SPropValue));
                                if (pval.ulPropTag == MAPI.PR_ENTRYID)
                                {
                                    nint lpEntryID = IntPtr.Zero;
                                    nint lpSPropVal = IntPtr.Zero;
                                    uint lpulObjType = 0;
                                    // For the binary entry ID, the low 32 bits of Value are taken
                                    // as the byte count and the high 32 bits as the data pointer.
                                    // Example: 0x00A1B2C3_0000007C gives 124 bytes at 0x00A1B2C3.
                                    UInt32 cbEntryID = (uint)(pval.Value & 0xFFFFFFFF);
                                    IntPtr lpEntryIDPtr = new IntPtr(pval.Value >> 32);
                                    if (adrBook.OpenEntry(cbEntryID, lpEntryIDPtr, IntPtr.Zero, 0, out lpulObjType, out lpEntryID) == MAPI.S_OK)
                                    {
                                        try
                                        {
                                            // The proxy-address list is a multi-valued string: the
                                            // low 32 bits are the count, and the high 32 bits
                                            // point to an array of 4-byte string pointers, which
                                            // the loop reads one by one.
                                            if (MAPI.HrGetOneProp(lpEntryID, MAPI.PR_EMS_AB_PROXY_ADDRESSES, out lpSPropVal) == MAPI.S_OK)
                                            {
                                                nint lpSPropVal2 = IntPtr.Zero;
                                                SPropValue spv = (SPropValue)Marshal.PtrToStructure(lpSPropVal, typeof(SPropValue));
                                                int cValues2 = (int)(spv.Value & 0xFFFFFFFF);
                                                IntPtr lpEntries = new IntPtr(spv.Value >> 32);
                                                for (int j = 0; j < cValues2; j++)
                                                {
                                                    lpSPropVal2 = new IntPtr(Marshal.ReadInt32(new IntPtr(lpEntries.ToInt32() + ((4) * j))));
                                                    smtpAddr = Marshal.PtrToStringAnsi(lpSPropVal2);
                                                    if (smtpAddr.IndexOf("SMTP:") == 0)
                                                    {
                                                        smtpAddr = smtpAddr.Substring(5, smtpAddr.Length - 5);
                                                        break;
                                                    }

                                                }
                                            }
                                        }
                                        finally
                                        {
                                            if (lpSPropVal != IntPtr.Zero)
                                                Marshal.Release(lpSPropVal);
                                            if (lpEntryID != IntPtr.Zero)
                                                Marshal.Release(lpEntryID);
                                        }
                                    }
                                }

                            }
                        }
                    }
                    finally
                    {
                        // Frees the three HGlobal blocks allocated above. lpbinAddr starts as
                        // IntPtr.Zero, and freeing zero does nothing.
                        Marshal.FreeHGlobal(lpbinAddr);
                        Marshal.FreeHGlobal(lpSPropName);
                        Marshal.FreeHGlobal(lpAdrList);
                    }
                }
                finally
                {
                    // Releases the runtime wrapper for the address book obtained from GetAddrBook,
                    // whatever the lookup's outcome.
                    if (Marshal.IsComObject(adrBook)) Marshal.ReleaseComObject(adrBook);
                }
            // Empty when no address book was available or no entry ID was resolved.
            return smtpAddr;
        }

        /// <summary>
        /// Initializes MAPI, logs on, opens the session's address book and wraps it in a
        /// runtime-callable object. It returns null if the logon or any later step yields nothing.
        /// The raw pointers are released in finally blocks once a managed wrapper holds its own
        /// reference.
        /// </summary>
        private static IAddrBook GetAddrBook()
        {
            if (MAPI.MAPIInitialize(IntPtr.Zero) == MAPI.S_OK)
            {

                nint mapiSessionPointer = IntPtr.Zero;
                // The first attempt asks to share an existing session. If no session pointer comes
                // back, a new session on the default profile is requested.
                MAPI.MAPILogonEx(0, null, null, MAPI.MAPI_EXTENDED | MAPI.MAPI_ALLOW_OTHERS, out mapiSessionPointer);
                if (mapiSessionPointer == IntPtr.Zero) MAPI.MAPILogonEx(0, null, null, MAPI.MAPI_USE_DEFAULT | MAPI.MAPI_NEW_SESSION | MAPI.MAPI_EXTENDED, out mapiSessionPointer);

                if (mapiSessionPointer != IntPtr.Zero)
                {
                    try
                    {
                        object mapiSession = Marshal.GetObjectForIUnknown(mapiSessionPointer);
                        if (mapiSession != null)
                            try
                            {
                                IMAPISession session;
                                session = mapiSession as IMAPISession;
                                if (session != null)
                                {
                                    nint addrBookPointer = IntPtr.Zero;
                                    // Success is judged only by a non-zero address-book pointer.
                                    session.OpenAddressBook(0, IntPtr.Zero, 1, out addrBookPointer);
                                    if (addrBookPointer != IntPtr.Zero)
                                    {
                                        try
                                        {
                                            object addrBook = Marshal.GetObjectForIUnknown(addrBookPointer);
                                            if (addrBook != null)
                                                return addrBook as IAddrBook;
                                        }
                                        finally
                                        {
                                            Marshal.Release(addrBookPointer);
                                        }
                                    }
                                }
                            }
                            finally
                            {
                                // The session wrapper is released once the address book has been
                                // wrapped. The returned book object keeps its own reference.
                                if (Marshal.IsComObject(mapiSession)) Marshal.ReleaseComObject(mapiSession);
                            }
                    }
                    finally
                    {
                        Marshal.Release(mapiSessionPointer);
                    }
                }
            }
            else
                throw new ApplicationException("MAPI can not be initialized.");
            return null;
        }

        /// <summary>
        /// Gets the IUnknown of a COM object, queries it for IMAPIProp, reads one property, and
        /// reads its Value as a pointer to an ANSI string, so it suits PT_STRING8 tags. A null
        /// object, a failed query or a missing property returns an empty string. The MAPI buffer
        /// and both interface references are freed in finally.
        /// </summary>
        private static string GetMAPIProp(object oMAPIObject, uint uiPropertyTag)
        {
            if (oMAPIObject == null) return "";

            string strRetVal = "";
            nint lpSPropVal = IntPtr.Zero;
            nint lpMAPIProp = IntPtr.Zero;
            nint IID_IMAPIProp = IntPtr.Zero;
            try
            {
                MAPI.MAPIInitialize(IntPtr.Zero);
                lpMAPIProp = Marshal.GetIUnknownForObject(oMAPIObject);

                Guid iid = new Guid(MAPI.IID_IMAPIProp);

                if (Marshal.QueryInterface(lpMAPIProp, ref iid, out IID_IMAPIProp) != MAPI.S_OK)
                    return strRetVal;

                try
                {
                    MAPI.HrGetOneProp(IID_IMAPIProp, uiPropertyTag, out lpSPropVal);
                    if (lpSPropVal == IntPtr.Zero) return strRetVal;

                    strRetVal = Marshal.PtrToStringAnsi(new IntPtr(((SPropValue)Marshal.PtrToStructure(lpSPropVal, typeof(SPropValue))).Value));
                }
                catch (Exception ex)
                {
                    throw ex;
                }
            }
            finally
            {
                if (lpSPropVal != IntPtr.Zero) MAPI.MAPIFreeBuffer(lpSPropVal);
                if (IID_IMAPIProp != IntPtr.Zero) Marshal.Release(IID_IMAPIProp);
                if (lpMAPIProp != IntPtr.Zero) Marshal.Release(lpMAPIProp);
            }

            return strRetVal;
        }


        internal class MAPI
        {
            [DllImport("MAPI32.DLL", SetLastError = false, CharSet = CharSet.Ansi, EntryPoint = "HrGetOneProp@12")]
            public static extern int HrGetOneProp(nint pmp, uint ulPropTag, out nint ppProp);

            [DllImport("MAPI32.DLL", SetLastError = false, CharSet = CharSet.Ansi, EntryPoint = "MAPIFreeBuffer@4")]
            public static extern void MAPIFreeBuffer(nint lpBuffer);

            [DllImport("MAPI32.DLL", SetLastError = false, CharSet = CharSet.Ansi, EntryPoint = "MAPIInitialize@4")]
            public static extern int MAPIInitialize(nint lpMapiInit);

            [DllImport("MAPI32.DLL", SetLastError = false, CharSet = CharSet.Ansi, EntryPoint = "MAPILogonEx@20")]
            public static extern int MAPILogonEx(uint ulUIParam, [MarshalAs(UnmanagedType.LPWStr)] string lpszProfileName, [MarshalAs(UnmanagedType.LPWStr)] string lpszPassword, uint flFlags, out nint lppSession);

            public const int S_OK = 0;

            /// <summary>
            /// OR-ed into a property type to mark it multi-valued. For example, PT_MV_TSTRING is 30
            /// | 0x1000 = 0x101E.
            /// </summary>
            public const uint MV_FLAG = 0x1000;

            public const uint PT_UNSPECIFIED = 0;

            public const uint PT_NULL = 1;

            public const uint PT_I2 = 2;

            public const uint PT_LONG = 3;

            public const uint PT_R4 = 4;

            public const uint PT_DOUBLE = 5;

            public const uint PT_CURRENCY = 6;

            public const uint PT_APPTIME = 7;

            public const uint PT_ERROR = 10;

            public const uint PT_BOOLEAN = 11;

            public const uint PT_OBJECT = 13;

            public const uint PT_I8 = 20;

            public const uint PT_STRING8 = 30;

            public const uint PT_UNICODE = 31;

            public const uint PT_SYSTIME = 64;

            public const uint PT_CLSID = 72;

            public const uint PT_BINARY = 258;

            public const uint PT_MV_TSTRING = PT_STRING8 | MV_FLAG;

            /// <summary>
            /// A property tag puts the property ID in the high 16 bits and the type in the low 16
            /// bits. For example, PR_DISPLAY_NAME is 0x3001 &lt;&lt; 16 | 30 = 0x3001001E.
            /// </summary>
            public const uint PR_SENDER_ADDRTYPE = (0x0C1Eu << 16) | PT_STRING8;

            public const uint PR_SENDER_EMAIL_ADDRESS = (0x0C1Fu << 16) | PT_STRING8;

            public const uint PR_SENDER_NAME = (0x0C1Au << 16) | PT_STRING8;

            public const uint PR_ADDRTYPE = (0x3002u << 16) | PT_STRING8;

            public const uint PR_ADDRTYPE_W = (0x3002u << 16) | PT_UNICODE;

            public const uint PR_EMAIL_ADDRESS = (0x3003u << 16) | PT_STRING8;

            public const uint PR_EMAIL_ADDRESS_W = (0x3003u << 16) | PT_UNICODE;

            public const uint PR_DISPLAY_NAME = (0x3001u << 16) | PT_STRING8;

            public const uint PR_DISPLAY_NAME_W = (0x3001u << 16) | PT_UNICODE;

            /// <summary>
            /// Tag 0x0FFF0102: a binary property, read as a count plus a pointer in
            /// GetSMTPAddressFromAddressBook.
            /// </summary>
            public const uint PR_ENTRYID = (0x0FFFu << 16) | PT_BINARY;

            /// <summary>
            /// Tag 0x800F101E: a multi-valued ANSI string property holding the entry's proxy
            /// addresses.
            /// </summary>
            public const uint PR_EMS_AB_PROXY_ADDRESSES = (0x800Fu << 16) | PT_MV_TSTRING;

            public const uint PR_SMTP_ADDRESS = (0x39FEu << 16) | PT_STRING8;

            public const uint PR_SMTP_ADDRESS_W = (0x39FEu << 16) | PT_UNICODE;

            /// <summary>
            /// Flags for MAPILogonEx and ResolveName. GetAddrBook combines MAPI_EXTENDED with
            /// either MAPI_ALLOW_OTHERS or MAPI_USE_DEFAULT | MAPI_NEW_SESSION.
            /// </summary>
            public const uint MAPI_NEW_SESSION = 0x00000002;

            public const uint MAPI_FORCE_DOWNLOAD = 0x00001000;

            public const uint MAPI_LOGON_UI = 0x00000001;

            public const uint MAPI_ALLOW_OTHERS = 0x00000008;

            public const uint MAPI_EXPLICIT_PROFILE = 0x00000010;

            public const uint MAPI_EXTENDED = 0x00000020;

            public const uint MAPI_SERVICE_UI_ALWAYS = 0x00002000;

            public const uint MAPI_NO_MAIL = 0x00008000;

            public const uint MAPI_USE_DEFAULT = 0x00000040;

            public const uint AB_NO_DIALOG = 0x00000001;

            public const uint MAPI_DIALOG = 0x00000008;

            /// <summary>
            /// Parsed into a Guid by GetMAPIProp for the QueryInterface call.
            /// </summary>
            public const string IID_IMAPIProp = "00020303-0000-0000-C000-000000000046";

        }

        /// <summary>
        /// The interface is bound by vtable slot after the IUnknown methods, so the declaration
        /// order has to match the native interface exactly. Only OpenEntry and ResolveName are
        /// called here; the other members hold their slots, and reordering or removing any of them
        /// would shift every later call.
        /// </summary>
        [ComImport, Guid("00020309-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisible(false)]
        public interface IAddrBook
        {
            int GetLastError(int hResult, uint ulFlags, out nint lppMAPIError);
            int SaveChanges(uint ulFlags);
            int GetProps(nint lpPropTagArray, uint ulFlags, out uint lpcValues, out nint lppPropArray);
            int GetPropList(uint ulFlags, out nint lppPropTagArray);
            int OpenProperty(uint ulPropTag, ref Guid lpiid, uint ulInterfaceOptions, uint ulFlags, out nint lppUnk);
            int SetProps(uint cValues, nint lpPropArray, out nint lppProblems);
            int DeleteProps(nint lpPropTagArray, out nint lppProblems);
            int CopyTo(uint ciidExclude, ref Guid rgiidExclude, nint lpExcludeProps, uint ulUIParam, nint lpProgress, ref Guid lpInterface, nint lpDestObj, uint ulFlags, out nint lppProblems);
            int CopyProps(nint lpIncludeProps, uint ulUIParam, nint lpProgress, ref Guid lpInterface, nint lpDestObj, uint ulFlags, out nint lppProblems);
            int GetNamesFromIDs(out nint lppPropTags, ref Guid lpPropSetGuid, uint ulFlags, out uint lpcPropNames, out nint lpppPropNames);
            int GetIDsFromNames(uint cPropNames, ref nint lppPropNames, uint ulFlags, out nint lppPropTags);
            int OpenEntry(uint cbEntryID, nint lpEntryID, nint lpInterface, uint ulFlags, out uint lpulObjType, out nint lppUnk);
            int CompareEntryIDs(uint cbEntryID1, nint lpEntryID1, uint cbEntryID2, nint lpEntryID2, uint ulFlags, out uint lpulResult);
            int Advise(uint cbEntryID, nint lpEntryID, uint ulEventMask, nint lpAdviseSink, out uint lpulConnection);
            int Unadvise(uint ulConnection);
            int CreateOneOff([MarshalAs(UnmanagedType.LPWStr)] string lpszName, [MarshalAs(UnmanagedType.LPWStr)] string lpszAdrType, [MarshalAs(UnmanagedType.LPWStr)] string lpszAddress, uint ulFlags, out uint lpcbEntryID, out nint lppEntryID);
            int NewEntry(uint ulUIParam, uint ulFlags, uint cbEIDContainer, nint lpEIDContainer, uint cbEIDNewEntryTpl, nint lpEIDNewEntryTpl, out uint lpcbEIDNewEntry, out nint lppEIDNewEntry);
            int ResolveName(uint ulUIParam, uint ulFlags, [MarshalAs(UnmanagedType.LPWStr)] string lpszNewEntryTitle, nint lpAdrList);
            int Address(out uint lpulUIParam, nint lpAdrParms, out nint lppAdrList);
            int Details(out uint lpulUIParam, nint lpfnDismiss, nint lpvDismissContext, uint cbEntryID, nint lpEntryID, nint lpfButtonCallback, nint lpvButtonContext, [MarshalAs(UnmanagedType.LPWStr)] string lpszButtonText, uint ulFlags);
            int RecipOptions(uint ulUIParam, uint ulFlags, nint lpRecip);
            int QueryDefaultRecipOpt([MarshalAs(UnmanagedType.LPWStr)] string lpszAdrType, uint ulFlags, out uint lpcValues, out nint lppOptions);
            int GetPAB(out uint lpcbEntryID, out nint lppEntryID);
            int SetPAB(uint cbEntryID, nint lpEntryID);
            int GetDefaultDir(out uint lpcbEntryID, out nint lppEntryID);
            int SetDefaultDir(uint cbEntryID, nint lpEntryID);
            int GetSearchPath(uint ulFlags, out nint lppSearchPath);
            int SetSearchPath(uint ulFlags, nint lpSearchPath);
            int PrepareRecips(uint ulFlags, nint lpSPropTagArray, nint lpRecipList);
        }

        /// <summary>
        /// Declared in native vtable order for the same slot-binding reason. GetAddrBook calls only
        /// OpenAddressBook.
        /// </summary>
        [ComImport, Guid("00020300-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisible(false)]
        public interface IMAPISession
        {
            int GetLastError(int hResult, uint ulFlags, out nint lppMAPIError);
            int GetMsgStoresTable(uint ulFlags, out nint lppTable);
            int OpenMsgStore(uint ulUIParam, uint cbEntryID, nint lpEntryID, ref Guid lpInterface, uint ulFlags, out nint lppMDB);
            int OpenAddressBook(uint ulUIParam, nint lpInterface, uint ulFlags, out nint lppAdrBook);
            int OpenProfileSection(ref Guid lpUID, ref Guid lpInterface, uint ulFlags, out nint lppProfSect);
            int GetStatusTable(uint ulFlags, out nint lppTable);
            int OpenEntry(uint cbEntryID, nint lpEntryID, ref Guid lpInterface, uint ulFlags, out uint lpulObjType, out nint lppUnk);
            int CompareEntryIDs(uint cbEntryID1, nint lpEntryID1, uint cbEntryID2, nint lpEntryID2, uint ulFlags, out uint lpulResult);
            int Advise(uint cbEntryID, nint lpEntryID, uint ulEventMask, nint lpAdviseSink, out uint lpulConnection);
            int Unadvise(uint ulConnection);
            int MessageOptions(uint ulUIParam, uint ulFlags, [MarshalAs(UnmanagedType.LPWStr)] string lpszAdrType, nint lpMessage);
            int QueryDefaultMessageOpt([MarshalAs(UnmanagedType.LPWStr)] string lpszAdrType, uint ulFlags, out uint lpcValues, out nint lppOptions);
            int EnumAdrTypes(uint ulFlags, out uint lpcAdrTypes, out nint lpppszAdrTypes);
            int QueryIdentity(out uint lpcbEntryID, out nint lppEntryID);
            int Logoff(uint ulUIParam, uint ulFlags, uint ulReserved);
            int SetDefaultStore(uint ulFlags, uint cbEntryID, nint lpEntryID);
            int AdminServices(uint ulFlags, out nint lppServiceAdmin);
            int ShowForm(uint ulUIParam, nint lpMsgStore, nint lpParentFolder, ref Guid lpInterface, uint ulMessageToken, nint lpMessageSent, uint ulFlags, uint ulMessageStatus, uint ulMessageFlags, uint ulAccess, [MarshalAs(UnmanagedType.LPWStr)] string lpszMessageClass);
            int PrepareForm(ref Guid lpInterface, nint lpMessage, out uint lpulMessageToken);
        }

        /// <summary>
        /// A 16-byte layout: the tag, 4 bytes of padding, and an 8-byte value. The meaning of Value
        /// depends on the tag: a string pointer, or a count in the low half and a pointer in the
        /// high half for binary and multi-valued properties.
        /// </summary>
        public struct SPropValue
        {
            public uint ulPropTag;
            public uint dwAlignPad;
            public long Value;
        }
       #endregion
    }
}
