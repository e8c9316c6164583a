// Stands in for Infragistics.Win.UltraWinGrid.UltraGrid: the grid with active row, selection, cell events and print preview.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGrid : UltraGridBase
    {
        public event DoubleClickCellEventHandler DoubleClickCell;
        public event CellEventHandler ClickCellButton;
        /// <summary>Raised while a cell is being changed, before the new value is stored.</summary>
        public event CellEventHandler CellChange;
        public event EventHandler AfterRowActivate;
        public event InitializeRowEventHandler InitializeRow;
        public event InitializePrintPreviewEventHandler InitializePrintPreview;

        public DefaultableBoolean UseFlatMode { get; set; }

        public Selected Selected { get { EnsureBound(); return SelectedField; } }

        public UltraGridRow ActiveRow
        {
            get { EnsureBound(); return ActiveRowField; }
            set { SetActiveRow(value); }
        }

        internal override void RaiseInitializeRow(InitializeRowEventArgs e) { InitializeRow?.Invoke(this, e); }
        internal override void RaiseCellChange(UltraGridCell cell) { CellChange?.Invoke(this, new CellEventArgs(cell)); }
        internal override void RaiseClickCellButton(UltraGridCell cell) { ClickCellButton?.Invoke(this, new CellEventArgs(cell)); }
        internal override void RaiseDoubleClickCell(UltraGridCell cell) { DoubleClickCell?.Invoke(this, new DoubleClickCellEventArgs(cell)); }
        internal override void RaiseAfterRowActivate() { AfterRowActivate?.Invoke(this, EventArgs.Empty); }

        /// <summary>Holds back redrawing and relayout until the matching EndUpdate.</summary>
        public void BeginUpdate()
        {
            UpdateCount++;
            SuspendLayout();
        }

        public void EndUpdate()
        {
            if (UpdateCount > 0) UpdateCount--;
            ResumeLayout();
            if (UpdateCount == 0) LayoutChanged();
            Invalidate();
        }

        /// <summary>Shows the grid's lines in a print preview dialog, after InitializePrintPreview has set it up.</summary>
        public void PrintPreview()
        {
            EnsureBound();
            if (UpdateCount == 0) RefreshDisplay();
            var document = new PrintDocument();
            var args = new CancelablePrintPreviewEventArgs(document);
            InitializePrintPreview?.Invoke(this, args);
            if (args.Cancel) return;
            var printer = new GridPrinter(this, args.DefaultLogicalPageLayoutInfo);
            document.BeginPrint += printer.BeginPrint;
            document.PrintPage += printer.PrintPage;
            using (var dialog = new PrintPreviewDialog())
            {
                var s = args.PrintPreviewSettings;
                dialog.Document = document;
                if (s.DialogWidth > 0 && s.DialogHeight > 0)
                {
                    dialog.StartPosition = FormStartPosition.Manual;
                    dialog.SetBounds(s.DialogLeft, s.DialogTop, s.DialogWidth, s.DialogHeight);
                }
                if (s.Zoom > 0) dialog.PrintPreviewControl.Zoom = s.Zoom;
                dialog.ShowDialog(FindForm());
            }
        }

        /// <summary>Draws the shown lines page by page, scaled to the page width, with page header and footer.</summary>
        private sealed class GridPrinter
        {
            private readonly UltraGrid grid;
            private readonly LogicalPageLayoutInfo info;
            private List<Entry> lines;
            private int next, page;

            public GridPrinter(UltraGrid grid, LogicalPageLayoutInfo info)
            {
                this.grid = grid;
                this.info = info;
            }

            public void BeginPrint(object sender, PrintEventArgs e)
            {
                lines = grid.Entries.ToList();
                next = 0;
                page = 0;
            }

            public void PrintPage(object sender, PrintPageEventArgs e)
            {
                page++;
                var g = e.Graphics;
                var bounds = e.MarginBounds;
                float top = bounds.Top, bottom = bounds.Bottom;
                if (!string.IsNullOrEmpty(info.PageHeader))
                {
                    int h = info.PageHeaderHeight > 0 ? info.PageHeaderHeight : 25;
                    DrawBox(g, info.PageHeader, new RectangleF(bounds.Left, top, bounds.Width, h), info.PageHeaderAppearance, info.PageHeaderBorderStyle);
                    top += h + 4;
                }
                if (!string.IsNullOrEmpty(info.PageFooter))
                {
                    int h = info.PageFooterHeight > 0 ? info.PageFooterHeight : 25;
                    bottom -= h;
                    DrawBox(g, info.PageFooter, new RectangleF(bounds.Left, bottom, bounds.Width, h), info.PageFooterAppearance, info.PageFooterBorderStyle);
                    bottom -= 4;
                }

                var bands = grid.DisplayLayout.Bands;
                var rootCols = bands.Count > 0 && grid.BandColumns.ContainsKey(bands[0]) ? grid.BandColumns[bands[0]] : new List<UltraGridColumn>();
                float total = Math.Max(1, rootCols.Sum(c => c.Width));
                // Columns are scaled to fit at most FitWidthToPages page widths, but they are all
                // drawn on the same page, so a value above 1 can run them past the right margin;
                // the Infragistics grid spreads the columns across that many pages instead.
                float scale = info.FitWidthToPages > 0 ? Math.Min(1f, bounds.Width * info.FitWidthToPages / total) : 1f;
                using (var font = new Font(grid.Font.FontFamily, grid.Font.SizeInPoints * scale))
                using (var bold = new Font(font, FontStyle.Bold))
                {
                    float lineHeight = font.GetHeight(g) + 4;
                    DrawLine(g, rootCols.Select(c => c.Header.Caption).ToList(), rootCols, bounds.Left, top, scale, lineHeight, bold, SystemBrushes.Control);
                    top += lineHeight;
                    while (next < lines.Count && top + lineHeight <= bottom)
                    {
                        var line = lines[next++];
                        var band = line.HeaderBand ?? line.Row.Band;
                        var cols = grid.BandColumns.ContainsKey(band) ? grid.BandColumns[band] : new List<UltraGridColumn>();
                        var texts = line.HeaderBand != null
                            ? cols.Select(c => c.Header.Caption).ToList()
                            : cols.Select(c => line.Row.Cells[c].Hidden ? "" : FormatValue(line.Row.GetValue(c), c)).ToList();
                        var back = line.Row?.PeekAppearance?.BackColor ?? Color.Empty;
                        using (var brush = new SolidBrush(back.IsEmpty ? Color.White : back))
                            DrawLine(g, texts, rootCols, bounds.Left, top, scale, lineHeight, line.HeaderBand != null ? bold : font, line.HeaderBand != null ? SystemBrushes.Control : brush);
                        top += lineHeight;
                    }
                }
                e.HasMorePages = next < lines.Count;
            }

            private void DrawLine(Graphics g, List<string> texts, List<UltraGridColumn> widths, float left, float top, float scale, float height, Font font, Brush back)
            {
                float x = left;
                for (int i = 0; i < widths.Count; i++)
                {
                    var r = new RectangleF(x, top, widths[i].Width * scale, height);
                    g.FillRectangle(back, r);
                    g.DrawRectangle(Pens.Silver, r.X, r.Y, r.Width, r.Height);
                    if (i < texts.Count)
                        using (var format = new StringFormat { Trimming = StringTrimming.EllipsisCharacter, FormatFlags = StringFormatFlags.NoWrap, LineAlignment = StringAlignment.Center })
                            g.DrawString(texts[i], font, Brushes.Black, r, format);
                    x += r.Width;
                }
            }

            private void DrawBox(Graphics g, string text, RectangleF r, Appearance a, UIElementBorderStyle border)
            {
                text = text.Replace("<#>", page.ToString());
                var font = a.FontData.Apply(grid.Font);
                var format = new StringFormat { LineAlignment = StringAlignment.Center };
                format.Alignment = a.TextHAlign == HAlign.Center ? StringAlignment.Center : a.TextHAlign == HAlign.Right ? StringAlignment.Far : StringAlignment.Near;
                g.DrawString(text, font, Brushes.Black, r, format);
                if (border != UIElementBorderStyle.Default)
                    using (var pen = new Pen(Color.Black) { DashStyle = border == UIElementBorderStyle.Dotted ? System.Drawing.Drawing2D.DashStyle.Dot : System.Drawing.Drawing2D.DashStyle.Solid })
                        g.DrawRectangle(pen, r.X, r.Y, r.Width, r.Height);
            }
        }
    }
}
