/*
 * Keeps the add-in's user options as static properties, which act as one settings state shared by
 * the whole process. ReadFromRegistry fills each stored property from the value named by its
 * RegKey string, and WriteToRegistry saves them back, booleans as their ToString text and enums as
 * their integer values. SetProcessOptionsToDefaultFirstTimePerSession forces the message-loading
 * options to fixed values on its first call only, and ProcessDefaultsHaveBeenChanged reports
 * whether those options now differ from them. The Log methods write the current values to Log in
 * grouped sections, and LogOutputOptions then calls Log.WriteToFile.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CyviTia.AddinUtils;
namespace CyviTia.AddinUtils {
	/// <summary>
	/// Every member is static, so all callers read and change the same values; nothing here creates
	/// instances or synchronises access.
	/// </summary>
	public class PfTOptions {
		#region Registry Keys
		// General
		public static string RegKeyAddFooter = "AddFooter";
		/// <summary>
		/// Each key string names the stored value for one option, and ReadFromRegistry and
		/// WriteToRegistry use the same field. Editing a string therefore leaves values saved under
		/// the old name unread. These are mutable static fields, not constants, so assigning one at
		/// run time redirects every later read and write.
		/// </summary>
		public static string RegKeyAddHyperLinks = "AddHyperlinks";
		public static string RegKeyAddInFolderColumn = "AddInFolderColumn";
		public static string RegKeyCheckForDuplicatesBeforeAddingMessage = "CheckForDuplicatesBeforeAddingMessage ";
		public static string RegKeyCompanyName = "CompanyName";
		public static string RegKeyConfirmConversions = "ConfirmWordImportConversion";
		public static string RegKeyCoverTableFontSize = "CoverTableFontSize";
		public static string RegKeyCreateCSVList = "CreateCSVList";
		public static string RegKeyHeaderWord = "HeaderWord";
		public static string RegKeyIncludeAttachmentsInOutputDocument = "IncludeAttachmentsInDocument";
		public static string RegKeyIncludeCoverPageInOutput = "PrintCoverPage";
		public static string RegKeyIncludeMessagesInOutput = "PrintMessages";
		public static string RegKeyKeepFormOpen = "KeepFormOpen";
		public static string RegKeyLogHTML = "LogHTML";
		/// <summary>
		/// Holds the integer form of SetOutputAllowedByLicenceAndOutputType, cast back to
		/// OutputAllowed on read.
		/// </summary>
		public static string RegKeyOuputAllowedByLicence = "OutputAllowedByLicence";
		public static string RegKeyOutputFolderPath = "OutputFolderPath";
		public static string RegKeyPrintAttachments = "PrintAttachments";
		public static string RegKeyProcessAppendedMessages = "ProcessAppendedMessages";
		public static string RegKeyRemoveDivs = "RemoveDivs";
		public static string RegKeyResetIEHeadersAndFooters = "ResetIEHeadersAndFooters";
		public static string RegKeySearchForAlternativeFileLocations = "SearchForAlternativeFileLocations";
		public static string RegKeySelectedAttachmentTreatment = "SelectedAttachmentTreatment";
		public static string RegKeySelectedBookMarkFormat = "SelectedBookmarkFormat";
		public static string RegKeySelectedCSVFilter = "SelectedCSVFilter";
		public static string RegKeySelectedFileNameFormat = "SelectedFileNameFormat";
		public static string RegKeySelectedFileOrganisation = "SelectedFileOrganisation";
		public static string RegKeySelectedHeaderFormat = "SelectedHeaderFormat";
		public static string RegKeySelectedIntroOption = "SelectedIntroOption";
		public static string RegKeySelectedPageSize = "SelectedPageSize";
		public static string RegKeySelectedPrinterName = "SelectedPrinterName";
		public static string RegKeySelectedSplitMethod = "SelectedsplitMethod";
		public static string RegKeySelectedTitleOption = "SelectedTitleOption";
		public static string RegKeyShowCompanyName = "ShowCompanyName";
		public static string RegKeyShowCreditsInFooter = "ShowCreditsInFooter";
		public static string RegKeyShowEmbeddedImages = "ShowEmbeddedImages";
		public static string RegKeyShowHeaderNumber = "ShowHeaderNumber";
		public static string RegKeyShowHeaderWord = "ShowHeaderWord";
		public static string RegKeyShowPageHeader = "ShowPageHeader";
		public static string RegKeyShowPageNumbering = "PageNumbering";
		public static string RegKeyShowPageSetupDialog = "ShowPageSetupDialog";
		public static string RegKeyShowPdfAfterSaving = "ShowPdfAfterSaving";
		public static string RegKeyShowPrintDialog = "ShowPrintDialog";
		public static string RegKeyShowWelcomeForm = "ShowWelcomeForm";
		public static string RegKeyUseEmailSubjectAsTitle = "UseEmailSubjectAsTitle";
		public static string RegKeyUserCompanyName = "UserCompanyName";
		public static string RegKeyUserDefinedIntro = "UserDefinedIntro";
		public static string RegKeyUserDefinedTitle = "UserDefinedTitle";
		public static string RegKeyUsePageBreaks = "UsePageBreaks";
		public static string RegKeyVersion = "Version";
		#endregion
		#region Enums
		/// <summary>
		/// Options are stored as integers, so these explicit numbers, not member order, fix what a
		/// saved value means; a stored 1 reads back as SenderNameDDMMYYYY.
		/// </summary>
		public enum BookMarkOption {
			 DDMMYYYYSenderName = 0,
			 SenderNameDDMMYYYY = 1
		}
		/// <summary>
		/// Numbered implicitly from 0 in declaration order, so None is 0 and
		/// SelectedMessagesWithSelectedAttachments is 3. Since the number is what gets stored,
		/// inserting or reordering members changes the meaning of values already saved.
		/// </summary>
		public enum CSVFilter { None, SelectedMessagesWithAllAttachments, SelectedMessagesWithoutAttachments, SelectedMessagesWithSelectedAttachments }
		/// <summary>
		/// SelectedFileNameFormatOption and SelectedHeaderFormat both use this enum, each stored as
		/// its integer under its own key.
		/// </summary>
		public enum FileNameOption { SortableDateSenderName = 0, StandardShortDateSenderName = 1, SenderNameStandardShortDate = 2, SortableDateSenderNameToName = 3, StandardShortDateSenderNameToName = 4 }
		/// <summary>
		/// Plain text values; nothing in this class maps them to FileNameOption members.
		/// </summary>
		public static string FileNameFormatSenderNameDDMMYYYY = "SenderName DD-MMM-YYYY";
		public static string FileNameFormatDDMMYYYYSenderName = "DD-MMM-YYYY SenderName";
		public static string FileNameFormatYYYYMMDDSenderName = "YYYYY-MM-DD SenderName";
		public static string FileNameFormatDDMMYYYYSenderNameToName = "DD-MMM-YYYY from Name to Name";
		public static string FileNameFormatYYYYMMDDSenderNameToName = "YYYYY-MM-DD from Name to Name";
		/// <summary>
		/// LogOutputOptions logs the per-file name and CSV settings only for
		/// EachSelectedMessageInSeparateFile (value 1).
		/// </summary>
		public enum FileOrganisation { AllSelectedMessageInSingleFile, EachSelectedMessageInSeparateFile }
		public enum IntroOption { Default, UserDefined, None }
		public enum OutputAllowed { Unlimited, Limited, None }
		/// <summary>
		/// The registry methods neither read nor write SelectedOutputType, so it is Preview (value
		/// 0) at the start of each process until something assigns it.
		/// </summary>
		public enum OutputType { Preview, Print, HTML, PDF, Word }
		public enum TitleOption { Default, SubjectOfEmail, UserDefined }
		#endregion
		#region Properties
		/// <summary>
		/// Before ReadFromRegistry runs, these auto-properties hold type defaults: booleans false,
		/// strings null, enums their zero member.
		/// </summary>
		public static bool AddFooter { get; set; }
		public static bool AddHyperlinks { get; set; }
		public static bool AddInFolderColumn { get; set; }
		public static bool CheckForDuplicatesBeforeAddingMessage { get; set; }
		public static string CompanyName { get; set; }
		public static string CoverTableFontSize { get; set; }
		public static bool CreateCSVList { get; set; }
		public static string HeaderWord { get; set; }
		public static bool IncludeAttachmentsInDocument { get; set; }
		public static bool IncludeCoverPageInOutput { get; set; }
		public static bool IncludeMessagesInOutput { get; set; }
		public static bool KeepFormOpen { get; set; }
		public static string OutputFolderPath { get; set; }
		public static bool PrintAttachments { get; set; }
		public static bool ProcessAppendedMessages { get; set; }
		public static bool RemoveDivs { get; set; }
		public static BookMarkOption SelectedBookmarkOption { get; set; }
		public static CSVFilter SelectedCSVFilter { get; set; }
		public static FileNameOption SelectedFileNameFormatOption { get; set; }
		public static FileOrganisation SelectedFileOrganisation { get; set; }
		public static FileNameOption SelectedHeaderFormat { get; set; }
		public static IntroOption SelectedIntroOption { get; set; }
		/// <summary>
		/// SelectedIntroText, SelectedTitleText, UseUserDefinedIntro and UseUserDefinedTitle are
		/// not read or written by the registry methods, so they last only for the process.
		/// </summary>
		public static string SelectedIntroText { get; set; }
		public static OutputType SelectedOutputType { get; set; }
		public static string SelectedPagesize { get; set; }
		public static string SelectedPrinterName { get; set; }
		/// <summary>
		/// Of this enum, only ByText and ByDividingLine are named here: the session default and the
		/// value ProcessDefaultsHaveBeenChanged counts as a change.
		/// </summary>
		public static HTMLMessageSplitter.SplitMethod SelectedSplitMethod { get; set; }
		public static TitleOption SelectedTitleOption { get; set; }
		public static string SelectedTitleText { get; set; }
		/// <summary>
		/// Read and written through RegKeyOuputAllowedByLicence as an integer.
		/// </summary>
		public static OutputAllowed SetOutputAllowedByLicenceAndOutputType { get; set; }
		public static bool ShowCompanyName { get; set; }
		public static bool ShowCreditsInFooter { get; set; }
		public static bool ShowEmbeddedImages { get; set; }
		public static bool ShowHeaderNumber { get; set; }
		public static bool ShowHeaderWord { get; set; }
		public static bool ShowPageHeaderForEachPage { get; set; }
		public static bool ShowPageNumbering { get; set; }
		public static bool ShowPageSetupDialog { get; set; }
		public static bool ShowPrintDialog { get; set; }
		public static bool ShowWelcomeForm { get; set; }
		public static bool UseEmailSubjectAsTitle { get; set; }
		public static string UserDefinedIntro { get; set; }
		public static bool UseUserDefinedIntro { get; set; }
		public static string UserDefinedTitle { get; set; }
		public static bool UseUserDefinedTitle { get; set; }
		public static bool UsePagebreaks { get; set; }
		#endregion
		/// <summary>
		/// Logs the four options that the session defaults and the change check deal with, then a
		/// blank line. It does not call WriteToFile.
		/// </summary>
		public static void LogLoadingProcessOptions() {
			Log.List("   === Options for Loading Process ===");
			Log.List("ShowWelcomeForm: " + ShowWelcomeForm.ToString());
			Log.List("CheckForDuplicatesBeforeAddingMessage: " + CheckForDuplicatesBeforeAddingMessage.ToString());
			Log.List("ProcessAppendedMessages: " + ProcessAppendedMessages.ToString());
			Log.List("SelectedSplitMethod: " + SelectedSplitMethod.ToString());
			Log.List("               ======     ");
			Log.BlankLine();
		}
		/// <summary>
		/// The header goes through Log.List but the value through Log.Record. No blank line or file
		/// write follows.
		/// </summary>
		public static void LogSearchOptions() {
			Log.List("    Search Options");
			Log.Record("AddInFolderColumn: " + AddInFolderColumn.ToString());
		}
		/// <summary>
		/// Logs nothing when IncludeCoverPageInOutput is false. Otherwise it lists the title and
		/// intro settings, both the selected and the user-defined ones.
		/// </summary>
		public static void LogCoverPageOptions() {
			if (IncludeCoverPageInOutput) {
				Log.List("  === Cover Page Options ===    ");
				Log.List("IncludeCoverPageInOutput: " + IncludeCoverPageInOutput.ToString());
				Log.List("ShowCompanyName: " + ShowCompanyName.ToString());
				Log.List("CompanyName: " + CompanyName);
				Log.List("SelectedTitleOption: " + SelectedTitleOption.ToString());
				Log.List("UseEmailSubjectAsTitle: " + UseEmailSubjectAsTitle.ToString());
				Log.List("SelectedTitleText: " + SelectedTitleText);
				Log.List("SelectedIntroOption: " + SelectedIntroOption.ToString());
				Log.List("SelectedIntroText: " + SelectedIntroText);
				Log.List("SelectedPagesize: " + SelectedPagesize);
				Log.List("CoverTableFontSize: " + CoverTableFontSize);
				Log.List("UserDefinedIntro: " + UserDefinedIntro);
				Log.List("UserDefinedTitle: " + UserDefinedTitle);
				Log.List("UseUserDefinedTitle " + UseUserDefinedTitle.ToString());
				Log.List("            ======      ");
			}
		}
		/// <summary>
		/// The cover page section comes first, then an optional Preview section, the general
		/// section, and either print settings or file settings. IncludeCoverPageInOutput can
		/// therefore appear up to three times in one dump.
		/// </summary>
		public static void LogOutputOptions() {
			LogCoverPageOptions();
			// The Preview section repeats two flags that the general section logs again just
			// below.
			if (SelectedOutputType == OutputType.Preview) {
				Log.List("     === Preview Options ===    ");
				Log.List("IncludeCoverPageInOutput: " + IncludeCoverPageInOutput.ToString());
				Log.List("IncludeMessagesInOutput: " + IncludeMessagesInOutput.ToString());
			}
			Log.List("     === General Options ===    ");
			Log.List("SelectedOutputType: " + SelectedOutputType.ToString());
			Log.List("IncludeCoverPageInOutput: " + IncludeCoverPageInOutput.ToString());
			Log.List("IncludeMessagesInOutput: " + IncludeMessagesInOutput.ToString());
			Log.List("UsePagebreaks: " + UsePagebreaks.ToString());
			Log.List("RemoveDivs: " + RemoveDivs.ToString());
			Log.List("ShowHeaderForEachMessage: " + ShowPageHeaderForEachPage.ToString());
			Log.List("ShowPageNumbering: " + ShowPageNumbering.ToString());
			Log.List("ShowEmbeddedImages: " + ShowEmbeddedImages.ToString());
			Log.List("AddHyperLinks: " + AddHyperlinks.ToString());
			// Only Print gets the printer section. Every other output type, Preview included,
			// falls to the file output branch.
			if (SelectedOutputType == OutputType.Print) {
				Log.List("     Print Options     ");
				Log.List("SelectedPrinterName: " + SelectedPrinterName);
				Log.List("PrintAttachments: " + PrintAttachments.ToString());
				Log.List("ShowPageSetupDialog: " + ShowPageSetupDialog.ToString());
				Log.List("ShowPrintDialog: " + ShowPrintDialog.ToString());
			}
			else {
				// Preview, HTML, PDF and Word output all log these file settings, including the
				// output folder and the footer flags.
				Log.List("    File Output Options");
				Log.List("SelectedBookmarkOption: " + SelectedBookmarkOption.ToString());
				Log.List("SelectedFileOrganisation: " + SelectedFileOrganisation.ToString());
				Log.List("IncludeAttachmentsInDocument: " + IncludeAttachmentsInDocument.ToString());
				// File name format and CSV settings are listed only when each message goes to a
				// separate file; for a single combined file they are left out.
				if (SelectedFileOrganisation == FileOrganisation.EachSelectedMessageInSeparateFile) {
					Log.List("SelectedFileNameFormatOption: " + SelectedFileNameFormatOption.ToString());
					Log.List("CreateCSVList: " + CreateCSVList.ToString());
					Log.List("SelectedCSVFilter: " + SelectedCSVFilter.ToString());
				}
				Log.List("KeepFormOpen: " + KeepFormOpen.ToString());
				Log.List("SetOutputAllowedByLicenceAndOutputType: " + SetOutputAllowedByLicenceAndOutputType.ToString());
				Log.List("OutputFolderPath: " + OutputFolderPath);
				Log.List("AddFooter: " + AddFooter.ToString());
				Log.List("ShowCreditsInFooter: " + ShowCreditsInFooter.ToString());
			}
			Log.List("         ======       ");
			Log.BlankLine();
			// Of these methods, only this one ends with WriteToFile. Entries added by the other
			// Log methods, after the last WriteToFile call, are written out by this call.
			Log.WriteToFile();
		}
		// If datastore does not pick up user preferences, then defaults are True.
		#region ProcessOptions
		public static void SetProcessOptionsToDefaultFirstTimePerSession() {
			// After the first call sets the flag, later calls change nothing for the rest of the
			// process. If the first call comes after ReadFromRegistry, it overwrites the loaded
			// values of these three options.
			if (!defaultsHaveBeenReset) {
				ProcessAppendedMessages = true;
				CheckForDuplicatesBeforeAddingMessage = true;
				SelectedSplitMethod = HTMLMessageSplitter.SplitMethod.ByText;
				defaultsHaveBeenReset = true;
			}
		}
		/// <summary>
		/// Returns true as soon as one of four options is off its default: ProcessAppendedMessages
		/// false, CheckForDuplicatesBeforeAddingMessage false, SelectedSplitMethod equal to
		/// ByDividingLine, or ShowEmbeddedImages false. Example: with both flags true, split method
		/// ByText and images shown, every test fails and the result is false.
		/// </summary>
		public static bool ProcessDefaultsHaveBeenChanged() {
			if (ProcessAppendedMessages == false) {
				return true;
			}
			else if (CheckForDuplicatesBeforeAddingMessage == false) {
				return true;
			}
			else if (SelectedSplitMethod == HTMLMessageSplitter.SplitMethod.ByDividingLine) {
				return true;
			}
			else if (ShowEmbeddedImages == false) {
				return true;
			}
			else return false;
		}
		/// <summary>
		/// Static, so it lives for the whole process. No shown code clears it, so the defaults are
		/// applied at most once.
		/// </summary>
		private static bool defaultsHaveBeenReset = false;
		#endregion
		#region Registry
		/// <summary>
		/// Assigns every stored property from its key, in alphabetical order by property. The order
		/// does not matter, since each value is looked up by name, except for the printer fallback,
		/// which must follow the printer read.
		/// </summary>
		public static void ReadFromRegistry() {
			AddFooter = RegManager.BooleanFromRegValue(RegKeyAddFooter);
			AddHyperlinks = RegManager.BooleanFromRegValue(RegKeyAddHyperLinks);
			AddInFolderColumn = RegManager.BooleanFromRegValue(RegKeyAddInFolderColumn);
			CheckForDuplicatesBeforeAddingMessage = RegManager.BooleanFromRegValue(RegKeyCheckForDuplicatesBeforeAddingMessage);
			CompanyName = RegManager.Read(RegKeyCompanyName);
			CoverTableFontSize = RegManager.Read(RegKeyCoverTableFontSize);
			CreateCSVList = RegManager.BooleanFromRegValue(RegKeyCreateCSVList);
			HeaderWord = RegManager.Read(RegKeyHeaderWord);
			IncludeAttachmentsInDocument = RegManager.BooleanFromRegValue(RegKeyIncludeAttachmentsInOutputDocument);
			IncludeCoverPageInOutput = RegManager.BooleanFromRegValue(RegKeyIncludeCoverPageInOutput);
			IncludeMessagesInOutput = RegManager.BooleanFromRegValue(RegKeyIncludeMessagesInOutput);
			KeepFormOpen = RegManager.BooleanFromRegValue(RegKeyKeepFormOpen);
			// The cast does not check the range. A stored integer with no matching member gives an
			// enum value with no name, and ToString shows it as the bare number in the logs.
			SetOutputAllowedByLicenceAndOutputType = (OutputAllowed)RegManager.IntFromRegValue(RegKeyOuputAllowedByLicence);
			OutputFolderPath = RegManager.Read(RegKeyOutputFolderPath);
			PrintAttachments = RegManager.BooleanFromRegValue(RegKeyPrintAttachments);
			ProcessAppendedMessages = RegManager.BooleanFromRegValue(RegKeyProcessAppendedMessages);
			RemoveDivs = RegManager.BooleanFromRegValue(RegKeyRemoveDivs);
			SelectedBookmarkOption = (BookMarkOption)RegManager.IntFromRegValue(RegKeySelectedBookMarkFormat);
			SelectedCSVFilter = (CSVFilter)RegManager.IntFromRegValue(RegKeySelectedCSVFilter);
			SelectedFileOrganisation = (FileOrganisation)RegManager.IntFromRegValue(RegKeySelectedFileOrganisation);
			SelectedFileNameFormatOption = (FileNameOption)RegManager.IntFromRegValue(RegKeySelectedFileNameFormat);
			SelectedHeaderFormat = (FileNameOption)RegManager.IntFromRegValue(RegKeySelectedHeaderFormat);
			SelectedIntroOption = (IntroOption)RegManager.IntFromRegValue(RegKeySelectedIntroOption);
			SelectedPagesize = RegManager.Read(RegKeySelectedPageSize);
			SelectedPrinterName = RegManager.Read(RegKeySelectedPrinterName);
			// An empty or missing saved printer name is replaced with the current Windows default
			// printer.
			if (string.IsNullOrEmpty(SelectedPrinterName)) {
				SelectedPrinterName = Printer.CurrentWindowsDefaultPrinterName;
			}
			// As with the other enum casts, the stored integer is used unchecked; a missing value
			// gives whatever RegManager.IntFromRegValue returns for it.
			SelectedSplitMethod = (HTMLMessageSplitter.SplitMethod)RegManager.IntFromRegValue(RegKeySelectedSplitMethod);
			SelectedTitleOption = (TitleOption)RegManager.IntFromRegValue(RegKeySelectedTitleOption);
			ShowCompanyName = RegManager.BooleanFromRegValue(RegKeyShowCompanyName);
			ShowCreditsInFooter = RegManager.BooleanFromRegValue(RegKeyShowCreditsInFooter);
			ShowEmbeddedImages = RegManager.BooleanFromRegValue(RegKeyShowEmbeddedImages);
			ShowHeaderNumber = RegManager.BooleanFromRegValue(RegKeyShowHeaderNumber);
			ShowHeaderWord = RegManager.BooleanFromRegValue(RegKeyShowHeaderWord);
			ShowPageHeaderForEachPage = RegManager.BooleanFromRegValue(RegKeyShowPageHeader);
			ShowPageNumbering = RegManager.BooleanFromRegValue(RegKeyShowPageNumbering);
			ShowPageSetupDialog = RegManager.BooleanFromRegValue(RegKeyShowPageSetupDialog);
			ShowPrintDialog = RegManager.BooleanFromRegValue(RegKeyShowPrintDialog);
			ShowWelcomeForm = RegManager.BooleanFromRegValue(RegKeyShowWelcomeForm);
			UseEmailSubjectAsTitle = RegManager.BooleanFromRegValue(RegKeyUseEmailSubjectAsTitle);
			UserDefinedIntro = RegManager.Read(RegKeyUserDefinedIntro);
			UserDefinedTitle = RegManager.Read(RegKeyUserDefinedTitle);
			UsePagebreaks = RegManager.BooleanFromRegValue(RegKeyUsePageBreaks);
		}
		/// <summary>
		/// Writes the same set of options that ReadFromRegistry loads, so a write followed by a
		/// read round-trips them. Booleans go out as their ToString text and enums as their integer
		/// text, matching the Boolean and Int readers used on load.
		/// </summary>
		public static void WriteToRegistry() {
			RegManager.Write(RegKeyAddFooter, AddFooter.ToString());
			RegManager.Write(RegKeyAddHyperLinks, AddHyperlinks.ToString());
			RegManager.Write(RegKeyAddInFolderColumn, AddInFolderColumn.ToString());
			RegManager.Write(RegKeyCheckForDuplicatesBeforeAddingMessage, CheckForDuplicatesBeforeAddingMessage.ToString());
			RegManager.Write(RegKeyCompanyName, CompanyName);
			RegManager.Write(RegKeyCoverTableFontSize, CoverTableFontSize);
			RegManager.Write(RegKeyCreateCSVList, CreateCSVList.ToString());
			RegManager.Write(RegKeyHeaderWord, HeaderWord);
			RegManager.Write(RegKeyIncludeAttachmentsInOutputDocument, IncludeAttachmentsInDocument.ToString());
			RegManager.Write(RegKeyKeepFormOpen, KeepFormOpen.ToString());
			// The enum is cast to int before ToString, so the number is stored rather than the
			// member name, which is what the integer cast on read expects.
			RegManager.Write(RegKeyOuputAllowedByLicence, ((int)SetOutputAllowedByLicenceAndOutputType).ToString());
			RegManager.Write(RegKeyOutputFolderPath, OutputFolderPath);
			RegManager.Write(RegKeyPrintAttachments, PrintAttachments.ToString());
			RegManager.Write(RegKeyProcessAppendedMessages, ProcessAppendedMessages.ToString());
			RegManager.Write(RegKeyRemoveDivs, RemoveDivs.ToString());
			// The write order differs from the read order, but each value goes to its own key, so
			// order has no effect.
			RegManager.Write(RegKeyIncludeCoverPageInOutput, IncludeCoverPageInOutput.ToString());
			RegManager.Write(RegKeyIncludeMessagesInOutput, IncludeMessagesInOutput.ToString());
			RegManager.Write(RegKeySelectedBookMarkFormat, ((int)SelectedBookmarkOption).ToString());
			RegManager.Write(RegKeySelectedCSVFilter, ((int)SelectedCSVFilter).ToString());
			RegManager.Write(RegKeySelectedFileNameFormat, ((int)SelectedFileNameFormatOption).ToString());
			RegManager.Write(RegKeySelectedFileOrganisation, ((int)SelectedFileOrganisation).ToString());
			RegManager.Write(RegKeySelectedHeaderFormat, ((int)SelectedHeaderFormat).ToString());
			RegManager.Write(RegKeySelectedIntroOption, ((int)SelectedIntroOption).ToString());
			RegManager.Write(RegKeySelectedPageSize, SelectedPagesize);
			// If the default printer fallback was applied on load, this write saves that printer's
			// name. Later sessions then keep it even if the Windows default changes.
			RegManager.Write(RegKeySelectedPrinterName, SelectedPrinterName);
			RegManager.Write(RegKeySelectedSplitMethod, ((int)SelectedSplitMethod).ToString());
			RegManager.Write(RegKeySelectedTitleOption, ((int)SelectedTitleOption).ToString());
			RegManager.Write(RegKeyShowCompanyName, ShowCompanyName.ToString());
			RegManager.Write(RegKeyShowCreditsInFooter, ShowCreditsInFooter.ToString());
			RegManager.Write(RegKeyShowEmbeddedImages, ShowEmbeddedImages.ToString());
			RegManager.Write(RegKeyShowHeaderNumber, ShowHeaderNumber.ToString());
			RegManager.Write(RegKeyShowHeaderWord, ShowHeaderWord.ToString());
			RegManager.Write(RegKeyShowPageSetupDialog, ShowPageSetupDialog.ToString());
			RegManager.Write(RegKeyShowPageHeader, ShowPageHeaderForEachPage.ToString());
			RegManager.Write(RegKeyShowPageNumbering, ShowPageNumbering.ToString());
			RegManager.Write(RegKeyShowPrintDialog, ShowPrintDialog.ToString());
			RegManager.Write(RegKeyShowWelcomeForm, ShowWelcomeForm.ToString());
			RegManager.Write(RegKeyUseEmailSubjectAsTitle, UseEmailSubjectAsTitle.ToString());
			RegManager.Write(RegKeyUserDefinedIntro, UserDefinedIntro);
			RegManager.Write(RegKeyUserDefinedTitle, UserDefinedTitle);
			RegManager.Write(RegKeyUsePageBreaks, UsePagebreaks.ToString());
		}
		#endregion
		/// <summary>
		/// Follows the same key-string convention as the region above but sits outside it.
		/// ReadFromRegistry and WriteToRegistry do not refer to it.
		/// </summary>
		public static string RegKeyAddUTFCodingToHead = "AddUTFCodingToHead";
	}
}
