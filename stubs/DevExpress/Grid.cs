// Stand-in for the DevExpress WinForms grid (GridControl with a WinExplorerView) that frmSolvavo
// uses, on plain WinForms panels. Only the members the program calls; it is not the DevExpress
// suite.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;

namespace DevExpress.Data
{
    public enum ColumnSortOrder { None, Ascending, Descending }
}

namespace DevExpress.XtraGrid.Columns
{
    public class OptionsColumn
    {
        public bool ReadOnly { get; set; }
    }

    public class GridColumn
    {
        public string FieldName { get; set; }
        public string Name { get; set; }
        public bool Visible { get; set; }
        public int VisibleIndex { get; set; }
        public ColumnSortOrder SortOrder { get; set; }
        public OptionsColumn OptionsColumn { get; } = new OptionsColumn();

        internal object GetValue(object row)
        {
            return row == null ? null : TypeDescriptor.GetProperties(row)[FieldName].GetValue(row);
        }

        internal void SetValue(object row, object value)
        {
            TypeDescriptor.GetProperties(row)[FieldName].SetValue(row, value);
        }
    }

    public class GridColumnSortInfo
    {
        public GridColumnSortInfo(GridColumn column, ColumnSortOrder sortOrder)
        {
            Column = column;
            SortOrder = sortOrder;
        }

        public GridColumn Column { get; }
        public ColumnSortOrder SortOrder { get; }
    }
}

namespace DevExpress.XtraGrid
{
    /// <summary>
    /// Hosts its main view, which shows the rows of DataSource once the grid is first shown; before
    /// that (in the form's Load) the view has no rows and no focused row.
    /// </summary>
    public class GridControl : UserControl, ISupportInitialize
    {
        private object dataSource;

        internal bool Loaded { get; private set; }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            if (Visible && !Loaded)
            {
                Loaded = true;
                MainView?.RefreshData();
            }
        }

        public object DataSource
        {
            get { return dataSource; }
            set
            {
                if (dataSource is IBindingList old)
                    old.ListChanged -= OnListChanged;
                dataSource = value;
                if (dataSource is IBindingList list)
                    list.ListChanged += OnListChanged;
                MainView?.RefreshData();
            }
        }

        public BaseView MainView { get; set; }
        public object MenuManager { get; set; }
        public List<BaseView> ViewCollection { get; } = new List<BaseView>();

        public void BeginInit() { }
        public void EndInit() { MainView?.RefreshData(); }

        private void OnListChanged(object sender, ListChangedEventArgs e)
        {
            MainView?.RefreshData();
        }
    }
}

namespace DevExpress.XtraGrid.Views.Base
{
    public class FocusedRowChangedEventArgs : EventArgs
    {
        public FocusedRowChangedEventArgs(int prevFocusedRowHandle, int focusedRowHandle)
        {
            PrevFocusedRowHandle = prevFocusedRowHandle;
            FocusedRowHandle = focusedRowHandle;
        }

        public int PrevFocusedRowHandle { get; }
        public int FocusedRowHandle { get; }
    }

    public delegate void FocusedRowChangedEventHandler(object sender, FocusedRowChangedEventArgs e);

    public abstract class BaseView : Component, ISupportInitialize
    {
        public string Name { get; set; }
        public void BeginInit() { }
        public void EndInit() { RefreshData(); }
        public abstract void RefreshData();
    }
}

namespace DevExpress.XtraGrid.Views.WinExplorer
{
    public enum WinExplorerViewStyle { Default, ExtraLarge, Large, Medium, Small, Tiles, List, Content }
    public enum IconItemSelectionMode { Press, Click }

    public class WinExplorerViewColumns
    {
        public GridColumn TextColumn { get; set; }
        public GridColumn DescriptionColumn { get; set; }
        public GridColumn CheckBoxColumn { get; set; }
        public GridColumn GroupColumn { get; set; }
        public GridColumn SmallImageColumn { get; set; }
        public GridColumn MediumImageColumn { get; set; }
        public GridColumn LargeImageColumn { get; set; }
        public GridColumn ExtraLargeImageColumn { get; set; }
    }

    public class WinExplorerViewOptionsView
    {
        private readonly Action changed;
        private WinExplorerViewStyle style;

        internal WinExplorerViewOptionsView(Action changed) { this.changed = changed; }

        public bool ShowViewCaption { get; set; }
        public bool ShowCheckBoxes { get; set; }

        public WinExplorerViewStyle Style
        {
            get { return style; }
            set { style = value; changed(); }
        }
    }

    public class WinExplorerViewStyleOptions
    {
        internal WinExplorerViewStyleOptions(int side) { ImageSize = new Size(side, side); }
        public Size ImageSize { get; set; }
        /// <summary>
        /// This setting is only stored: the description label is always shown here, while
        /// DevExpress uses it to show or hide descriptions for a style.
        /// </summary>
        public DefaultBoolean ShowDescription { get; set; }
    }

