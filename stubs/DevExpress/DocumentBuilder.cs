// Stand-in for the XtraReports report engine: builds a report's document as pages of text by
// walking its bands over the rows of its data source (groups, sorting, summaries, detail
// reports, calculated fields, formatting rules). Report scripts are not run.

using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Text;
using DevExpress.Utils;
using DevExpress.XtraPrinting;

namespace DevExpress.XtraReports.UI
{
    /// <summary>
    /// Writes one report into its printing system's document.
    /// </summary>
    internal sealed class DocumentBuilder
    {
        private const string PageToken = "\u0001";
        private const string PageCountToken = "\u0002";
        private const float ColumnWidth = 6f;

        private readonly XtraReport report;
        private readonly Document document;
        private readonly List<List<string>> pages = new List<List<string>>();
        private readonly List<Tuple<GroupHeaderBand, List<string>>> openHeaders = new List<Tuple<GroupHeaderBand, List<string>>>();
        private readonly Dictionary<XRControl, BookmarkNode> lastBookmarks = new Dictionary<XRControl, BookmarkNode>();
        private List<string> topLines;
        private List<string> pageHeaderLines;
        private float pageHeaderHeight;
        private float usable;
        private float used;
        private bool pageHasBody;

        public DocumentBuilder(XtraReport report)
        {
            this.report = report;
            document = report.PrintingSystem.Document;
        }

        public void Build()
        {
            document.Pages.Clear();
            document.BookmarkNodes.Clear();
            usable = report.PageHeight - report.Margins.Top - report.Margins.Bottom;
            var root = new RowContext(null, null, report.CalculatedFields.Where(f => string.IsNullOrEmpty(f.DataMember)), null);
            topLines = Render(Find<TopMarginBand>(report), root, null, null, null);
            List<string> bottomLines = Render(Find<BottomMarginBand>(report), root, null, null, null);
            PageHeaderBand pageHeader = Find<PageHeaderBand>(report);
            pageHeaderLines = Render(pageHeader, root, null, null, null);
            pageHeaderHeight = pageHeader == null ? 0 : pageHeader.HeightF;
            NewPage();
            IList rows = report.DataSource == null ? new object[] { null } : Rows(report.DataSource);
            WriteReport(report, root, rows);
            for (int i = 0; i < pages.Count; i++)
            {
                string text = string.Join(Environment.NewLine, pages[i].Concat(bottomLines));
                // Each page is stored as text lines joined by newlines. Page numbers and the page
                // count are filled in only after all pages are known. A real XtraReports document
                // holds drawn bricks on each page, not strings.
                document.Pages.Add(text.Replace(PageToken, (i + 1).ToString()).Replace(PageCountToken, pages.Count.ToString()));
            }
        }

        private static T Find<T>(XtraReportBase owner) where T : Band
        {
            return owner.Bands.OfType<T>().FirstOrDefault();
        }

        private void WriteReport(XtraReportBase owner, RowContext context, IList rows)
        {
            var detailReport = owner as DetailReportBand;
            if (rows.Count == 0 && detailReport != null && !detailReport.ReportPrintOptions.PrintOnEmptyDataSource)
            {
                return;
            }
            List<GroupHeaderBand> headers = owner.Bands.OfType<GroupHeaderBand>().OrderByDescending(b => b.Level).ToList();
            List<GroupFooterBand> footers = owner.Bands.OfType<GroupFooterBand>().ToList();
            DetailBand detail = Find<DetailBand>(owner);
            List<DetailReportBand> details = owner.Bands.OfType<DetailReportBand>().OrderBy(b => b.Level).ToList();
            IEnumerable<GroupField> sortFields = headers.SelectMany(h => h.GroupFields);
            if (detail != null)
            {
                sortFields = sortFields.Concat(detail.SortFields);
            }
            rows = Sort(rows, sortFields.ToList(), context);
            List<object[][]> keys = rows.Cast<object>().Select(r => headers.Select(h => Key(h, context.For(r))).ToArray()).ToList();
            var groupRows = new List<object>[headers.Count];
            var allRows = new List<object>();

            owner.CurrentRow = rows.Count > 0 ? rows[0] : null;
            WriteBand(Find<ReportHeaderBand>(owner), context.For(owner.CurrentRow), null, null);
            for (int i = 0; i < rows.Count; i++)
            {
                int changed = i == 0 ? 0 : FirstChange(keys[i - 1], keys[i]);
                if (i > 0)
                {
                    CloseGroups(headers, footers, changed, context.For(rows[i - 1]), groupRows, allRows);
                }
                RowContext rowContext = context.For(rows[i]);
                owner.CurrentRow = rows[i];
                for (int g = changed; g < headers.Count; g++)
                {
                    groupRows[g] = new List<object>();
                    List<string> lines = WriteBand(headers[g], rowContext, null, null);
                    if (lines != null && headers[g].RepeatEveryPage)
                    {
                        openHeaders.Add(Tuple.Create(headers[g], lines));
                    }
                }
                foreach (List<object> list in groupRows)
                {
                    list.Add(rows[i]);
                }
                allRows.Add(rows[i]);
                WriteBand(detail, rowContext, null, null);
                foreach (DetailReportBand band in details)
                {
                    if (band.Visible && !Hidden(band, rowContext))
                    {
                        object source = band.DataSource;
                        IList childRows = source != null && !ReferenceEquals(source, owner.DataSource) ? Rows(source)
                            : string.IsNullOrEmpty(band.DataMember) ? new[] { rows[i] } : Rows(rowContext.Resolve(band.DataMember));
                        var fields = report.CalculatedFields.Where(f => string.Equals(f.DataMember ?? "", band.DataMember ?? "", StringComparison.OrdinalIgnoreCase));
                        WriteReport(band, new RowContext(rowContext, band.DataMember, fields, null), childRows);
                    }
                }
            }
            RowContext last = context.For(rows.Count > 0 ? rows[rows.Count - 1] : null);
            if (rows.Count > 0)
            {
                CloseGroups(headers, footers, 0, last, groupRows, allRows);
            }
            WriteBand(Find<ReportFooterBand>(owner), last, allRows, allRows);
        }

