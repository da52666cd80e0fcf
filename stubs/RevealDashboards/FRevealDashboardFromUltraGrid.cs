// Stand-in for the quick dashboard window of BmsRevealDashboards (built on a dashboard renderer that cannot be had here):
// shows the title and the grid's visible rows and columns.
using System;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;

namespace BmsRevealDashboards.UI
{
    /// <summary>
    /// On load, copies the grid's unhidden first-band columns, in visible-position order, and its
    /// view rows into a read-only table under the title and row count; without a grid the table is
    /// empty.
    /// </summary>
    public class FRevealDashboardFromUltraGrid : Form
    {
        private readonly Label title = new Label { Dock = DockStyle.Top, Height = 32, Font = new Font(SystemFonts.DefaultFont.FontFamily, 12f, FontStyle.Bold), TextAlign = ContentAlignment.MiddleLeft };
        private readonly DataGridView rows = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false };

        public FRevealDashboardFromUltraGrid()
        {
            Name = "FRevealDashboardFromUltraGrid";
            Size = new Size(900, 600);
            StartPosition = FormStartPosition.CenterParent;
            Controls.Add(rows);
            Controls.Add(title);
        }

        public string PathToFolderForDashboards { get; set; }
        public string PathToFolderForDashboardsBackups { get; set; }
        public string PathToFolderForDashboardsTemplates { get; set; }
        public object DashboardFromAppResource { get; set; }
        public string DashboardTitle { get; set; }
        public UltraGrid Grid { get; set; }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            RefreshData();
        }

        public void RefreshData()
        {
            var table = new DataTable();
            if (Grid != null)
            {
                var columns = Grid.DisplayLayout.Bands[0].Columns.Where(c => !c.Hidden).OrderBy(c => c.Header.VisiblePosition).ToList();
                foreach (UltraGridColumn column in columns) table.Columns.Add(column.Key, typeof(object));
                foreach (UltraGridRow row in Grid.ViewRows)
                    table.Rows.Add(columns.Select(c => row.Cells[c].Value ?? DBNull.Value).ToArray());
            }
            rows.DataSource = table;
            title.Text = DashboardTitle + " (" + table.Rows.Count + " rows)";
        }
    }
}
