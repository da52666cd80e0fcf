// Stand-in for Microsoft ReportViewer (Microsoft.Reporting.WinForms): reads the RDL for real and draws the first data row plainly.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;

namespace Microsoft.Reporting.WinForms
{
    public enum ProcessingMode { Local, Remote }

    public enum ZoomMode { FullPage, PageWidth, Percent }

    public enum DisplayMode { Normal, PrintLayout }

    public enum ParameterDataType { Boolean, DateTime, Integer, Float, String }

    public class ReportParameterInfo
    {
        public string Name { get; internal set; }
        public string Prompt { get; internal set; }
        public ParameterDataType DataType { get; internal set; }
        public IList<string> Values { get; internal set; }
    }

    public class ReportParameterInfoCollection : ReadOnlyCollection<ReportParameterInfo>
    {
        internal ReportParameterInfoCollection(IList<ReportParameterInfo> list) : base(list) { }
    }

    public class ReportDataSource
    {
        public string Name { get; set; }
        public object Value { get; set; }
    }

    public class ServerReport
    {
        public string BearerToken { get; set; }
    }

    public class LocalReport
    {
        private string reportPath;
        private XDocument definition;

        public bool EnableHyperlinks { get; set; }
        public Collection<ReportDataSource> DataSources { get; } = new Collection<ReportDataSource>();

        public string ReportPath
        {
            get => reportPath;
            set
            {
                using (FileStream stream = File.OpenRead(value)) definition = XDocument.Load(stream);
                reportPath = value;
            }
        }

        internal IEnumerable<XElement> All(string name) =>
            definition == null ? Enumerable.Empty<XElement>() : definition.Descendants().Where(e => e.Name.LocalName == name);

        private static string Child(XElement parent, string name) =>
            parent.Elements().FirstOrDefault(e => e.Name.LocalName == name)?.Value;

        public ReportParameterInfoCollection GetParameters() =>
            new ReportParameterInfoCollection(All("ReportParameter").Select(p => new ReportParameterInfo
            {
                Name = (string)p.Attribute("Name"),
                Prompt = Child(p, "Prompt"),
                DataType = (ParameterDataType)Enum.Parse(typeof(ParameterDataType), Child(p, "DataType") ?? "String"),
                // Expression defaults ("=...") are not evaluated here, so they are left out.
                Values = p.Elements().Where(e => e.Name.LocalName == "DefaultValue").Descendants()
                    .Where(v => v.Name.LocalName == "Value" && !v.Value.StartsWith("=")).Select(v => v.Value).ToList()
            }).ToList());

        public IList<string> GetDataSourceNames() => All("DataSet").Select(d => (string)d.Attribute("Name")).ToList();
    }

    public class ReportViewer : Control
    {
        private DataRow row;
        private DisplayMode displayMode;

        public ReportViewer()
        {
            BackColor = Color.White;
            ResizeRedraw = true;
        }

        public LocalReport LocalReport { get; } = new LocalReport();
        public ServerReport ServerReport { get; } = new ServerReport();
        /// <summary>
        /// Remote is not served in this stub: it always draws from LocalReport, whereas
        /// ReportViewer then fetches the report from the report server.
        /// </summary>
        public ProcessingMode ProcessingMode { get; set; }
        public ZoomMode ZoomMode { get; set; }
        /// <summary>
        /// These toolbar flags are only stored; this stub draws no toolbar, whereas ReportViewer
        /// shows one with these buttons and prompt areas.
        /// </summary>
        public bool ShowBackButton { get; set; }
        public bool ShowContextMenu { get; set; }
        public bool ShowCredentialPrompts { get; set; }
        public bool ShowDocumentMapButton { get; set; }
        public bool ShowFindControls { get; set; }
        public bool ShowPageNavigationControls { get; set; }
        public bool ShowParameterPrompts { get; set; }
        public bool ShowPromptAreaButton { get; set; }
        public bool ShowRefreshButton { get; set; }
        public bool ShowStopButton { get; set; }
        public bool ShowZoomControl { get; set; }

        public void Clear()
        {
            row = null;
            Invalidate();
        }

        public void RefreshReport()
        {
            // Only the first data source is read, and only if it is a DataTable with rows;
            // ReportViewer renders the whole report from all its data sources.
            var table = LocalReport.DataSources.FirstOrDefault()?.Value as DataTable;
            row = table != null && table.Rows.Count > 0 ? table.Rows[0] : null;
            Invalidate();
        }

        public void SetDisplayMode(DisplayMode mode)
        {
            displayMode = mode;
            Invalidate();
        }

        public void ResetPageSettings() => Invalidate();

