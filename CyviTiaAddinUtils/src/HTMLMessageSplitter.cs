using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;


namespace CyviTia.AddinUtils
{
    static public class HTMLMessageSplitter
    {

        #region Enums and variables


        public  enum SplitMethod
        {
            ByText = 0,
            ByDividingLine = 1,
        }

        public static bool savingTestData = false;

        private static bool blnMessageStartFound = false;
        private static string[] elements;

        public static string htmlHTML = string.Empty;
        static string htmlHead = string.Empty;
        static string htmlStyleBetweenHeadAndBody = string.Empty;
        static string htmlBodyOpeningTag = string.Empty;
        static string htmlBodyWithoutEnclosingTags = string.Empty;
        static string htmlBodyClosingTag = string.Empty;
        static string htmlHTMLClosingTag = string.Empty;
        public static List<int> MessageStarts = null;
        static List<string> subMessagesHTML = null;
        static string testDataPath = @"C:\Users\DevUser\source\repos\BaseAddin\TestData";
        static private SplitMethod selectedSplitMethod;
        #endregion


        static public string TestDataPath
        {
            get
            {
                return testDataPath;
            }
            set
            {
                testDataPath = value;
            }
        }



        #region internal properties

        internal static SplitMethod SelectedSplitMethod
        {
            get
            {
                return selectedSplitMethod;
            }
            set
            {
                selectedSplitMethod = value;
            }
        }

        #endregion internal properties



        public static List<string> MessageBodies(string htmlMessage, SplitMethod splitMethodPassedIn)
        {
            ClearVariables();
            selectedSplitMethod = splitMethodPassedIn;
            AssembleHTMLBlocksAsStrings(htmlMessage, false);
            BuildListOfHtmlMessages(true, false);
            return subMessagesHTML;
        }



        #region Methods for everything needed around the body
        public static string HtmlEverythingNeededBeforeBody
        {
            get
            {
                if (string.IsNullOrEmpty(htmlHTML))
                {
                    htmlHTML = "<HTML xmlns:v=\"urn: schemas - microsoft - com:vml\" xmlns:o=\"urn: schemas - microsoft - com:office: office\" xmlns:w=\"urn: schemas - microsoft - com:office: word\" xmlns:m=\"http://schemas.microsoft.com/office/2004/12/omml\" xmlns=\"http://www.w3.org/TR/REC-html40\">";
                }

                if (string.IsNullOrEmpty(htmlHead))
                {
                    htmlHead = "<HEAD><meta charset='UTF-8' /></HEAD>";
                }

                if (string.IsNullOrEmpty(htmlBodyOpeningTag))
                {
                    htmlBodyOpeningTag = @"<BODY link = ""blue"" vlink = ""purple"" >";
                }

                if (string.IsNullOrEmpty(htmlStyleBetweenHeadAndBody))
                {
                    htmlStyleBetweenHeadAndBody = @"<style>p {  font-size: 1em; }</style>";
                    Log.Record("Font-style: " + htmlStyleBetweenHeadAndBody);
                }
                
                return htmlHTML + htmlHead + htmlStyleBetweenHeadAndBody + htmlBodyOpeningTag;
            }
        }

        public static string HtmlEverythingNeededAfterBody
        {
            get
            {
                if (string.IsNullOrEmpty(htmlBodyClosingTag))
                {
                    htmlBodyClosingTag = @"</BODY>";
                }

                if (string.IsNullOrEmpty(htmlHTMLClosingTag))
                {
                    htmlHTMLClosingTag = "</HTML>";
                }

                return htmlBodyClosingTag + htmlHTMLClosingTag;
            }
        }
        #endregion Methods for everything needed around the body



        static void ClearVariables()
        {
            blnMessageStartFound = false;
            if (elements != null) Array.Clear(elements, 0, elements.Length);
            htmlHTML = string.Empty;
            htmlHead = string.Empty;
            htmlStyleBetweenHeadAndBody = string.Empty;
            htmlBodyOpeningTag = string.Empty;
            htmlBodyWithoutEnclosingTags = string.Empty;

            htmlBodyClosingTag = string.Empty;
            htmlHTMLClosingTag = string.Empty;
            subMessagesHTML = new List<string>();
        }




