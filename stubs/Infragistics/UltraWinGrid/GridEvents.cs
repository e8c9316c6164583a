// Stands in for the event arguments, delegates and print-preview settings of Infragistics.Win.UltraWinGrid.
using System;
using System.ComponentModel;
using System.Drawing.Printing;

namespace Infragistics.Win.UltraWinGrid
{
    public delegate void InitializeLayoutEventHandler(object sender, InitializeLayoutEventArgs e);
    public delegate void InitializeRowEventHandler(object sender, InitializeRowEventArgs e);
    public delegate void CellEventHandler(object sender, CellEventArgs e);
    public delegate void DoubleClickCellEventHandler(object sender, DoubleClickCellEventArgs e);
    public delegate void InitializePrintPreviewEventHandler(object sender, CancelablePrintPreviewEventArgs e);

    public class InitializeLayoutEventArgs : EventArgs
    {
        public InitializeLayoutEventArgs(UltraGridLayout layout) { Layout = layout; }
        public UltraGridLayout Layout { get; }
    }

    public class InitializeRowEventArgs : EventArgs
    {
        public InitializeRowEventArgs(UltraGridRow row, bool reInitialize) { Row = row; ReInitialize = reInitialize; }
        public UltraGridRow Row { get; }
        /// <summary>False when the row is first made, true when its data changed afterwards.</summary>
        public bool ReInitialize { get; }
    }

    public class CellEventArgs : EventArgs
    {
        public CellEventArgs(UltraGridCell cell) { Cell = cell; }
        public UltraGridCell Cell { get; }
    }

    public class DoubleClickCellEventArgs : EventArgs
    {
        public DoubleClickCellEventArgs(UltraGridCell cell) { Cell = cell; }
        public UltraGridCell Cell { get; }
    }

    public class CancelablePrintPreviewEventArgs : CancelEventArgs
    {
        public CancelablePrintPreviewEventArgs(PrintDocument document)
        {
            PrintDocument = document;
        }

        public LogicalPageLayoutInfo DefaultLogicalPageLayoutInfo { get; } = new LogicalPageLayoutInfo();
        public PrintPreviewSettings PrintPreviewSettings { get; } = new PrintPreviewSettings();
        public PrintDocument PrintDocument { get; }
    }

    /// <summary>Page header, footer and scaling of a printed grid; "&lt;#&gt;" in header or footer is the page number.</summary>
    public class LogicalPageLayoutInfo
    {
        public string PageHeader { get; set; }
        public string PageFooter { get; set; }
        public int PageHeaderHeight { get; set; }
        public int PageFooterHeight { get; set; }
        public Appearance PageHeaderAppearance { get; set; } = new Appearance();
        public Appearance PageFooterAppearance { get; set; } = new Appearance();
        public UIElementBorderStyle PageHeaderBorderStyle { get; set; }
        public UIElementBorderStyle PageFooterBorderStyle { get; set; }
        /// <summary>Pages the grid's width is scaled to; 0 prints at full size.</summary>
        public int FitWidthToPages { get; set; }
        public ClippingOverride ClippingOverride { get; set; }
    }

    public class PrintPreviewSettings
    {
        public int DialogLeft { get; set; }
        public int DialogTop { get; set; }
        public int DialogWidth { get; set; }
        public int DialogHeight { get; set; }
        public double Zoom { get; set; } = 1.0;
    }
}