    public class WinExplorerViewOptionsViewStyles
    {
        internal readonly Dictionary<WinExplorerViewStyle, WinExplorerViewStyleOptions> ByStyle = new Dictionary<WinExplorerViewStyle, WinExplorerViewStyleOptions>
        {
            { WinExplorerViewStyle.Default, new WinExplorerViewStyleOptions(64) },
            { WinExplorerViewStyle.ExtraLarge, new WinExplorerViewStyleOptions(256) },
            { WinExplorerViewStyle.Large, new WinExplorerViewStyleOptions(96) },
            { WinExplorerViewStyle.Medium, new WinExplorerViewStyleOptions(48) },
            { WinExplorerViewStyle.Small, new WinExplorerViewStyleOptions(16) },
            { WinExplorerViewStyle.Tiles, new WinExplorerViewStyleOptions(48) },
            { WinExplorerViewStyle.List, new WinExplorerViewStyleOptions(16) },
            { WinExplorerViewStyle.Content, new WinExplorerViewStyleOptions(32) },
        };

        public WinExplorerViewStyleOptions Large { get { return ByStyle[WinExplorerViewStyle.Large]; } }
        public WinExplorerViewStyleOptions ExtraLarge { get { return ByStyle[WinExplorerViewStyle.ExtraLarge]; } }
    }

    public class WinExplorerViewOptionsBehavior
    {
        public bool Editable { get; set; } = true;
    }

    public class WinExplorerViewOptionsSelection
    {
        /// <summary>
        /// Both selection options are only stored. An item is focused on click whatever
        /// ItemSelectionMode says, and only one row is ever focused, while DevExpress focuses on
        /// press in Press mode and allows several selected rows with MultiSelect.
        /// </summary>
        public IconItemSelectionMode ItemSelectionMode { get; set; }
        public bool MultiSelect { get; set; }
    }

    /// <summary>
    /// Shows each row of the grid's data source as an item (picture, text, description and an
    /// optional check box), sorted as SortInfo says. A row handle is the row's position in that
    /// order; the focused row stays focused when the rows are sorted again.
    /// </summary>
    public class WinExplorerView : BaseView
    {
        public const int InvalidRowHandle = int.MinValue;

        private List<object> rows = new List<object>();
        private readonly List<Control> items = new List<Control>();
        private int focused = InvalidRowHandle;
        private GridControl gridControl;
        private FlowLayoutPanel panel;
        private Label caption;

        public WinExplorerView()
        {
            OptionsView = new WinExplorerViewOptionsView(ShowItems);
        }

        public List<GridColumn> Columns { get; } = new List<GridColumn>();
        public WinExplorerViewColumns ColumnSet { get; } = new WinExplorerViewColumns();
        /// <summary>
        /// Adding entries does not re-sort; the order changes only at the next RefreshData, while
        /// DevExpress re-sorts as soon as sort info changes.
        /// </summary>
        public List<GridColumnSortInfo> SortInfo { get; } = new List<GridColumnSortInfo>();
        public WinExplorerViewOptionsView OptionsView { get; }
        public WinExplorerViewOptionsViewStyles OptionsViewStyles { get; } = new WinExplorerViewOptionsViewStyles();
        public WinExplorerViewOptionsBehavior OptionsBehavior { get; } = new WinExplorerViewOptionsBehavior();
        public WinExplorerViewOptionsSelection OptionsSelection { get; } = new WinExplorerViewOptionsSelection();
        /// <summary>
        /// Rows are never grouped here, whatever GroupCount and ColumnSet.GroupColumn say, while
        /// DevExpress groups the items.
        /// </summary>
        public int GroupCount { get; set; }
        public string ViewCaption { get; set; }
        public int ViewCaptionHeight { get; set; } = 20;
        public event FocusedRowChangedEventHandler FocusedRowChanged;

        public GridControl GridControl
        {
            get { return gridControl; }
            set { gridControl = value; RefreshData(); }
        }

        public int DataRowCount { get { return rows.Count; } }

        public int FocusedRowHandle
        {
            get { return focused; }
            set { Focus(rows.Count == 0 ? InvalidRowHandle : Math.Max(0, Math.Min(value, rows.Count - 1))); }
        }

        public object GetRow(int rowHandle)
        {
            return rowHandle >= 0 && rowHandle < rows.Count ? rows[rowHandle] : null;
        }

        public void SetRowCellValue(int rowHandle, GridColumn column, object value)
        {
            object row = GetRow(rowHandle);
            column.SetValue(row, value);
            RefreshData();
        }

        public void DeleteRow(int rowHandle)
        {
            object row = GetRow(rowHandle);
            if (row == null)
                return;
            ((IList)gridControl.DataSource).Remove(row);
            RefreshData();
        }

