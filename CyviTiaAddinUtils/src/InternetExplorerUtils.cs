/*
 * Rewrites the current user's Internet Explorer page-setup values in the registry (header, footer,
 * font and margins) so printed pages carry chosen text, and can put them back afterwards.
 * SetInternetExplorerHeaderAndFooterForPrinting saves the existing header, footer and font in
 * static fields before overwriting them. UndoInternetExplorerHeaderAndFooterChanges writes those
 * saved values back, so it changes anything only after a set call in the same process has captured
 * a non-empty header. ResetInternetExplorerHeaderAndFooter writes fixed values whatever was saved,
 * and SetInternetExplorerMarginsIfNecessary fills in four margins only when the bottom margin is
 * absent. Each method opens Software, Microsoft, Internet Explorer and PageSetup under
 * HKEY_CURRENT_USER in turn, creating missing subkeys, and passes caught exceptions to
 * ErrorHandler.Handle.
 */
using System;
using Microsoft.Win32;
using Microsoft.VisualBasic.CompilerServices;

namespace CyviTia.AddinUtils
{


    #region static_class_InternetExplorer

    public static class InternetExplorerUtils
    {

        /// <summary>
        /// Header captured by the set method and written back by the undo method. While it stays
        /// empty, undo writes nothing at all.
        /// </summary>
        private static string strInternetExplorerPreviousHeader = string.Empty;
        private static string strInternetExplorerPreviousFooter = string.Empty;
        /// <summary>
        /// Font captured the same way. If it is empty at undo time, the font value is deleted
        /// instead of restored.
        /// </summary>
        private static string strInternetExplorerPreviousFont = string.Empty;

        /// <summary>
        /// Value names passed to RegManager.BooleanFromRegValue. If either flag is true, the credit
        /// line goes into the footer.
        /// </summary>
        private static string RegKeyShowCreditsInFooter = "ShowCreditsInFooter";
        private static string RegKeyPrintFooter = "PrintFooter";


        public static void SetInternetExplorerHeaderAndFooterForPrinting(bool PageNumberingOn)
        {
            RegistryKey registryKeySoftware = null;
            try
            {
                string footerText;
                // The non-short-circuit | reads both flags every time. If either is true, the
                // footer gets credit text built from Info.ProductName and Info.CompanyName.
                // Otherwise it gets a single space.
                if ((RegManager.BooleanFromRegValue(RegKeyShowCreditsInFooter) | RegManager.BooleanFromRegValue(RegKeyPrintFooter)))
                {
                    footerText = string.Format("Email chain printed with {0} from {1}", Info.ProductName, Info.CompanyName);
                }
                else
                {
                    footerText = " ";
                }

                // Opened writable so subkeys can be created beneath it. If the key does not open,
                // the CreateSubKey call on the next line throws, and the outer catch hands that
                // exception to ErrorHandler.Handle.
                registryKeySoftware = Registry.CurrentUser.OpenSubKey("Software", true);
                RegistryKey regKeyMicrosoft = registryKeySoftware.CreateSubKey("Microsoft");
                if ((regKeyMicrosoft != null))
                {
                    RegistryKey regKeyInternetExplorer = regKeyMicrosoft.CreateSubKey("Internet Explorer");
                    // CreateSubKey opens the key if it exists and creates it if it does not.
                    // ReadWriteSubTree lets the values below be written.
                    RegistryKey regKeyIExplorerPageSetup = regKeyInternetExplorer.CreateSubKey("PageSetup", RegistryKeyPermissionCheck.ReadWriteSubTree);

                    if ((regKeyIExplorerPageSetup != null))
                    {
                        // GetValue returns null for a missing value, so a missing header or footer
                        // makes ToString() throw here. The catch logs it through Log.Error and the
                        // new values are still written below. If the header is read but the footer
                        // is missing, only the header field is updated. The font is read through
                        // Conversions.ToString instead.
                        try
                        {
                            strInternetExplorerPreviousHeader = regKeyIExplorerPageSetup.GetValue("header").ToString();
                            strInternetExplorerPreviousFooter = regKeyIExplorerPageSetup.GetValue("footer").ToString();
                            strInternetExplorerPreviousFont = Conversions.ToString(regKeyIExplorerPageSetup.GetValue("font"));
                        }
                        catch (Exception ex)
                        {
                            Log.Error(ex, "", "", false);
                        }

                        // In the page-setup codes, &b separates the alignment sections and &p and
                        // &P are the current and total page numbers. Example: with footerText "X"
                        // and numbering on, the footer is "&X&bPage &p of &P". With numbering off
                        // it is "&b &X &b".
                        string footerString;
                        if (PageNumberingOn)
                        {
                            footerString = "&" + footerText + "&bPage &p of &P";
                        }
                        else
                        {
                            footerString = "&b &" + footerText + " &b";
                        }

                        // Note for header "&w&bPage &p of &P" is the default for header
                        regKeyIExplorerPageSetup.SetValue("header", "&b &b &b ");
                        // Note for footer "&u&b&d" is the default for footer
                        regKeyIExplorerPageSetup.SetValue("footer", footerString);
                        // The font is a CSS-style string fixed at 8pt Tahoma in black, whatever
                        // was set before.
                        regKeyIExplorerPageSetup.SetValue("font", "font-family: Tahoma; font-size: 8pt; color: rgb(0,0,0);");

                        // Keys are closed innermost first. The Software key is closed in the
                        // finally block, so it is released even when something above throws.
                        regKeyIExplorerPageSetup.Close();
                    }
                    regKeyInternetExplorer.Close();
                    regKeyMicrosoft.Close();
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex, "", "");
            }
            finally
            {
                if (registryKeySoftware != null)
                {
                    registryKeySoftware.Close();
                }
            }
        }