        private void CloseGroups(List<GroupHeaderBand> headers, List<GroupFooterBand> footers, int from, RowContext context, List<object>[] groupRows, List<object> allRows)
        {
            for (int g = headers.Count - 1; g >= from; g--)
            {
                WriteBand(footers.FirstOrDefault(f => f.Level == headers[g].Level), context, groupRows[g], allRows);
                openHeaders.RemoveAll(h => h.Item1 == headers[g]);
            }
        }

        private static object[] Key(GroupHeaderBand header, RowContext context)
        {
            return header.GroupFields.Select(f => context.Resolve(f.FieldName)).ToArray();
        }

        private static int FirstChange(object[][] previous, object[][] current)
        {
            for (int g = 0; g < current.Length; g++)
            {
                if (!previous[g].SequenceEqual(current[g]))
                {
                    return g;
                }
            }
            return current.Length;
        }

        private static IList Sort(IList rows, List<GroupField> fields, RowContext context)
        {
            if (fields.Count == 0)
            {
                return rows;
            }
            List<object[]> values = rows.Cast<object>().Select(r => fields.Select(f => context.For(r).Resolve(f.FieldName)).ToArray()).ToList();
            var comparer = Comparer<int>.Create((a, b) =>
            {
                for (int k = 0; k < fields.Count; k++)
                {
                    int result = Compare(values[a][k], values[b][k]);
                    if (result != 0)
                    {
                        return result;
                    }
                }
                return 0;
            });
            return Enumerable.Range(0, rows.Count).OrderBy(i => i, comparer).Select(i => rows[i]).ToList();
        }

        private static int Compare(object a, object b)
        {
            if (a == null || b == null)
            {
                return a == null ? (b == null ? 0 : -1) : 1;
            }
            if (a.GetType() == b.GetType() && a is IComparable && !(a is string))
            {
                return ((IComparable)a).CompareTo(b);
            }
            return string.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCultureIgnoreCase);
        }

        private static IList Rows(object source)
        {
            if (source == null || source is Type || source is string)
            {
                return new List<object>();
            }
            var listSource = source as IListSource;
            var items = (listSource != null ? listSource.GetList() : source) as IEnumerable;
            return items == null ? new List<object> { source } : items.Cast<object>().ToList();
        }

        private static bool Hidden(XRControl control, RowContext context)
        {
            // Only a formatting rule that sets Visible to False has any effect here. XtraReports
            // also applies the rule's other appearance settings, such as colours and fonts, and
            // this stub ignores them.
            return control.FormattingRules.Any(r => r.Formatting.Visible == DefaultBoolean.False && true.Equals(ReportExpression.Evaluate(r.Condition, context)));
        }

        private List<string> WriteBand(Band band, RowContext context, IList groupRows, IList allRows)
        {
            if (band == null || !band.Visible || Hidden(band, context))
            {
                return null;
            }
            // Only the band's Visible flag is checked after this event. Setting e.Cancel in a
            // BeforePrint handler has no effect in this stub, and the same holds for controls in
            // Collect. In XtraReports, setting Cancel keeps the band or control from printing.
            band.RaiseBeforePrint();
            if (!band.Visible)
            {
                return null;
            }
            var bookmarks = new List<Tuple<XRControl, string>>();
            List<string> lines = Render(band, context, groupRows, allRows, bookmarks);
            // Whether a page breaks depends only on the band's designed HeightF. In XtraReports,
            // controls that grow or shrink (CanGrow, CanShrink) are measured first, and the band's
            // real height is used for paging.
            if (used + band.HeightF > usable && pageHasBody)
            {
                NewPage();
            }
            pages[pages.Count - 1].AddRange(lines);
            used += band.HeightF;
            pageHasBody = true;
            foreach (Tuple<XRControl, string> mark in bookmarks)
            {
                var node = new BookmarkNode(mark.Item2, pages.Count - 1);
                BookmarkNode parent;
                if (mark.Item1.BookmarkParent != null && lastBookmarks.TryGetValue(mark.Item1.BookmarkParent, out parent))
                {
                    parent.Nodes.Add(node);
                }
                else
                {
                    document.BookmarkNodes.Add(node);
                }
                lastBookmarks[mark.Item1] = node;
            }
            return lines;
        }

