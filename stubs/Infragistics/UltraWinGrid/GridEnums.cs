// Stands in for the enums of Infragistics.Win.UltraWinGrid (the values the forms set).
namespace Infragistics.Win.UltraWinGrid
{
    /// <summary>
    /// These enums hold fewer members than the Infragistics ones: ViewStyle here lacks MultiBand,
    /// and CellClickAction lacks Edit and CellSelect.
    /// </summary>
    public enum Activation { AllowEdit, ActivateOnly, NoEdit, Disabled }
    public enum AllowAddNew { Default, Yes, No }
    public enum AllowRowSummaries { Default, False, True }
    public enum AutoResizeColumnWidthOptions { None, IncludeHeader }
    public enum ButtonDisplayStyle { Default, Always, WhenRowIsActive }
    public enum CellClickAction { Default, RowSelect, EditAndSelectText }
    public enum ClippingOverride { Default, Yes }
    public enum ColumnAutoSizeMode { Default, AllRowsInBand }
    public enum ColumnStyle { Default, DropDownList, Button, DropDownValidate, EditButton, TriStateCheckBox }
    public enum FixedHeaderIndicator { Default, Button }
    public enum HeaderClickAction { Default, SortMulti, SortSingle }
    public enum PerformAutoSizeType { None, VisibleRows }
    public enum RowLayoutStyle { None, ColumnLayout }
    public enum ScrollBounds { ScrollToLastItem, ScrollToFill }
    public enum ScrollStyle { Default, Immediate }
    public enum Scrollbars { Default, Vertical }
    public enum SelectType { Default, None, Single, Extended }
    public enum SiblingRow { Next, Previous }
    public enum SortIndicator { None, Ascending, Descending }
    public enum TabNavigation { Default, NextControl }
    public enum ViewStyle { Default, SingleBand }
    public enum ViewStyleBand { Default, OutlookGroupBy }
}