        public PageSettings GetPageSettings()
        {
            int width = Length("PageWidth", 850), height = Length("PageHeight", 1100);
            return new PageSettings
            {
                PaperSize = new PaperSize("Report", Math.Min(width, height), Math.Max(width, height)),
                Margins = Margins(),
                Landscape = width > height
            };
        }

        private Margins Margins() =>
            new Margins(Length("LeftMargin", 0), Length("RightMargin", 0), Length("TopMargin", 0), Length("BottomMargin", 0));

        private int Length(string name, int fallback)
        {
            string text = LocalReport.All(name).FirstOrDefault()?.Value.Trim();
            if (string.IsNullOrEmpty(text) || text.Length < 3) return fallback;
            double value = double.Parse(text.Substring(0, text.Length - 2), CultureInfo.InvariantCulture);
            switch (text.Substring(text.Length - 2))
            {
                case "cm": return (int)Math.Round(value * 100 / 2.54);
                case "mm": return (int)Math.Round(value * 100 / 25.4);
                case "pt": return (int)Math.Round(value * 100 / 72);
                default: return (int)Math.Round(value * 100);
            }
        }

        public DialogResult PrintDialog(PrinterSettings settings)
        {
            using (var document = new PrintDocument())
            using (var dialog = new System.Windows.Forms.PrintDialog())
            {
                document.PrinterSettings = settings;
                document.DefaultPageSettings = GetPageSettings();
                document.DefaultPageSettings.PrinterSettings = settings;
                document.PrintPage += (s, e) =>
                {
                    // Drawn on a bitmap at 1 pixel per 1/100 inch, so that the page looks as on screen.
                    using (var page = new Bitmap(e.MarginBounds.Width, e.MarginBounds.Height))
                    {
                        using (Graphics g = Graphics.FromImage(page))
                        {
                            g.Clear(Color.White);
                            Draw(g, new Rectangle(Point.Empty, page.Size));
                        }
                        e.Graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor;
                        e.Graphics.DrawImage(page, e.MarginBounds);
                    }
                };
                dialog.Document = document;
                // Mono's managed dialog preselects the default printer; the chosen one is selected once it shows.
                EventHandler preset = null;
                preset = (s, e) =>
                {
                    Form form = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.GetType().DeclaringType == typeof(CommonDialog));
                    if (form == null) return;
                    Application.Idle -= preset;
                    ComboBox printers = form.Controls.Cast<Control>().SelectMany(c => c.Controls.Cast<Control>().Prepend(c)).OfType<ComboBox>().FirstOrDefault();
                    if (printers != null && printers.Items.Contains(settings.PrinterName)) printers.SelectedItem = settings.PrinterName;
                };
                Application.Idle += preset;
                try
                {
                    DialogResult result = dialog.ShowDialog(this);
                    if (result == DialogResult.OK) document.Print();
                    return result;
                }
                finally { Application.Idle -= preset; }
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (displayMode != DisplayMode.PrintLayout || row == null)
            {
                Draw(e.Graphics, ClientRectangle);
                return;
            }
            var bounds = new Rectangle(0, 0, Length("PageWidth", 850), Length("PageHeight", 1100));
            float scale = (Width - 10f) / bounds.Width;
            // Only FullPage also fits the height; PageWidth and Percent both fit the width here,
            // whereas ReportViewer zooms Percent by its ZoomPercent.
            if (ZoomMode == ZoomMode.FullPage) scale = Math.Min(scale, (Height - 10f) / bounds.Height);
            e.Graphics.Clear(SystemColors.ControlDark);
            e.Graphics.TranslateTransform(5, 5);
            e.Graphics.ScaleTransform(scale, scale);
            e.Graphics.FillRectangle(Brushes.White, bounds);
            Margins m = Margins();
            Draw(e.Graphics, Rectangle.FromLTRB(m.Left, m.Top, bounds.Width - m.Right, bounds.Height - m.Bottom));
        }

        private void Draw(Graphics g, Rectangle bounds)
        {
            if (row == null) return;
            float y = bounds.Top;
            foreach (DataColumn column in row.Table.Columns)
            {
                if (row[column] is byte[] bytes)
                {
                    try
                    {
                        using (var image = Image.FromStream(new MemoryStream(bytes)))
                        {
                            g.DrawImage(image, bounds.Left, y, image.Width, image.Height);
                            y += image.Height;
                        }
                        continue;
                    }
                    catch (ArgumentException) { }
                }
                string text = column.ColumnName + ": " + row[column];
                g.DrawString(text, Font, Brushes.Black, bounds.Left, y);
                y += g.MeasureString(text, Font).Height;
            }
        }
    }
}