        public static void AssembleHTMLBlocksAsStrings(string htmlBody, bool testing)
        {


            if (htmlBody.Contains("<"))
            {
                htmlBody = htmlBody.Substring(htmlBody.IndexOf("<"));
            }

            #region sets variables to true as needed
            string tempHtmlBody = htmlBody.ToLower();
            bool blnShowHtml = tempHtmlBody.Contains("<html");
            bool blnShowHead = tempHtmlBody.Contains("<head");
            bool blnShowBody = tempHtmlBody.Contains("<body");

            bool blnShowHtmlStart = false;
            bool blnShowHeadSection = false;
            bool blnShowHeadStyle = false;
            bool blnShowBodyWithoutEnclosingTags = false;

            if (!blnShowHtml && !blnShowHead && !blnShowBody) blnShowBodyWithoutEnclosingTags = true;
            #endregion sets variables to true as needed

            elements = htmlBody.Split('>');
            for (int i = 0; i < elements.Count(); i++)
            {
                if (!blnShowHeadSection)
                {
                    elements[i] = elements[i].RemoveNewLineCharacters();
                }
              
                if (elements[i].ToLower().Contains("<html")) blnShowHtmlStart = true;
                if (blnShowHtmlStart)
                {
                    htmlHTML = elements[i] + ">";
                    blnShowHtmlStart = false;
                }

                if (elements[i].ToLower().Contains("<head")) blnShowHeadSection = true;
                if (blnShowHeadSection) htmlHead += elements[i] + ">";
                if (elements[i].ToLower().Contains("/head")) blnShowHeadSection = false;

                if (blnShowHeadStyle && !blnShowBodyWithoutEnclosingTags)
                {
                    htmlStyleBetweenHeadAndBody += elements[i] + ">";
                }



                if (elements[i].ToLower().Contains("<body"))
                {
                    htmlBodyOpeningTag = elements[i] + ">";
                }

                
                if (i>0)
                {
                    if (elements[i-1].ToLower().Contains("<body")) blnShowBodyWithoutEnclosingTags = true;
                }
               
                if (elements[i].ToLower().Contains("/body")) blnShowBodyWithoutEnclosingTags = false;
                if (blnShowBodyWithoutEnclosingTags) htmlBodyWithoutEnclosingTags += elements[i] + ">";

                

                if (elements[i].ToLower().Contains("/body")) htmlBodyClosingTag = elements[i] + ">";
                if (elements[i].ToLower().Contains("/html")) htmlHTMLClosingTag = elements[i] + ">";
            }
            htmlHead = CheckHtmlHeadForUTF(testing);
        }




        /// <param name="testing">boolean which is whether we are doing MSTests.</param>
        /// <param name="AddFormatting">boolean which is whether we'll add in background formatiing for MSTest.</param>

        public static void BuildListOfHtmlMessages(bool AddFormatting, bool testing)
        {
            MessageStarts = new List<int> { 0 };

            string html = HTMLCleaner.CleanHTML(htmlBodyWithoutEnclosingTags);
            string[] elements = html.Split('>');
                                                                                                                      

            if (SelectedCorrespondence.CancelProcess) return;

            FindStartPointsOfEachNewMessage(MessageStarts, elements);

            int StartTag = 0;
            int EndTag = 0;

            subMessagesHTML = new List<string>();

            // If we have to process multiple messages,build up subMessagesHTML.
            if (PfTOptions.ProcessAppendedMessages)
            {

                for (int i = 0; i <= MessageStarts.Count - 1; i++)
                {
                    StartTag = MessageStarts[i];  
                    if (i == MessageStarts.Count-1)
                    {
                        EndTag = elements.Length-1;
                    }
                    else
                    {
                        EndTag = MessageStarts[i + 1] - 1;
                    }
                    AddMessageToSubMessages(StartTag, EndTag, ref elements, AddFormatting);
                    StartTag = MessageStarts[i];
                }
            }
            else
            {
                StartTag = MessageStarts[0];
                EndTag = elements.Length-1;
                AddMessageToSubMessages(StartTag, EndTag, ref elements, AddFormatting);
            }
        }

