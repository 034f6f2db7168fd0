/*
 * Drives the single-control demo pages as a visitor would and checks their answers. The pages
 * cover employee photo and challenge images, a notes window that stores text and shows a header
 * taken from its address as text, a form that lets the same page through only once, a performance
 * counter table, and a link and a button that redirect. Tests needing one visitor use the class's
 * Browser, new for each test under xUnit, and a second new Browser acts as another visitor.
 */
using System;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using Xunit;
using static DraneTec.Tests.Browser;

namespace DraneTec.Tests
{
    public class VelrizaImageDemo
    {
        [Fact]
        public void ShowsTheChosenEmployeePhotoWithEncryptedParameters()
        {
            var b = new Browser();
            var page = b.Get("VelrizaImageDemo.aspx").Html;
            // Picking 3 in ddlEmplID and posting btnView as its click sets the image src for that
            // employee.
            page = b.PostBack("VelrizaImageDemo.aspx", page, "ddlEmplID", "3", "btnView", "View").Html;
            var src = Attrs(Regex.Match(page, @"<img\b[^>]*id=""VelrizaImage1""[^>]*>").Value)["src"];
            Assert.EndsWith("%3be", src);   // the parameters' value ends with ";e": encrypted
            var photo = b.Get(src);
            Assert.Equal("image/bmp", photo.ContentType);
            Assert.Equal(Northwind.Employees.Single(e => e.Id == 3).Photo, photo.Body);
            using (var picture = photo.Picture()) Assert.True(picture.Width > 0);
        }
    }

    public class HumanTestDemo
    {
        const string Page = "18_HumanTestDemo.aspx";
        readonly Browser b = new Browser();

        /// <summary>
        /// With no VelrizaHumanTest1 image the match is empty, Attrs gives no attributes and the
        /// lookup throws KeyNotFoundException.
        /// </summary>
        string Challenge(string page) => Attrs(Regex.Match(page, @"<img\b[^>]*id=""VelrizaHumanTest1""[^>]*>").Value)["src"];

        [Fact]
        public void ChallengeIsAJpegPicture()
        {
            var image = b.Get(Challenge(b.Get(Page).Html));
            Assert.Equal("image/jpeg", image.ContentType);
            using (var picture = image.Picture()) Assert.True(picture.Width > 0);
        }

        [Fact]
        public void WrongAnswerIsCalledAMachine()
        {
            var page = b.Get(Page).Html;
            b.Get(Challenge(page));
            page = b.PostBack(Page, page, "txtCode", "not the text", "btnSubmit", "Submit").Html;
            Assert.Equal("Wrong answer. You are probably a machine...", Text(page, "lblResult"));
        }
    }

    public class VelrizaNoteDemo
    {
        readonly Browser b = new Browser();

        string Window()
        {
            // The note link opens its window through onclick; the first quoted argument of
            // window.open is the window's address.
            var link = Attrs(Regex.Match(b.Get("VelrizaNoteDemo.aspx").Html, @"<a\b[^>]*id=""VelrizaNote1""[^>]*>").Value);
            return Regex.Match(link["onclick"], @"window\.open\('([^']*)'").Groups[1].Value;
        }

        [Fact]
        public void WindowStoresTheNotesAndShowsThemAgain()
        {
            var window = Window();
            var form = b.Get(window).Html;
            // A new GUID makes the note unique, so reading it back can only come from this save.
            var note = "Note " + Guid.NewGuid();
            var fields = Fields(form);
            fields["txtNotes"] = note;
            // The form is sent to its own action, not to the window address, with every scraped
            // field and the new txtNotes.
            Assert.Equal(200, b.Send(Attrs(Regex.Match(form, @"<form\b[^>]*>", RegexOptions.IgnoreCase).Value)["action"], fields).Status);
            Assert.Equal(note, Fields(b.Get(window).Html)["txtNotes"]);
        }

        // The window's address carries its settings, the header 11th; the page declares "Notes on this page".
        [Fact]
        public void WindowShowsItsHeaderAndAHeaderFromElsewhereAsText()
        {
            var window = Window();
            Assert.Contains("<TD>Notes on this page</TD>", b.Get(window).Html);
            // Everything after the first = is URL-decoded and split on =; index 10 is replaced,
            // and the parts are re-joined with = and encoded again, so a?s=x%3Dy gives the
            // settings x and y.
            int at = window.IndexOf('=') + 1;
            var settings = WebUtility.UrlDecode(window.Substring(at)).Split('=');
            settings[10] = WebUtility.UrlEncode("Notes <i>and</i> more");
            var other = b.Get(window.Substring(0, at) + WebUtility.UrlEncode(string.Join("=", settings))).Html;
            Assert.Contains("<TD>Notes &lt;i&gt;and&lt;/i&gt; more</TD>", other);
        }
    }

