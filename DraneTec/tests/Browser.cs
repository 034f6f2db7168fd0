/*
 * Lets the tests act as visitors of the local demo site. Send makes each request with this
 * object's cookies and without following redirects, then reads the whole answer into a Reply.
 * PostBack rebuilds a page's form with Fields, overrides some pairs and sends it back. The static
 * helpers cut attributes, element text, image sources and __doPostBack targets out of HTML with
 * regular expressions, and Grid slices the VelrizaGrid1 table into a header and rows of cell HTML.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using Xunit;

namespace DraneTec.Tests
{
    public sealed class Reply
    {
        public int Status;
        public string ContentType, Location;
        public byte[] Body;
        public string Html => Encoding.UTF8.GetString(Body);
        /// <summary>
        /// The MemoryStream stays open because a GDI+ Image made from a stream needs that stream
        /// for its whole life; the caller disposes the Image.
        /// </summary>
        public Image Picture() => Image.FromStream(new MemoryStream(Body));
    }

    /// <summary>One visitor of the site at http://localhost/: its own cookies, no automatic redirects.</summary>
    public sealed class Browser
    {
        const RegexOptions Opt = RegexOptions.IgnoreCase | RegexOptions.Singleline;
        /// <summary>
        /// Shared by all requests of this Browser, so cookies set by one answer go with the next; a
        /// new Browser is a new visitor with no session.
        /// </summary>
        readonly CookieContainer cookies = new CookieContainer();

        public Reply Get(string url) => Send(url, null);

        /// <summary>Posts the form of html back to url as a browser does, with the pairs name, value set.</summary>
        public Reply PostBack(string url, string html, params string[] set)
        {
            var fields = Fields(html);
            // set holds name, value pairs: with "txtName", "Ann", "btnSubmit", "Submit" the
            // scraped txtName is replaced and btnSubmit is added, as a clicked button sends its
            // name; an odd count throws IndexOutOfRangeException.
            for (int i = 0; i < set.Length; i += 2) fields[set[i]] = set[i + 1];
            return Send(url, fields);
        }

        public Reply Send(string url, IDictionary<string, string> form)
        {
            var req = (HttpWebRequest)WebRequest.Create(new Uri(new Uri("http://localhost/"), url));
            req.CookieContainer = cookies;
            // Redirects are not followed, so tests can assert a 302 and its Location themselves.
            req.AllowAutoRedirect = false;
            req.Timeout = 60000;
            if (form != null)
            {
                req.Method = "POST";
                req.ContentType = "application/x-www-form-urlencoded";
                // Each name and value is percent-escaped and the pairs are joined with &, so name
                // a b with value x&y goes as a%20b=x%26y.
                var body = Encoding.UTF8.GetBytes(string.Join("&",
                    form.Select(f => Uri.EscapeDataString(f.Key) + "=" + Uri.EscapeDataString(f.Value))));
                using (var s = req.GetRequestStream()) s.Write(body, 0, body.Length);
            }
            HttpWebResponse resp;
            // Error statuses such as 404 or 500 arrive as a WebException; when it carries a
            // response, that response is returned as usual, while timeouts and refused connections
            // still throw.
            try { resp = (HttpWebResponse)req.GetResponse(); }
            catch (WebException e) when (e.Response != null) { resp = (HttpWebResponse)e.Response; }
            using (resp)
            using (var ms = new MemoryStream())
            {
                resp.GetResponseStream().CopyTo(ms);
                return new Reply { Status = (int)resp.StatusCode, ContentType = resp.ContentType,
                                   Location = resp.Headers["Location"], Body = ms.ToArray() };
            }
        }

        /// <summary>The attributes of a tag, names in lower case, values HTML-decoded.</summary>
        public static Dictionary<string, string> Attrs(string tag) =>
            Regex.Matches(tag, @"([\w.$:-]+)\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s>]+))").Cast<Match>()
                .GroupBy(m => m.Groups[1].Value.ToLowerInvariant())
                .ToDictionary(g => g.Key, g => WebUtility.HtmlDecode(g.First().Groups[2].Value + g.First().Groups[3].Value + g.First().Groups[4].Value));

        /// <summary>What a browser sends of a form without a click: hidden and text inputs, text areas, selects.</summary>
        public static Dictionary<string, string> Fields(string html)
        {
            var f = new Dictionary<string, string>();
            // Inputs with no type count as text; checkboxes, radios, submits and image buttons are
            // left out, and an input without a value sends an empty string.
            foreach (Match m in Regex.Matches(html, @"<input\b[^>]*>", Opt))
            {
                var a = Attrs(m.Value);
                a.TryGetValue("type", out var type);
                if (a.ContainsKey("name") && new[] { null, "hidden", "text", "password" }.Contains(type?.ToLowerInvariant()))
                    f[a["name"]] = a.TryGetValue("value", out var v) ? v : "";
            }
            foreach (Match m in Regex.Matches(html, @"<textarea\b([^>]*)>(.*?)</textarea>", Opt))
                f[Attrs(m.Groups[1].Value)["name"]] = WebUtility.HtmlDecode(m.Groups[2].Value);
            foreach (Match m in Regex.Matches(html, @"<select\b([^>]*)>(.*?)</select>", Opt))
            {
                var options = Regex.Matches(m.Groups[2].Value, @"<option\b[^>]*>", Opt).Cast<Match>().Select(o => Attrs(o.Value)).ToList();
                // The option marked selected wins, else the first one; a select without options
                // adds nothing.
                var chosen = options.FirstOrDefault(o => o.ContainsKey("selected")) ?? options.FirstOrDefault();
                if (chosen != null) f[Attrs(m.Groups[1].Value)["name"]] = chosen["value"];
            }
            return f;
        }

        /// <summary>The text of the element with this id, or null when the page does not show it.</summary>
        public static string Text(string html, string id)
        {
            // The id must be in double quotes, and \1 ends the match at the first closing tag of
            // the same name, so <span id="x">a<span>b</span>c</span> gives "ab".
            var m = Regex.Match(html, @"<(\w+)\b[^>]*\bid=""" + Regex.Escape(id) + @"""[^>]*>(.*?)</\1>", Opt);
            return m.Success ? Strip(m.Groups[2].Value) : null;
        }

        /// <summary>
        /// Tags are removed first, then entities are decoded, then spaces, tabs, line breaks and
        /// non-breaking spaces are trimmed: "&lt;b&gt;A&amp;amp;B&lt;/b&gt;&amp;nbsp;" gives
        /// "A&amp;B", and &amp;lt;i&amp;gt; comes out as the text &lt;i&gt; rather than being
        /// removed as a tag.
        /// </summary>
        public static string Strip(string html) =>
            WebUtility.HtmlDecode(Regex.Replace(html, "<[^>]*>", "")).Trim(' ', '\t', '\r', '\n', '\u00a0');

        /// <summary>The first src of an img in html, decoded.</summary>
        public static string ImgSrc(string html) => Attrs(Regex.Match(html, @"<img\b[^>]*>", Opt).Value)["src"];

        /// <summary>The __doPostBack event target of the first link in html.</summary>
        public static string Target(string html) =>
            Regex.Match(WebUtility.HtmlDecode(html), @"__doPostBack\('([^']*)'").Groups[1].Value;
    }

    /// <summary>The table VelrizaGrid1 of a page or spreadsheet: its header and data rows as cell HTML.</summary>
    public sealed class Grid
    {
        public readonly string[] Header;
        public readonly List<string[]> Rows;

        public Grid(string html)
        {
            int start = html.IndexOf("id=\"VelrizaGrid1\"", StringComparison.Ordinal);
            Assert.True(start >= 0, "no VelrizaGrid1 in: " + html);
            var table = html.Substring(start, html.IndexOf("</table>", start, StringComparison.OrdinalIgnoreCase) - start);
            var rows = Regex.Matches(table, @"<tr\b.*?</tr>", RegexOptions.IgnoreCase | RegexOptions.Singleline).Cast<Match>()
                .Select(r => Regex.Matches(r.Value, @"<td\b[^>]*>(.*?)</td>", RegexOptions.IgnoreCase | RegexOptions.Singleline)
                    .Cast<Match>().Select(c => c.Groups[1].Value).ToArray()).ToList();
            // The first tr is the header whatever it holds; a table with no rows throws here, and
            // th cells are never read.
            Header = rows[0];
            Rows = rows.Skip(1).Where(r => r.Length == Header.Length).ToList();   // not the pager row
        }

        /// <summary>
        /// Index matches the stripped text exactly and by case, giving -1 when the header is
        /// absent; Column then throws IndexOutOfRangeException.
        /// </summary>
        public int Index(string header) => Array.FindIndex(Header, h => Browser.Strip(h) == header);
        public List<string> Column(string header) => Rows.Select(r => Browser.Strip(r[Index(header)])).ToList();
    }
}