        private static string CheckHtmlHeadForUTF(bool testing)
        {
            try
            {
                if (!string.IsNullOrEmpty(htmlHead))
                {
                    htmlHead = htmlHead.WithNewLineReturnRemoved();
                    if (!htmlHead.ToLower().Contains("utf-8"))
                    {
                        htmlHead = "<HEAD><meta charset='UTF-8' />" + htmlHead.Substring(6);
                    }
                }
            }
            catch (Exception ex)
            {
                if (!testing) Log.Error(ex, "htmlHead: " + htmlHead);
            }
            return htmlHead;
        }


        public static void FindStartPointsOfEachNewMessage(List<int> MessageStarts, string[] Elements)
        {
            int intMessageStart = 0;
            int iExcludeLinesAfterStartFound = 0;
            try
            {
                for (int e = 0; e <= Elements.Length - 1; e++)
                {
                    if (iExcludeLinesAfterStartFound == 0)
                    {
                        blnMessageStartFound = false;
                        switch (selectedSplitMethod)
                        {
                            case SplitMethod.ByText:
                                if (MessageUtils.LineContainsFromOrEquivalent(Elements[e]))
                                {
                                    LookBackOverPreviousLinesForMessageStart(MessageStarts, Elements, ref intMessageStart, e);
                                }

                                if (MessageUtils.LineContainsItemInList(Elements[e], MessageUtils.endingForOnDateSenderWroteLine))
                                {
                                    CheckForOnDateTimeSenderWrote(MessageStarts, Elements, intMessageStart, e);
                                }
                                break;
                            case SplitMethod.ByDividingLine:
                                if (Elements[e].Contains(@"border:none;border-top:solid #E1E1E1"))
                                {
                                    LookBackOverPreviousLinesForMessageStart(MessageStarts, Elements, ref intMessageStart, e);
                                }
                                break;
                            default:
                                break;
                        }
                    }

                    if (iExcludeLinesAfterStartFound > 0)
                    {
                        iExcludeLinesAfterStartFound--;
                    }
                }
                if (savingTestData)
                {
                    File.WriteAllText(testDataPath + ".txt", Utils.IntListAsString(MessageStarts));
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex);
            }
        }


        private static void CheckForOnDateTimeSenderWrote(List<int> MessageStarts, string[] Elements, int intMessageStart, int e)
        {
            if (Elements[e].Contains("On ") || Elements[e].StartsWith("Le ") || Elements[e].StartsWith("El "))
            {
                LookBackOverPreviousLinesForMessageStart(MessageStarts, Elements, ref intMessageStart, e);
            }
            else
            {
                int intRefOnMinimum = 0;
                if (e < 21)
                {
                    intRefOnMinimum = 0;
                }
                else
                {
                    intRefOnMinimum = e - 20;
                }
                // Works backwards from point where 'ends with wrote' line has been found, looking for 'On SomeDate' line.   Usually found straight away, but does need to be done.
                for (int f = e - 1; !(f < intRefOnMinimum);  f+=-1) 
                {
                    if (Elements[f].Contains("On "))
                    {
                        try
                        {
                            LookBackOverPreviousLinesForMessageStart(MessageStarts, Elements, ref intMessageStart, f);// Does the message start above the 'On date' line.
                        }
                        catch (Exception ex)
                        {
                            ErrorHandler.Handle(ex, "", "e=" + e);
                        }
                        break;
                    }
                }

                // If message start not found, maybe the ending wrote line did not contain 'Wrote' because it has been broken up by ml elements.
                if (!blnMessageStartFound)
                {
                    for (int f = e - 1; !(f < e - 6); f+=-1)
                    {
                        if (!blnMessageStartFound) LookBackOverPreviousLinesForMessageStart(MessageStarts, Elements, ref intMessageStart, e); 
                    }
                }
            }
        }


