// Stands in for Infragistics.Win.UltraWinGrid's layout objects: UltraGridLayout, UltraGridOverride, GroupByBox, the bands collections.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;

namespace Infragistics.Win.UltraWinGrid
{
    /// <summary>The settings of a grid and its bands; the grid reads them when it lays out its columns and rows.</summary>
    public class UltraGridLayout
    {
        internal readonly UltraGridBase Grid;
        private Appearance appearance;
        private UIElementBorderStyle borderStyle;
        private ViewStyle viewStyle;
        private Scrollbars scrollbars;
        private TabNavigation tabNavigation;

        internal UltraGridLayout(UltraGridBase grid)
        {
            Grid = grid;
            Override = new UltraGridOverride(Changed);
            Bands = new BandsCollection(this);
            BandsSerializer = new BandsSerializer(this);
        }

        internal void Changed() { Grid?.LayoutChanged(); }

        public UltraGridOverride Override { get; }
        public BandsCollection Bands { get; }
        public BandsSerializer BandsSerializer { get; }
        public GroupByBox GroupByBox { get; } = new GroupByBox();
        public ValueListsCollection ValueLists { get; } = new ValueListsCollection();

        public Appearance Appearance
        {
            get { return appearance ?? (Appearance = new Appearance()); }
            set { appearance = value; if (value != null) value.Changed = Changed; Changed(); }
        }

        public UIElementBorderStyle BorderStyle { get { return borderStyle; } set { borderStyle = value; Changed(); } }
        public DefaultableBoolean CaptionVisible { get; set; }
        public int MaxColScrollRegions { get; set; }
        public int MaxRowScrollRegions { get; set; }
        public ScrollBounds ScrollBounds { get; set; }
        public ScrollStyle ScrollStyle { get; set; }
        public Scrollbars Scrollbars { get { return scrollbars; } set { scrollbars = value; Changed(); } }
        public TabNavigation TabNavigation { get { return tabNavigation; } set { tabNavigation = value; Changed(); } }
        /// <summary>SingleBand shows the first band only.</summary>
        public ViewStyle ViewStyle { get { return viewStyle; } set { viewStyle = value; Changed(); } }
        public ViewStyleBand ViewStyleBand { get; set; }
        /// <summary>With true, columns whose header is Fixed stay at the left when scrolling.</summary>
        public bool UseFixedHeaders { get; set; }

        /// <summary>The grid as a whole, for finding the row and cell under a point.</summary>
        public UIElement UIElement { get { return new UIElement(Grid.ElementFromPoint, Grid); } }

        /// <summary>The top-level rows.</summary>
        public RowsCollection Rows { get { return Grid.Rows; } }
    }

    /// <summary>Behaviour and appearance for all rows and cells (of the layout, or of one band).</summary>
    public class UltraGridOverride
    {
        private readonly Action changed;
        private readonly Appearance[] appearances = new Appearance[10];

        internal UltraGridOverride(Action changed) { this.changed = changed; }

        private Appearance Get(int i)
        {
            if (appearances[i] == null) Set(i, new Appearance());
            return appearances[i];
        }

        private void Set(int i, Appearance value)
        {
            appearances[i] = value;
            if (value != null) value.Changed = changed;
            changed();
        }

        internal Appearance Peek(int i) { return appearances[i]; }
        internal const int Cell = 0, Row = 1, Header = 2, ActiveCell = 3, ActiveRow = 4, CardArea = 5, GroupByRow = 6, TemplateAddRow = 7, RowAlternate = 8;

