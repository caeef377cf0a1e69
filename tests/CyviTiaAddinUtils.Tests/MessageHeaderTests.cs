/*
 * Tests reading quoted headers in several layouts and languages into clsSubMessage, the
 * string-trimming extension methods, and reading an image file name from its content ID. The
 * static constructor runs DateUtils.Init and MessageUtils.Init once, before the first test in this
 * class.
 */
using System;
using Xunit;

namespace CyviTia.AddinUtils.Tests
{
    public class MessageHeaderTests
    {
        static MessageHeaderTests()
        {
            DateUtils.Init();
            MessageUtils.Init();
        }

        /// <summary>
        /// Each case is sent at the same minute. Addresses in angle brackets are left out of names,
        /// and To stops at the next field, such as Cc. The "wrote" forms have no recipients, so To
        /// is empty.
        /// </summary>
        [Theory]
        [InlineData("<p><b>From:</b> John Smith &lt;john@example.com&gt;<br><b>Sent:</b> Monday, 3 March 2014 10:15 AM<br><b>To:</b> Fred Bloggs; Ann Other &lt;ann@example.com&gt;<br><b>Subject:</b> Trial dates</p><p>See you then.</p>",
            "John Smith", "Fred Bloggs; Ann Other")]
        [InlineData("<p>From: John Smith Sent: Monday, 3 March 2014 10:15 To: Fred Bloggs Cc: Ann Other Subject: Trial dates</p><p>See you then.</p>",
            "John Smith", "Fred Bloggs")]
        [InlineData("<p>On Mon, 3 Mar 2014 at 10:15, John Smith &lt;john@example.com&gt; wrote:</p><p>See you then.</p>",
            "John Smith", "")]
        [InlineData("<p><b>Von:</b> Hans Müller<br><b>Gesendet:</b> Montag, 3. März 2014 10:15<br><b>An:</b> Fred Bloggs<br><b>Betreff:</b> Termine<br>Bis dann.</p>",
            "Hans Müller", "Fred Bloggs")]
        [InlineData("<p>Le 03/03/2014 10:15, Jean Dupont a écrit :<br>À bientôt.</p>",
            "Jean Dupont", "")]
        public void QuotedHeaderGivesSenderDateAndRecipients(string html, string sender, string sentTo)
        {
            var message = new clsSubMessage(html);
            Assert.Equal(sender, message.SentBy);
            Assert.Equal(new DateTime(2014, 3, 3, 10, 15, 0), message.SentOn);
            Assert.Equal(sentTo, message.SentTo);
        }

        [Fact]
        public void QuotedGermanHeaderGivesSubject()
        {
            var message = new clsSubMessage("<p><b>Von:</b> Hans Müller<br><b>Gesendet:</b> Montag, 3. März 2014 10:15<br><b>An:</b> Fred Bloggs<br><b>Betreff:</b> Termine<br>Bis dann.</p>");
            Assert.Equal("Termine", message.Subject);
        }

        /// <summary>
        /// ToStart keeps the text from the characters on, OfTextFrom drops it from the characters
        /// on, and FromEnd keeps it up to and including the last ones. A line without the
        /// characters is kept whole.
        /// </summary>
        [Theory]
        [InlineData("Sent: Monday To: Fred", "To: ", "ToStart", "To: Fred")]
        [InlineData("Fred Cc: Ann", "Cc: ", "OfTextFrom", "Fred ")]
        [InlineData("3 March 2014 10:15 AM (UTC)", " AM", "FromEnd", "3 March 2014 10:15 AM")]
        [InlineData("Fred", "Cc: ", "OfTextFrom", "Fred")]
        public void LinesAreCutAtTheGivenCharacters(string line, string characters, string cut, string expected)
        {
            string result = cut == "ToStart" ? line.TrimmedToStartOfGivenCharacters(characters)
                : cut == "OfTextFrom" ? line.TrimmedOfTextFromGivenCharacters(characters)
                : line.TrimmedFromEndOfGivenCharacters(characters);
            Assert.Equal(expected, result);
        }

        /// <summary>
        /// The file name is the text between "cid:" and "@", whatever the case of the tag.
        /// </summary>
        [Theory]
        [InlineData("<img src=\"cid:image001.png@01D3A2B4.5C6D7E80\" alt=\"logo\"", "image001.png")]
        [InlineData("<IMG src=\"cid:SCAN.JPEG@01D3\"", "SCAN.JPEG")]
        public void ImageFileNameIsReadFromContentId(string element, string fileName)
        {
            Assert.Equal(fileName, HTMLMessageSplitter.GetFilenameContainedInElement(element));
        }
    }
}