        /// <summary>
        ///  Looks back over lines in an HTML email body to find the start point for a sub-messge.
        ///  Checks up to ten lines above the point where a possible start found. 
        ///  Checks for a few heading / tags which give point where start of message should begin, and adds that to the Message Start arraylist.
        ///  If none of those are found, adds the value of 'e' (which is current point in email body) as the start point for this sub-message.
        /// </summary>
        /// <param name="MessageStarts">The class variable for where the start point is stored for each messasge in an email.</param>
        /// <param name="Elements">An array  which contains the whole email body as elements.</param>
        /// <param name="intMessageStart">Stores the start point for the message just about to be added to sub-messages.</param>
        /// <param name="e"> The value of the element where the start of a possible new message start is to be found. So we work backwards in first line from here, looking for where messages start.</param>
        private static void LookBackOverPreviousLinesForMessageStart(List<int> MessageStarts, string[] Elements, ref int intMessageStart, int e)
        {
            try
            {
                for (int k = e - 1; !(k < e - 10); k += -1)
                {
                    if (k < 0)
                    {
                        break;
                    }

                    if (Elements[k].Contains("gmail_quote"))
                    {
                        intMessageStart = k;
                        MessageStarts.Add(intMessageStart);
                        blnMessageStartFound = true;
                        break;
                    }

                    if (Elements[k].Trim().StartsWith("<BLOCKQUOTE"))
                    {
                        intMessageStart = k;
                        MessageStarts.Add(intMessageStart);
                        blnMessageStartFound = true;
                        break;
                    }

                    if (Elements[k].Trim().StartsWith("</") | Elements[k].Trim().ToUpper().StartsWith("<BR") | Elements[k].Trim().ToUpper().StartsWith("<HR"))
                    {
                        intMessageStart = k + 1;
                        if (!MessageStarts.Contains(intMessageStart))
                        {
                            MessageStarts.Add(intMessageStart);
                            blnMessageStartFound = true;
                        }

                        break;
                    }                                 
                }

                if (!blnMessageStartFound)
                {
                    MessageStarts.Add(e);
                    blnMessageStartFound = true;
                }
            }

            catch (Exception ex)
            {
                ErrorHandler.Handle(ex, "", "e:" + e.ToString() + "     MessageStarts.Count:" + MessageStarts.Count.ToString() + "      Elements.Length:" + Elements.Length.ToString() + "      IntMessageStart:" + intMessageStart);
            }
        }



        private static void AddMessageToSubMessages(int FirstElement, int LastElement, ref string[] Elements, bool AddFormatting)
        {
            StringBuilder MessageBuilder = new StringBuilder();
            string strMessageBuilder;
            for (int i = FirstElement; i <= LastElement; i++)
            {
                try
                {
                    AddElementToMessageBuilder(Elements, MessageBuilder, i);
                }
                catch (Exception ex)
                {
                    ErrorHandler.Handle(ex);
                }
            }
            strMessageBuilder = MessageBuilder.ToString();

            strMessageBuilder = HTMLCleaner.CleanHTML(strMessageBuilder);

            subMessagesHTML.Add(strMessageBuilder);                
        }