        public Appearance CellAppearance { get { return Get(Cell); } set { Set(Cell, value); } }
        public Appearance RowAppearance { get { return Get(Row); } set { Set(Row, value); } }
        public Appearance HeaderAppearance { get { return Get(Header); } set { Set(Header, value); } }
        public Appearance ActiveCellAppearance { get { return Get(ActiveCell); } set { Set(ActiveCell, value); } }
        public Appearance ActiveRowAppearance { get { return Get(ActiveRow); } set { Set(ActiveRow, value); } }
        public Appearance CardAreaAppearance { get { return Get(CardArea); } set { Set(CardArea, value); } }
        public Appearance GroupByRowAppearance { get { return Get(GroupByRow); } set { Set(GroupByRow, value); } }
        public Appearance TemplateAddRowAppearance { get { return Get(TemplateAddRow); } set { Set(TemplateAddRow, value); } }
        public Appearance RowAlternateAppearance { get { return Get(RowAlternate); } set { Set(RowAlternate, value); } }

        private DefaultableBoolean allowUpdate, rowSelectors;
        private CellClickAction cellClickAction;
        private SelectType selectTypeRow;
        private UIElementBorderStyle borderStyleCell;
        private int cellPadding, rowSpacingAfter;

        public DefaultableBoolean AllowUpdate { get { return allowUpdate; } set { allowUpdate = value; changed(); } }
        public DefaultableBoolean AllowDelete { get; set; }
        public AllowAddNew AllowAddNew { get; set; }
        public DefaultableBoolean AllowRowFiltering { get; set; }
        public AllowRowSummaries AllowRowSummaries { get; set; }
        /// <summary>RowSelect: a click selects the whole row and cells are not edited.</summary>
        public CellClickAction CellClickAction { get { return cellClickAction; } set { cellClickAction = value; changed(); } }
        public HeaderClickAction HeaderClickAction { get; set; }
        public HeaderStyle HeaderStyle { get; set; }
        public ColumnAutoSizeMode ColumnAutoSizeMode { get; set; }
        public DefaultableBoolean RowSelectors { get { return rowSelectors; } set { rowSelectors = value; changed(); } }
        public SelectType SelectTypeCell { get; set; }
        public SelectType SelectTypeCol { get; set; }
        public SelectType SelectTypeRow { get { return selectTypeRow; } set { selectTypeRow = value; changed(); } }
        public UIElementBorderStyle BorderStyleCell { get { return borderStyleCell; } set { borderStyleCell = value; changed(); } }
        public UIElementBorderStyle BorderStyleRow { get; set; }
        public int CellPadding { get { return cellPadding; } set { cellPadding = value; changed(); } }
        public int RowSpacingAfter { get { return rowSpacingAfter; } set { rowSpacingAfter = value; changed(); } }
    }

    public class GroupByBox
    {
        public Appearance Appearance { get; set; } = new Appearance();
        public Appearance BandLabelAppearance { get; set; } = new Appearance();
        public Appearance PromptAppearance { get; set; } = new Appearance();
        public UIElementBorderStyle BorderStyle { get; set; }
        public bool Hidden { get; set; }
    }

    public class BandsCollection : IEnumerable<UltraGridBand>
    {
        private readonly UltraGridLayout layout;
        internal readonly List<UltraGridBand> List = new List<UltraGridBand>();

        internal BandsCollection(UltraGridLayout layout) { this.layout = layout; }

        public int Count { get { return List.Count; } }
        public UltraGridBand this[int index] { get { return List[index]; } }

        internal UltraGridBand Find(string key)
        {
            return List.Find(b => string.Equals(b.Key, key, StringComparison.OrdinalIgnoreCase));
        }

        public IEnumerator<UltraGridBand> GetEnumerator() { return List.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    /// <summary>Takes the bands the designer laid out; binding matches them to the data by key.</summary>
    public class BandsSerializer
    {
        private readonly UltraGridLayout layout;

        internal BandsSerializer(UltraGridLayout layout) { this.layout = layout; }

        public void Add(UltraGridBand band)
        {
            band.Layout = layout;
            if (band.ParentIndex >= 0 && band.ParentIndex < layout.Bands.Count)
                band.ParentBand = layout.Bands[band.ParentIndex];
            layout.Bands.List.Add(band);
            layout.Changed();
        }
    }
}
