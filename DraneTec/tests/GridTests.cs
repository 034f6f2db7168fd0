/*
 * Checks the grid demo pages against the script the database is built from. Northwind reads the
 * Employees inserts of that script for the expected name order and photo bytes, and holds the row
 * counts the pages should report. xUnit makes a new test class object for each test, so each
 * test's Browser starts as a fresh visitor whose sorting, paging and export postbacks share one
 * set of cookies.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Xunit;
using static DraneTec.Tests.Browser;

namespace DraneTec.Tests
{
    /// <summary>What the stand-in serves: stubs/sqlserver/northwind.sql.</summary>
    static class Northwind
    {
        public const int Customers = 30;       // rows of Customers
        public const int OrderRows = 90;       // rows of GridDemo2's query with no search
        static readonly StringComparer Ci = StringComparer.OrdinalIgnoreCase;   // like the NOCASE columns

        /// <summary>Employees in the order of their last names, each with its photo as the pages serve it
        /// (the stored value less its 78-byte OLE header), or null where the photo is NULL.</summary>
        public static readonly List<(int Id, string Last, byte[] Photo)> Employees = Employ();

        /// <summary>
        /// Climbs from the test output folder to the first parent holding the script; past the
        /// drive root Parent is null and the loop throws.
        /// </summary>
        static List<(int, string, byte[])> Employ()
        {
            var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!File.Exists(Path.Combine(dir.FullName, "stubs/sqlserver/northwind.sql"))) dir = dir.Parent;
            // Group 1 takes the id, group 2 the second quoted value and group 3 the hex digits;
            // the greedy .* makes group 3 the last X'..' before );, and a NULL there leaves group
            // 3 unmatched.
            return File.ReadLines(Path.Combine(dir.FullName, "stubs/sqlserver/northwind.sql"))
                .Select(l => Regex.Match(l, @"^INSERT INTO Employees VALUES \((\d+), '[^']*', '([^']*)',.*(?:X'([0-9A-F]+)'|NULL)\);"))
                .Where(m => m.Success)
                .Select(m => (int.Parse(m.Groups[1].Value), m.Groups[2].Value, !m.Groups[3].Success ? null :
                    Enumerable.Range(78, m.Groups[3].Length / 2 - 78).Select(i => Convert.ToByte(m.Groups[3].Value.Substring(2 * i, 2), 16)).ToArray()))
                .OrderBy(e => e.Item2, Ci).ToList();
        }

        public static List<string> Sorted(IEnumerable<string> s, bool descending = false) =>
            descending ? s.OrderByDescending(x => x, Ci).ToList() : s.OrderBy(x => x, Ci).ToList();
    }

    public class GridSimpleDemo
    {
        const string Page = "49_GridSimpleDemo.aspx";
        readonly Browser b = new Browser();

        /// <summary>
        /// Builds one key per row, country then company, so order and overlap across pages can be
        /// compared as strings; ordinally "Spain / Z" sorts before "Sweden / A".
        /// </summary>
        static List<string> Keys(Grid g) =>
            g.Rows.Select(r => Strip(r[g.Index("Country")]) + " / " + Strip(r[g.Index("Company Name")])).ToList();

        [Fact]
        public void FirstPageIsSortedByCountryThenCompany()
        {
            var g = new Grid(b.Get(Page).Html);
            Assert.Equal(10, g.Rows.Count);
            var rows = g.Column("Country").Zip(g.Column("Company Name"), (c, n) => (c, n)).ToList();
            Assert.Equal(rows.OrderBy(r => r.c, StringComparer.OrdinalIgnoreCase).ThenBy(r => r.n, StringComparer.OrdinalIgnoreCase), rows);
        }

        [Fact]
        public void HeaderClickSortsAndSecondClickReverses()
        {
            var page = b.Get(Page).Html;
            var grid = new Grid(page);
            // The column header's link carries its __doPostBack target, and posting that as
            // __EVENTTARGET does what clicking the header does.
            var target = Target(grid.Header[grid.Index("Company Name")]);
            // page now holds the sorted page, so the second click posts the form state of the
            // first sort and reverses it.
            page = b.PostBack(Page, page, "__EVENTTARGET", target).Html;
            var up = new Grid(page).Column("Company Name");
            var down = new Grid(b.PostBack(Page, page, "__EVENTTARGET", target).Html).Column("Company Name");
            Assert.Equal(10, up.Count);
            Assert.Equal(Northwind.Sorted(up), up);
            Assert.Equal(Northwind.Sorted(down, descending: true), down);
            Assert.Empty(up.Intersect(down));   // the first and the last 10 of 30 companies
        }

        [Fact]
        public void NextPageShowsTheFollowingRows()
        {
            var page = b.Get(Page).Html;
            var first = Keys(new Grid(page));
            // This is the pager link with text 2; its href holds the __doPostBack call that Target
            // reads.
            var pager = Regex.Match(page, @"<a href=""([^""]*)"">2</a>").Groups[1].Value;
            var next = Keys(new Grid(b.PostBack(Page, page, "__EVENTTARGET", Target(pager)).Html));
            Assert.Equal(10, next.Count);
            Assert.Empty(next.Intersect(first));
            // With no overlap, the last key of page 1 sorting before the first key of page 2 shows
            // that page 2 continues the same order.
            Assert.True(StringComparer.OrdinalIgnoreCase.Compare(first.Last(), next.First()) < 0, first.Last() + " before " + next.First());
        }

        [Fact]
        public void ExportsAnswerSpreadsheetsOfThisPageAndOfAllRecords()
        {
            var page = b.Get(Page).Html;
            var thisPage = b.PostBack(Page, page, "__EVENTTARGET", "lbtnExcelThisPage");
            var all = b.PostBack(Page, page, "__EVENTTARGET", "lbtnExcelAllRecords");
            Assert.Equal("application/vnd.ms-excel", thisPage.ContentType);
            // The exports are HTML holding the same VelrizaGrid1 table, so Grid reads them; the
            // page export must list this page's companies in the same order.
            Assert.Equal(new Grid(page).Column("Company Name"), new Grid(thisPage.Html).Column("Company Name"));
            Assert.Equal("application/vnd.ms-excel", all.ContentType);
            Assert.Equal(Northwind.Customers, new Grid(all.Html).Rows.Count);
        }
    }

    public class GridImagesDemo
    {
        [Fact]
        public void EmployeesSortedByLastNameEachWithItsPhoto()
        {
            var b = new Browser();
            var g = new Grid(b.Get("48_GridImagesDemo.aspx").Html);
            // The page's order must equal the script's order by last name, which also lines rows
            // up with Employees for the zip below.
            Assert.Equal(Northwind.Employees.Select(e => e.Last), g.Column("Last Name"));
            foreach (var (row, employee) in g.Rows.Zip(Northwind.Employees, (r, e) => (r, e)))
            {
                if (employee.Photo == null) { Assert.Equal("", Strip(row[g.Index("Photo")])); continue; }   // a NULL photo: an empty cell
                var photo = b.Get(ImgSrc(row[g.Index("Photo")]));
                Assert.Equal("image/bmp", photo.ContentType);
                Assert.Equal(employee.Photo, photo.Body);
                // Decoding the body shows the bytes form a readable bitmap, not just bytes equal
                // to the expected ones.
                using (var picture = photo.Picture()) Assert.True(picture.Width > 0);
            }
        }
    }

    public class GridDemo2
    {
        const string Page = "GridDemo2.aspx";
        readonly Browser b = new Browser();

        [Fact]
        public void SearchFiltersByCountryAndCompanyPrefixAndSetsTheLabels()
        {
            var page = b.PostBack(Page, b.Get(Page).Html, "txtCountry", "Fr", "txtName", "Bon", "btnSearch", "Search").Html;
            var g = new Grid(page);
            Assert.Equal(6, g.Rows.Count);   // orders of Bon Appetit Traiteur and Bon Marche du Sud
            Assert.All(g.Column("Country"), c => Assert.Equal("France", c));
            Assert.All(g.Column("Company"), c => Assert.StartsWith("Bon", c));
            // 6 found and 6 displayed, rows 1 to 6: one page holds every match.
            Assert.Equal(new[] { "6", "6", "1", "6" }, new[] { "lblFound", "lblDisplayed", "lblFrom", "lblTo" }.Select(id => Text(page, id)));
        }

        [Fact]
        public void ExportsAnswerSpreadsheetsWithTheirHeaders()
        {
            var page = b.Get(Page).Html;
            var thisPage = b.PostBack(Page, page, "__EVENTTARGET", "lbtnExcelPage");
            var all = b.PostBack(Page, page, "__EVENTTARGET", "lbtnExcelAll");
            Assert.Equal("application/vnd.ms-excel", thisPage.ContentType);
            Assert.Contains("Total records " + Northwind.OrderRows + ". Displayed from 1 to 10", thisPage.Html);
            Assert.Equal(new Grid(page).Column("Order"), new Grid(thisPage.Html).Column("Order"));
            Assert.Equal("application/vnd.ms-excel", all.ContentType);
            Assert.Contains("Velriza Grid generated Excel spreadsheet", all.Html);
            Assert.Equal(Northwind.OrderRows, new Grid(all.Html).Rows.Count);
        }

        [Fact]
        public void SortIsKeptAcrossVisits()
        {
            var page = b.Get(Page).Html;
            var grid = new Grid(page);
            // The answer to the sort click is dropped and a plain GET follows, so the sort must
            // outlive the posted form, kept for this visitor on the server or in its cookies.
            b.PostBack(Page, page, "__EVENTTARGET", Target(grid.Header[grid.Index("Order")]));
            var order = new Grid(b.Get(Page).Html).Column("Order").Select(int.Parse).ToList();
            Assert.Equal(order.OrderBy(id => id), order);
            // The first GET was not already in this order, so the ascending check proves the click
            // took effect.
            Assert.NotEqual(grid.Column("Order"), order.Select(id => id.ToString()));
        }

        [Fact]
        public void PhotoLinkGivesTheEmployeePicture()
        {
            var g = new Grid(b.Get(Page).Html);
            var photo = b.Get(ImgSrc(g.Rows[0][g.Index("Employee")]));
            Assert.Equal("image/bmp", photo.ContentType);
            Assert.Equal(Northwind.Employees.Single(e => e.Last == g.Column("Last Name")[0]).Photo, photo.Body);
            using (var picture = photo.Picture()) Assert.True(picture.Width > 0);
        }
    }
}