        #region AddElementToMessageBuilder
        /// <summary>
        /// Removes some unnecessary or space-occupying lines, and then adds the element to the message builder as needed.
        /// The lines to not be displayed breakup an embedded image tag within an HTML element into multiple elements, so they are wrecking the email rendering.
        /// </summary>
        /// <param name="Elements">An array containing elements of an HTMl email body.</param>
        /// <param name="MessageBuilder">The StringBuilder which this element will be added to.</param>
        /// <param name="e">Position of the element to be added.</param>
        #endregion AddElementToMessageBuilder
        private static void AddElementToMessageBuilder(string[] Elements, StringBuilder MessageBuilder, int e)
        {
            if (string.IsNullOrEmpty(Elements[e]))
            {
                MessageBuilder.Append(Elements[e]);
                return;
            }


            try
            {
                if (
                Elements[e].Contains("--- Original") ||      // These lines, which might be user-inserted, are apparently wrecking other elements when they occur.
                Elements[e].Contains("---Original") ||
                Elements[e].ToUpper().Contains("<BLOCKQUOTE") ||
                Elements[e].ToLower() == "<!--[if !supportlists]--" ||
                Elements[e].ToLower() == "<!--[endif]--"
                )

                {
                    return;
                }

                if (Elements[e].Contains(" src="))
                {
                    if (PfTOptions.ShowEmbeddedImages)
                    {
                        Elements[e] = ReconfiguredLinkToEmbeddedImage(Elements[e]);
                    }
                    else
                    {
                        Elements[e] = string.Empty;
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex);
            }
            MessageBuilder.Append(Elements[e] + ">");
        }

        private static string ReconfiguredLinkToEmbeddedImage(string element)
        {
            string fileName = GetFileNameFromElement(element.Trim());
            if (!string.IsNullOrEmpty(fileName))
            {
                return LinkToSavedImage(element, fileName);
            }
            else
            {
                return element;
            }
        }

        private static string GetFileNameFromElement(string element)
        {
            string fileName = string.Empty;
            if (element.ToLower().Contains("http"))
            {
                fileName = GetFilenameAndDownloadRemoteImageFile(element);    // Obtains image from remote URL.
                if (File.Exists(fileName)) 
                {
                    return fileName;
                }
            }


            string tempFileName = string.Empty;

            string[] possibleAttributeTags = { "src=", "alt=", "id=" };
            foreach (string possibleAttributeTag in possibleAttributeTags)
            {
                tempFileName = GetFileNameFromAttribute(element, possibleAttributeTag);
                if (!string.IsNullOrEmpty(tempFileName))   
                {
                    return tempFileName;
                }
            }

            return string.Empty;
        }


        /// <summary>
        /// Checks whether a file of the given name exists in the folder where the message's files were saved.
        /// </summary>
        private static bool FileExistsInTempFolder(string fileName)
        {
            string path = string.Empty;

            path = Mail.FilesFolderPath() + "\\" + fileName;
            if (File.Exists(path))
            {
                return true;
            }
            else return false;
        }

        private static string GetFileNameFromAttribute(string element, string attributeName)
        {
            if (element.Contains(attributeName))
            {
                var attribute = element.Substring(element.IndexOf(attributeName));
                var filenameInQuotes = StringExtensions.TextWithinFirstSetOfQuotes(attribute);

                if (filenameInQuotes.Contains("cid"))
                {
                    string contentID = filenameInQuotes.Substring(4);
                    filenameInQuotes = SelectedCorrespondence.AttachmentFileNameFromCID(contentID);
                }

                if (filenameInQuotes.ContainsImageFileExtension())
                {
                    filenameInQuotes = filenameInQuotes.Substring(0, filenameInQuotes.IndexOfEndOfImageFileName());
                }
                if (FileExistsInTempFolder(filenameInQuotes))
                {                                   
                    return filenameInQuotes;
                }
                else return string.Empty;
            }
            else return string.Empty;
        }


        private static string GetFileNameFromElementAndDownloadIfNecessary(string element)
        {
            string fileName = string.Empty;
            if (element.ToLower().Contains("http"))
            {
                fileName = GetFilenameAndDownloadRemoteImageFile(element);
            }


            if (string.IsNullOrEmpty(fileName))
            {
                fileName = ImageNameWithinAlt(element);   // In mails with simple signature containing <IMG alt="name.png" src="something.png", we need to pick up the image name within the alt, not the source.
            }


            if (string.IsNullOrEmpty(fileName))
            {
                if (element.Contains("cid:") || element.Contains("cid="))
                {
                    fileName = GetFilenameContainedInElement(element);
                    if (!fileName.Contains("."))
                    {
                        fileName = FromFileNameWithNoTypeExtension(fileName);
                    }

                    if (string.IsNullOrEmpty(fileName))
                    {
                        fileName = GetFileNameByMatchingCIDToSavedAttachments(element);
                    }
                }
            }

            if (string.IsNullOrEmpty(fileName))
            {
                var fileNameInQuotes = StringExtensions.TextWithinFirstSetOfQuotes(element);
                if (fileNameInQuotes.Contains("_files/"))
                {
                    fileName = fileNameInQuotes.Substring(fileNameInQuotes.IndexOf("_files/") + 7);
                }
                return fileName;
            }
            else return fileName;
        }


        private static string TempFolderSavePath(string fileName)
        {
            return string.Format("{0}\\{1}",
                                    Mail.FilesFolderPath(),
                                    fileName);
        }


        public static string GetFilenameAndDownloadRemoteImageFile(string element)
        {
            string url = string.Empty;
            string fileName = string.Empty;

            try
            {
                url = GetUrlFromElement(element);
                fileName = GetFileNameFromURL(url);
                fileName = Path.GetFileName(fileName);

                if (string.IsNullOrEmpty(fileName) || fileName == "." || fileName == "..")
                {
                    return string.Empty;
                }

                string savePath = TempFolderSavePath(fileName);

                if (DownloadRemoteImageFile(url, savePath))
                {
                    Log.Record("Image downloaded at " + savePath);
                    return savePath;
                }
                return string.Empty;
            }
            catch (Exception ex)
            {
                Log.Error(ex, "", "url: " + url + Environment.NewLine +
                                                        "fileNameTemp: " + fileName);
                return string.Empty;
            }
        }


        private static string FromFileNameWithNoTypeExtension(string fileName)
        {
            string path = string.Empty;
            try
            {
                var pngPath = string.Format("{0}\\{1}",
                                Mail.FilesFolderPath(),
                                fileName + ".png");

                if (File.Exists(pngPath))
                {
                    fileName += ".png";
                }
                else
                {
                    DirectoryInfo di = new DirectoryInfo(Mail.FilesFolderPath());
                    if (di.Exists)
                    {
                        if (di.GetFiles().Length == 1)
                        {
                            foreach (var fi in di.GetFiles())
                            {
                                fileName = fi.Name;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Log.Error(ex, @"path: " + path);
            }
            return fileName;
        }


        private static string GetFileNameByMatchingCIDToSavedAttachments(string element)
        {
            string contentID = GetContentIDFromElement(element);
            string fn = AttachmentFileNameFromContentID(contentID);
            fn = fn.TrimToAtOrSpace();
            return fn;
        }

        public static string GetUrlFromElement(string element)
        {
            string result = string.Empty;

            try
            {
                result = element.Substring(element.IndexOf("http"));
                result = result.Substring(0, result.IndexOf('"'));

                if (result.Contains("&amp;"))
                {
                    result = result.Replace("&amp;", "&");
                }
            }
            catch (Exception ex)
            {
                Log.Error(ex, "", "element: " + element);
            }
            return result;
        }

        public static string GetFileNameFromURL(string url)
        {
            string[] parts = url.Split('/');
            return parts[parts.Length - 1];
        }

        /// <summary>
        /// Downloads a remote image to serve replace the reference, since it is remote so doesn't display when on a machine disconnected from internet.
        /// </summary>
        /// <param name="uri">Full URL to remote file.</param>
        /// <param name="fileName">Path of the image file at the point where it is to be saved locally.</param>
        /// <returns></returns>
        public static bool DownloadRemoteImageFile(string uri, string fileName)
        {
            if (File.Exists(fileName)) return true;


            // Used ServicePointManager to avoid exception: The request was aborted: Could not create SSL/TLS secure channel
            System.Net.ServicePointManager.Expect100Continue = true;
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12;

            System.Net.HttpWebRequest request = null;
            System.Net.HttpWebResponse response = null;

            try
            {
                //  Create the request
                request = (System.Net.HttpWebRequest)System.Net.WebRequest.Create(uri);

                //  Send the request and get the response
                response = (System.Net.HttpWebResponse)request.GetResponse();

                //  Check the response status code against 'OK', 'Moved' 'Found' and verify content type returned is an image
                if ((response.StatusCode == System.Net.HttpStatusCode.OK ||
                                response.StatusCode == System.Net.HttpStatusCode.MovedPermanently ||
                                response.StatusCode == System.Net.HttpStatusCode.Found)
                        && response.ContentType.StartsWith("image", System.StringComparison.OrdinalIgnoreCase))
                {
                    using (var inputStream = response.GetResponseStream())     // The using keyword ensures the involved stream is correctly disposed.
                    using (var outputStream = File.OpenWrite(fileName))          // The input stream contains the bytes for the image, and we will write those bytes chunk by chukn into the output stream that points to the file that will be created on the hard drive.
                    {
                        byte[] buffer = new byte[4096];
                        int bytesRead;
                        do
                        {
                            bytesRead = inputStream.Read(buffer, 0, buffer.Length);
                            outputStream.Write(buffer, 0, bytesRead);
                        } while (bytesRead != 0);
                    }
                    return true;
                }
                return false;
            }
            catch (Exception ex)
            {
                Log.Error(ex, "", "url: " + uri + Environment.NewLine +
                                                       "fileName: " + fileName);
                return false;
            }
            finally
            {
                if (response != null) response.Close();
            }
        }


        #region Methods for filename (from either img src or content-id),  create img anchor and remote img if in source

        private static string GetContentIDFromElement(string element)
        {
            int i = element.IndexOf("cid:") + 4;
            string contentID = element.Substring(i).Trim();
            try
            {
                if (contentID.Contains("\"")) contentID = contentID.Substring(0, contentID.IndexOf("\""));
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex, "", "ContentID: " + contentID);
            }
            return contentID;
        }

        public static string AttachmentFileNameFromContentID(string contentID)
        {
            string attachmentFileName = string.Empty;
            try
            {
                var attachmentFileNamesAndContentIDs = new Dictionary<string, string>();
                attachmentFileNamesAndContentIDs.TryGetValue(contentID, out attachmentFileName);
                return attachmentFileName;
            }
            catch (Exception ex)
            {
                Log.Error(ex, "contentID: " + contentID);
                return string.Empty;
            }
        }


        #region LinkToSavedImage
        private static string LinkToSavedImage(string element, string path)
        {
            try
            {
                string startLeft = string.Empty;
                string endLeft = string.Empty;
                string filenameInQuotes = string.Empty;
                string newElement = string.Empty;

                string finalSrcPart = string.Empty;
                try
                {
                    element = element.Trim();
                    startLeft = element.Substring(0, element.IndexOf("src=") + 4);   // To '<img src='.
                    endLeft = element.Substring(startLeft.Length);
                   
                    finalSrcPart = element.Substring(element.IndexOf("src="));

                    
                    filenameInQuotes = finalSrcPart.TextWithinFirstSetOfQuotes();

                    if (endLeft.Contains("="))   // ie it's a path which contains an equals sign.
                    {
                        endLeft = element.Substring(startLeft.Length + filenameInQuotes.Length + 6);     // To image references in alt, border, height etc, if any.
                    }

                    if (!path.Contains(Mail.FilesFolderPath()))
                    {
                        path = Mail.FilesFolderPath() + "\\" + path;
                    }

                    path = FileUrlFromPath(path);
                    newElement = string.Format("{0}'{1}' {2}",
                                startLeft,
                                path,
                                endLeft
                                );
                }
                catch (Exception ex)     // there are some wild ones, not attribute pointing to an image.
                {
                    ErrorHandler.Handle(ex);
                }


                return newElement;
            }
            catch (Exception ex)
            {
                Log.Error(ex, "", "");
                return string.Empty;
            }
        }
        /// <summary>
        /// Adds formatting so embedded Base64 image can be projected in a web browser window correctly.
        /// </summary>
        /// <param name="path">Path to file containing embedded image.</param>
        /// <param name="strLeft">String telling type of embedded file.</param>
        /// <returns>Reformatted string for Base64 image to display correctly.</returns>
        public static string CreateBase64Image(string path, string strLeft)
        {
            string strNew; string image;

            image = Mail.Base64ImageFromPath(path);
            strNew = string.Format(@"{0}src='data:image/png;base64,{1}'", strLeft, image);
            return strNew;
        }


        /// <summary>
        /// Turns a local file path into a file:/// URL, with forward slashes and spaces encoded as %20.
        /// </summary>
        /// <param name="path">The local path of the file.</param>
        /// <returns></returns>
        private static string FileUrlFromPath(string path)
        {
            path = path.Replace("/", "\\");
            path = path.Replace(" ", "%20");

            string[] parts = path.Split(new[] { @"\" }, StringSplitOptions.RemoveEmptyEntries);
            var sb = new StringBuilder();
            sb.Append(@"file:///");
            for (int i = 0; i < parts.Length; i++)
            {
                sb.Append(parts[i]);
                if (i < parts.Length - 1)
                {
                    sb.Append(@"/");
                }
            }
            return sb.ToString();
        }
        #endregion LinkToSavedImage


        /// <summary>
        /// Gets from the element just the filename of the imge - or filename possibly associated with image, such as .ics or .txt (for calendar information comes in one of those) - within the element.
        /// </summary>
        /// <param name="element">
        /// An element within an HTML email body which is thought to potentially contain a filename - either of an image or something else - within it.
        /// </param>
        /// <returns>
        /// Returns the imge filename if one is present, or String.Empty otherwise.
        /// </returns>
        public static string GetFilenameContainedInElement(string element)
        {
            string strReturn = string.Empty;
            try
            {
                string strElement = element;
                if (string.IsNullOrEmpty(strReturn))
                {
                    if (element.ToLower().Contains("src="))
                    {
                        strElement = element.Substring(element.IndexOf("src=") + 4);
                    }

                    if (strElement.ToLower().Contains("cid:"))
                    {
                        strElement = strElement.Substring(strElement.IndexOf("cid:") + 4);
                    }

                    if (strElement.ToLower().Contains("cid="))
                    {
                        strElement = strElement.Substring(strElement.IndexOf("cid=") + 4);
                    }
                    if (strElement.ContainsImageFileExtension())
                    {
                        strElement = strElement.Substring(0, strElement.IndexOfEndOfImageFileName());
                    }
                    strReturn = strElement.TrimToAtOrSpace();

                    if (strReturn.EndsWith("\""))
                    {
                        strReturn = strReturn.Substring(0, strReturn.Length - 1);
                    }
                }

                strElement = strElement.Trim();
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex, "", element);
            }
            return strReturn;
        }


        private static string ImageNameWithinAlt(string element)
        {
            int i = element.IndexOf("alt=");
            string altText = element.Substring(i + 5);
            int j = altText.IndexOf('"');   // so that image name within quotes following alt only is picked up, inclusion of rest of string was causing problems.
            altText = altText.Substring(0, j);

            if (altText.IsImageFileName())
            {
                return altText;
            }

            else
                return string.Empty;
        }




        #endregion Methods for filename (from either img src or content-id),  create img anchor and remote img if in source


        /// <summary>
        /// Gives the local path of the image an element refers to, downloading a remote image if needed.
        /// </summary>
        /// <param name="element">An HTML element containing an image reference.</param>
        /// <returns>The path of the saved image, or the element itself if none was found.</returns>
        public static string SavedImagePath(string element)
        {
            string fileName = string.Empty;
            if (element.Contains("http"))   // It's a remote image
            {
                fileName = GetFilenameAndDownloadRemoteImageFile(element);    // Downloads to user's temporary directory.
            }
            else // local image
            {
                fileName = GetFileNameFromElementAndDownloadIfNecessary(element);
                if (!string.IsNullOrEmpty(fileName))
                {
                    if (fileName.Contains("."))
                    {
                        fileName = TempFolderSavePath(fileName);
                    }
                    else
                    {
                        fileName = FromFileNameWithNoTypeExtension(fileName);
                    }
                }
            }

            if (!string.IsNullOrEmpty(fileName))
            {
                return fileName;
            }
            else
            {
                return element;
            }
        }

    }
}