        /// <summary>
        /// Reads the data source again and sorts it. Rows keep their last order where the sort
        /// keys tie, and new rows come after them in the source's order.
        /// </summary>
        public override void RefreshData()
        {
            var source = ((gridControl != null && gridControl.Loaded ? gridControl.DataSource as IList : null) ?? new object[0]).Cast<object>().ToList();
            object focusedRow = GetRow(focused);
            var ordered = rows.Where(source.Contains).Concat(source.Where(r => !rows.Contains(r))).ToList();
            foreach (GridColumnSortInfo sort in Enumerable.Reverse(SortInfo))
            {
                ordered = sort.SortOrder == ColumnSortOrder.Descending
                    ? ordered.OrderByDescending(sort.Column.GetValue, Comparer<object>.Default).ToList()
                    : ordered.OrderBy(sort.Column.GetValue, Comparer<object>.Default).ToList();
            }
            int previous = focused;
            rows = ordered;
            focused = rows.IndexOf(focusedRow);
            if (focused < 0)
                focused = rows.Count == 0 ? InvalidRowHandle : Math.Max(0, Math.Min(previous, rows.Count - 1));
            ShowItems();
            if (GetRow(focused) != focusedRow)
                FocusedRowChanged?.Invoke(this, new FocusedRowChangedEventArgs(previous, focused));
        }

        private void Focus(int rowHandle)
        {
            if (rowHandle == focused)
                return;
            int previous = focused;
            focused = rowHandle;
            PaintFocus();
            FocusedRowChanged?.Invoke(this, new FocusedRowChangedEventArgs(previous, focused));
        }

        private void PaintFocus()
        {
            for (int i = 0; i < items.Count; i++)
                items[i].BackColor = i == focused ? SystemColors.Highlight : SystemColors.Window;
            if (focused >= 0 && focused < items.Count)
                panel.ScrollControlIntoView(items[focused]);
        }

        private GridColumn ImageColumn(WinExplorerViewStyle style)
        {
            switch (style)
            {
                case WinExplorerViewStyle.Small:
                case WinExplorerViewStyle.List:
                    return ColumnSet.SmallImageColumn;
                case WinExplorerViewStyle.Large:
                    return ColumnSet.LargeImageColumn;
                case WinExplorerViewStyle.ExtraLarge:
                    return ColumnSet.ExtraLargeImageColumn;
                default:
                    return ColumnSet.MediumImageColumn;
            }
        }

        private void ShowItems()
        {
            if (gridControl == null)
                return;
            if (panel == null)
            {
                panel = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true, BackColor = SystemColors.Window };
                caption = new Label { Dock = DockStyle.Top, Font = new Font(Control.DefaultFont, FontStyle.Bold), TextAlign = ContentAlignment.MiddleLeft };
                gridControl.Controls.Add(panel);
                gridControl.Controls.Add(caption);
            }
            caption.Visible = OptionsView.ShowViewCaption;
            caption.Text = ViewCaption;
            caption.Height = ViewCaptionHeight;

            WinExplorerViewStyle style = OptionsView.Style;
            Size imageSize = OptionsViewStyles.ByStyle[style].ImageSize;
            bool sideBySide = style == WinExplorerViewStyle.List || style == WinExplorerViewStyle.Tiles
                || style == WinExplorerViewStyle.Content || style == WinExplorerViewStyle.Small;
            panel.SuspendLayout();
            foreach (Control old in items)
                old.Dispose();
            items.Clear();
            foreach (object row in rows)
                items.Add(CreateItem(row, ImageColumn(style), imageSize, sideBySide));
            panel.Controls.AddRange(items.ToArray());
            PaintFocus();
            panel.ResumeLayout();
        }

        private Control CreateItem(object row, GridColumn imageColumn, Size imageSize, bool sideBySide)
        {
            var item = new FlowLayoutPanel
            {
                AutoSize = true,
                FlowDirection = sideBySide ? FlowDirection.LeftToRight : FlowDirection.TopDown,
                WrapContents = false,
                Margin = new Padding(4)
            };
            if (OptionsView.ShowCheckBoxes && ColumnSet.CheckBoxColumn != null)
            {
                var check = new CheckBox { AutoSize = true, Checked = Convert.ToBoolean(ColumnSet.CheckBoxColumn.GetValue(row)) };
                check.CheckedChanged += (s, e) => ColumnSet.CheckBoxColumn.SetValue(row, check.Checked);
                item.Controls.Add(check);
            }
            item.Controls.Add(new PictureBox { Size = imageSize, SizeMode = PictureBoxSizeMode.Zoom, Image = imageColumn?.GetValue(row) as Image });
            int textWidth = sideBySide ? 300 : Math.Max(imageSize.Width, 100);
            item.Controls.Add(new Label { AutoSize = true, MaximumSize = new Size(textWidth, 0), Font = caption.Font, Text = Convert.ToString(ColumnSet.TextColumn?.GetValue(row)) });
            item.Controls.Add(new Label { AutoSize = true, MaximumSize = new Size(textWidth, 0), Text = Convert.ToString(ColumnSet.DescriptionColumn?.GetValue(row)) });
            // Items can be focused only by a mouse click on them. Unlike DevExpress, this stub has
            // no keyboard navigation between items.
            EventHandler click = (s, e) => FocusedRowHandle = rows.IndexOf(row);
            item.Click += click;
            foreach (Control part in item.Controls)
            {
                if (!(part is CheckBox))
                    part.Click += click;
            }
            return item;
        }
    }
}