        private void NewPage()
        {
            var page = new List<string>(topLines);
            page.AddRange(pageHeaderLines);
            pages.Add(page);
            used = pageHeaderHeight;
            foreach (Tuple<GroupHeaderBand, List<string>> header in openHeaders)
            {
                page.AddRange(header.Item2);
                used += header.Item1.HeightF;
            }
            pageHasBody = false;
        }

        private List<string> Render(XRControl band, RowContext context, IList groupRows, IList allRows, List<Tuple<XRControl, string>> bookmarks)
        {
            var cells = new List<Tuple<float, float, string>>();
            if (band != null)
            {
                Collect(band, 0, 0, context, groupRows, allRows, cells, bookmarks);
            }
            var lines = new List<string>();
            foreach (var row in cells.GroupBy(c => (int)Math.Round(c.Item1)).OrderBy(g => g.Key))
            {
                // Controls are laid out as plain text on a character grid. Each column is six
                // report units wide, and controls are grouped into rows by their rounded top.
                // XtraReports draws them as bricks at their exact positions, using fonts.
                var parts = row.OrderBy(c => c.Item2).Select(c => Tuple.Create((int)(c.Item2 / ColumnWidth), c.Item3.Replace("\r\n", "\n").Split('\n'))).ToList();
                int height = parts.Max(p => p.Item2.Length);
                for (int k = 0; k < height; k++)
                {
                    var line = new StringBuilder();
                    foreach (var part in parts.Where(p => k < p.Item2.Length && p.Item2[k].Length > 0))
                    {
                        line.Append(' ', Math.Max(part.Item1 - line.Length, line.Length > 0 ? 1 : 0)).Append(part.Item2[k]);
                    }
                    lines.Add(line.ToString());
                }
            }
            return lines;
        }

        private void Collect(XRControl container, float left, float top, RowContext context, IList groupRows, IList allRows, List<Tuple<float, float, string>> cells, List<Tuple<XRControl, string>> bookmarks)
        {
            foreach (XRControl control in container.Controls)
            {
                if (!control.Visible || Hidden(control, context))
                {
                    continue;
                }
                control.RaiseBeforePrint();
                float x = left + control.LocationFloat.X;
                float y = top + control.LocationFloat.Y;
                if (control is XRPanel)
                {
                    Collect(control, x, y, context, groupRows, allRows, cells, bookmarks);
                    continue;
                }
                XRBinding bookmark = control.DataBindings.FirstOrDefault(b => b.PropertyName == "Bookmark");
                object mark = bookmark == null ? null : context.Resolve(bookmark.DataMember);
                if (mark != null && bookmarks != null)
                {
                    bookmarks.Add(Tuple.Create(control, Format(bookmark.FormatString, mark)));
                }
                string text = TextOf(control, context, groupRows, allRows);
                if (control.Visible && !string.IsNullOrEmpty(text))
                {
                    cells.Add(Tuple.Create(y, x, text));
                }
            }
        }

        private static string TextOf(XRControl control, RowContext context, IList groupRows, IList allRows)
        {
            var pageInfo = control as XRPageInfo;
            if (pageInfo != null)
            {
                return string.Format(pageInfo.Format ?? "{0}", PageToken, PageCountToken);
            }
            var label = control as XRLabel;
            XRBinding binding = control.DataBindings.FirstOrDefault(b => b.PropertyName == "Text");
            if (label == null || binding == null)
            {
                return label == null ? null : label.Text;
            }
            IList rows = label.Summary == null ? null : label.Summary.Running == SummaryRunning.Group ? groupRows : allRows;
            if (rows != null)
            {
                return Format(label.Summary.FormatString ?? binding.FormatString, Summarize(label.Summary, binding.DataMember, rows, context));
            }
            object value = context.Resolve(binding.DataMember);
            return value == null ? "" : Format(binding.FormatString, value);
        }

        private static object Summarize(XRSummary summary, string path, IList rows, RowContext context)
        {
            List<object> values = rows.Cast<object>().Select(r => context.For(r).Resolve(path)).Where(v => v != null || !summary.IgnoreNullValues).ToList();
            if (summary.Func == SummaryFunc.Count)
            {
                return values.Count;
            }
            List<object> present = values.Where(v => v != null).ToList();
            if (present.Count > 0 && present.All(v => v is TimeSpan))
            {
                return new TimeSpan(present.Sum(v => ((TimeSpan)v).Ticks));
            }
            return present.Sum(v => Convert.ToDecimal(v, CultureInfo.InvariantCulture));
        }

        private static string Format(string format, object value)
        {
            return string.IsNullOrEmpty(format) ? Convert.ToString(value, CultureInfo.CurrentCulture) : string.Format(CultureInfo.CurrentCulture, format, value);
        }
    }
}