    public class VelrizaOnceDemo
    {
        const string Page = "VelrizaOnceDemo.aspx";
        readonly Browser b = new Browser();

        [Fact]
        public void FirstSubmitReachesTheResultsWithTheName()
        {
            // The follow-up GET uses the same Browser, so what the submit stored for this visitor
            // can show on the results page.
            var sent = b.PostBack(Page, b.Get(Page).Html, "txtName", "Ann", "btnSubmit", "Submit");
            Assert.Equal(302, sent.Status);
            Assert.EndsWith("/VelrizaOnceResults.aspx", sent.Location);
            Assert.Equal("Ann", Text(b.Get(sent.Location).Html, "lblName"));
        }

        [Fact]
        public void SamePagePostedAgainIsRefused()
        {
            var page = b.Get(Page).Html;
            Assert.Equal(302, b.PostBack(Page, page, "txtName", "Ann", "btnSubmit", "Submit").Status);
            // The same scraped form, hidden fields and all, is posted again, as going back and
            // resubmitting would.
            var again = b.PostBack(Page, page, "txtName", "Ann", "btnSubmit", "Submit");
            Assert.Equal(200, again.Status);
            Assert.StartsWith("This page has been submited already!", Text(again.Html, "VelrizaOnceValidator1"));
        }

        // This visitor's session holds no token, as when it has timed out.
        [Fact]
        public void PageOfALostSessionIsRefusedOnceThenGoesThrough()
        {
            // The form is taken from another Browser's page; after the refusal, the form of the
            // refusal page itself goes through.
            var refused = b.PostBack(Page, new Browser().Get(Page).Html, "txtName", "Ann", "btnSubmit", "Submit");
            Assert.Equal(200, refused.Status);
            var sent = b.PostBack(Page, refused.Html, "txtName", "Ann", "btnSubmit", "Submit");
            Assert.Equal(302, sent.Status);
        }

        [Fact]
        public void EmptyNameIsStopped()
        {
            var sent = b.PostBack(Page, b.Get(Page).Html, "txtName", "", "btnSubmit", "Submit");
            Assert.Equal(200, sent.Status);   // no redirect
            Assert.Equal("Please type your name.", Text(sent.Html, "RequiredFieldValidator1"));
        }
    }

    public class VelrizaServerHealthDemo
    {
        [Fact]
        public void TableShowsTheProcessorCounterWithAValue()
        {
            var page = new Browser().Get("VelrizaServerHealthDemo.aspx").Html;
            // The value sits in the td right after the cell of the Processor Time link, with
            // Singleline letting .*? cross lines; it must be digits with an optional . or , part
            // and a %, like 12,5%.
            var value = Regex.Match(page, @">Processor: % Processor Time \(_Total\)</a>.*?</td>\s*<td><span>([^<]*)</span>", RegexOptions.Singleline);
            Assert.True(value.Success, page);
            Assert.Matches(@"^\d+([.,]\d+)?%$", value.Groups[1].Value);
        }

        [Fact]
        public void EachCounterLinkOpensItsOwnHelp()
        {
            var page = new Browser().Get("VelrizaServerHealthDemo.aspx").Html;
            // Each link's onclick passes a quoted name, its quotes written as &#39;, and each link
            // is followed by a div with an id; every name must equal the id of the div after its
            // link.
            var rows = Regex.Matches(page, @"\(&#39;(\w+)&#39;\);"" href=""#"">[^<]*</a><div [^>]*id=""(\w+)""");
            Assert.NotEmpty(rows);
            Assert.All(rows.Cast<Match>(), row => Assert.Equal(row.Groups[2].Value, row.Groups[1].Value));
        }
    }

    public class VelrizaSureLinkDemo
    {
        const string Page = "VelrizaSureLinkDemo.aspx";
        readonly Browser b = new Browser();

        [Fact]
        public void LinkRedirectsToItsFirstAnsweringBackup()
        {
            var page = b.Get(Page).Html;
            // Searching from VelrizaSureLink1 on makes the first __doPostBack found belong to that
            // link.
            var target = Target(page.Substring(page.IndexOf("id=\"VelrizaSureLink1\"", StringComparison.Ordinal)));
            var sent = b.PostBack(Page, page, "__EVENTTARGET", target);
            Assert.Equal(302, sent.Status);
            Assert.Equal("http://localhost/_default.aspx", sent.Location);
        }

        [Fact]
        public void ButtonWithEveryAddressFailingGoesWhereThePageSays()
        {
            // An image button posts as its .x and .y click coordinates, as a browser sends them,
            // with no event target.
            var sent = b.PostBack(Page, b.Get(Page).Html, "VelrizaSureButton1.x", "5", "VelrizaSureButton1.y", "5");
            Assert.Equal(302, sent.Status);
            Assert.Equal("http://www.vendor.example", sent.Location);
        }
    }
}