        public static void UndoInternetExplorerHeaderAndFooterChanges()
        {
            // Opened outside the try, so an exception from this call reaches the caller rather
            // than ErrorHandler.Handle.
            RegistryKey regKeySoftware = Registry.CurrentUser.OpenSubKey("Software", true);

            try
            {
                RegistryKey regKeyMicrosoft = regKeySoftware.CreateSubKey("Microsoft");
                if ((regKeyMicrosoft != null))
                {
                    RegistryKey regKeyInternetExplorer = regKeyMicrosoft.CreateSubKey("Internet Explorer");
                    if ((regKeyInternetExplorer != null))
                    {
                        RegistryKey regKeyIExplorerPageSetup = regKeyInternetExplorer.CreateSubKey("PageSetup", RegistryKeyPermissionCheck.ReadWriteSubTree);
                        if ((regKeyIExplorerPageSetup != null))
                        {
                            // Nothing is restored unless a header was captured. This is the case
                            // if undo runs before any set call, or after the set call failed to
                            // read the header.
                            if (!(string.IsNullOrEmpty(strInternetExplorerPreviousHeader)))
                            {
                                regKeyIExplorerPageSetup.SetValue("header", strInternetExplorerPreviousHeader);
                                regKeyIExplorerPageSetup.SetValue("footer", strInternetExplorerPreviousFooter);

                                // An empty saved font leads to deleting the font value that the
                                // set method wrote, rather than storing an empty string. The value
                                // is read first so DeleteValue runs only when it is present.
                                if (string.IsNullOrEmpty(strInternetExplorerPreviousFont))
                                {
                                    string strFont = Conversions.ToString(regKeyIExplorerPageSetup.GetValue("font"));
                                    if (!string.IsNullOrEmpty(strFont))
                                    {
                                        regKeyIExplorerPageSetup.DeleteValue("font");
                                    }
                                }
                                else
                                {
                                    regKeyIExplorerPageSetup.SetValue("font", strInternetExplorerPreviousFont);
                                }
                            }
                            regKeyIExplorerPageSetup.Close();
                        }
                        regKeyInternetExplorer.Close();
                    }
                    regKeyMicrosoft.Close();
                }
                regKeySoftware.Close();
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex, "", "");
            }
        }
        /// <summary>
        /// Writes the header and footer codes that the set method's comments give as defaults, and
        /// removes any font value. The saved static fields are left untouched, so a later undo
        /// still writes back whatever the set method captured.
        /// </summary>
        public static void ResetInternetExplorerHeaderAndFooter()
        {
            RegistryKey regKeySoftware = Registry.CurrentUser.OpenSubKey("Software", true);
            try
            {
                RegistryKey regKeyMicrosoft = regKeySoftware.CreateSubKey("Microsoft");
                if ((regKeyMicrosoft != null))
                {
                    RegistryKey regKeyInternetExplorer = regKeyMicrosoft.CreateSubKey("Internet Explorer");
                    if ((regKeyInternetExplorer != null))
                    {
                        RegistryKey regKeyIExplorerPageSetup = regKeyInternetExplorer.CreateSubKey("PageSetup", RegistryKeyPermissionCheck.ReadWriteSubTree);
                        if ((regKeyIExplorerPageSetup != null))
                        {
                            regKeyIExplorerPageSetup.SetValue("header", "&w&bPage &p of &P");
                            regKeyIExplorerPageSetup.SetValue("footer", "&u&b&d");

                            // Deletes only when a font value exists and is non-empty. This keeps
                            // DeleteValue from being called for a value that is not there.
                            string strFont = Conversions.ToString(regKeyIExplorerPageSetup.GetValue("font"));
                            if (!string.IsNullOrEmpty(strFont))
                            {
                                regKeyIExplorerPageSetup.DeleteValue("font");
                            }

                            regKeyIExplorerPageSetup.Close();
                        }
                        regKeyInternetExplorer.Close();
                    }
                    regKeyMicrosoft.Close();
                }
                regKeySoftware.Close();
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex, "", "");
            }
        }

        /// <summary>
        /// Only margin_bottom is checked. If it exists, the other three margins are left as they
        /// are, even when some of them are missing.
        /// </summary>
        public static void SetInternetExplorerMarginsIfNecessary()
        {
            RegistryKey regKeySoftware;
            RegistryKey regKeyMicrosoft;
            RegistryKey regKeyInternetExplorer;
            RegistryKey regKeyIExplorerPageSetup;
            // Full path including the hive, as Registry.SetValue takes a key name rather than an
            // open RegistryKey. RegManager.Read is given this path with a value name appended.
            var pgSetup = @"HKEY_CURRENT_USER\Software\Microsoft\Internet Explorer\PageSetup";
            string footerText = string.Format("Email chain printed with {0} from {1}", Info.ProductName, Info.CompanyName);
            try
            {
                {
                    // if the bottom margin does not exist, create all margins with defaults
                    regKeySoftware = Registry.CurrentUser.OpenSubKey("Software", true);
                    regKeyMicrosoft = regKeySoftware.CreateSubKey("Microsoft");
                    if ((regKeyMicrosoft != null))
                    {
                        regKeyInternetExplorer = regKeyMicrosoft.CreateSubKey("Internet Explorer");
                        if ((regKeyInternetExplorer != null))
                        {
                            regKeyIExplorerPageSetup = regKeyInternetExplorer.CreateSubKey("PageSetup", RegistryKeyPermissionCheck.ReadWriteSubTree);
                            // The opened PageSetup key only makes sure the key exists. The margin
                            // writes go through Registry.SetValue with the full path.
                            if ((regKeyIExplorerPageSetup != null))
                            {
                                if (RegManager.Read(pgSetup + @"\margin_bottom") == null)
                                {
                                    // Written as strings with a decimal point, whatever the
                                    // user's culture.
                                    Registry.SetValue(pgSetup, "margin_bottom", "0.75");
                                    Registry.SetValue(pgSetup, "margin_left", "0.75");
                                    Registry.SetValue(pgSetup, "margin_right", "0.75");
                                    Registry.SetValue(pgSetup, "margin_top", "0.75");
                                }
                                regKeyIExplorerPageSetup.Close();
                            }
                            regKeyInternetExplorer.Close();
                        }
                        regKeyMicrosoft.Close();
                    }
                    regKeySoftware.Close();
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex, "", "");
            }
        }
    }

    #endregion
}
