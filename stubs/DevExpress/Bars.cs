// Stand-in for the DevExpress WinForms bars (BarManager, Bar, bar items, dock controls) that
// frmSolvavo uses, on plain WinForms tool strips. Only the members the program calls; it is not
// the DevExpress suite.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraBars
{
    public enum BarDockStyle { None, Left, Top, Right, Bottom, Standalone }
    public enum BarCanDockStyle { Floating = 1, Left = 2, Top = 4, Right = 8, Bottom = 16, Standalone = 32, All = 63 }
    public enum BarItemLinkAlignment { Default, Left, Right }
    public enum BarItemPaintStyle { Standard, Caption, CaptionInMenu, CaptionGlyph }

    /// <summary>
    /// These settings are only stored in this stub and change nothing on screen, while DevExpress
    /// applies them to link highlighting and glyph sizes.
    /// </summary>
    public class BarManagerProperties
    {
        public bool AllowLinkLighting { get; set; }
        public Size DefaultGlyphSize { get; set; }
        public Size DefaultLargeGlyphSize { get; set; }
    }

    public class BarAndDockingController : Component, ISupportInitialize
    {
        public BarAndDockingController(IContainer container) { container.Add(this); }
        public BarManagerProperties PropertiesBar { get; } = new BarManagerProperties();
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class ItemClickEventArgs : EventArgs
    {
        public ItemClickEventArgs(BarItem item) { Item = item; }
        public BarItem Item { get; }
    }

    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    public class BarItem : Component
    {
        private ToolStripItem shown;
        private string caption;
        private bool enabled = true;

        public string Caption
        {
            get { return caption; }
            set { caption = value; if (shown != null) shown.Text = value; }
        }

        public bool Enabled
        {
            get { return enabled; }
            set { enabled = value; if (shown != null) shown.Enabled = value; }
        }

        public Image Glyph { get; set; }
        public Image LargeGlyph { get; set; }
        public int Id { get; set; }
        public string Name { get; set; }
        public Utils.SuperToolTip SuperTip { get; set; }
        public BarItemPaintStyle PaintStyle { get; set; }
        public BarItemLinkAlignment Alignment { get; set; }
        public StringAlignment TextAlignment { get; set; }
        public event ItemClickEventHandler ItemClick;

        /// <summary>The tool strip item that shows this bar item in its bar.</summary>
        internal ToolStripItem Show()
        {
            shown = CreateItem();
            shown.Name = Name;
            shown.Text = caption;
            shown.Enabled = enabled;
            shown.ToolTipText = SuperTip?.ToString();
            if (Alignment == BarItemLinkAlignment.Right)
                shown.Alignment = ToolStripItemAlignment.Right;
            shown.Click += (s, e) => ItemClick?.Invoke(this, new ItemClickEventArgs(this));
            return shown;
        }

        protected virtual ToolStripItem CreateItem()
        {
            return new ToolStripLabel();
        }
    }

    public class BarButtonItem : BarItem
    {
        protected override ToolStripItem CreateItem()
        {
            return new ToolStripButton(null, Glyph)
            {
                ImageScaling = ToolStripItemImageScaling.None,
                TextImageRelation = TextImageRelation.ImageAboveText
            };
        }
    }

    public class BarStaticItem : BarItem { }

    public class BarEditItem : BarItem
    {
        public RepositoryItem Edit { get; set; }
        public object EditValue { get; set; }
        public int Width { get; set; } = 100;

        protected override ToolStripItem CreateItem()
        {
            // This stub can only show a RepositoryItemZoomTrackBar, and any other repository item
            // makes the cast throw; DevExpress bar edit items accept other editors.
            var editor = ((RepositoryItemZoomTrackBar)Edit).CreateEditor(EditValue, Width);
            return new ToolStripControlHost(editor);
        }
    }

    public class LinkPersistInfo
    {
        public LinkPersistInfo(BarItem item) { Item = item; }
        public BarItem Item { get; }
    }

    public class BarOptions
    {
        public bool AllowQuickCustomization { get; set; }
        public bool DrawDragBorder { get; set; }
        public bool UseWholeRow { get; set; }
    }

    public class Bar
    {
        public string BarName { get; set; }
        public string Text { get; set; }
        public int DockCol { get; set; }
        public int DockRow { get; set; }
        public int Offset { get; set; }
        public BarDockStyle DockStyle { get; set; }
        public BarCanDockStyle CanDockStyle { get; set; }
        public List<LinkPersistInfo> LinksPersistInfo { get; } = new List<LinkPersistInfo>();
        public BarOptions OptionsBar { get; } = new BarOptions();
    }

    public class BarDockControl : Panel { }

    /// <summary>
    /// Once initialized, each dock control shows one tool strip with the items of the bars docked
    /// on its side, in row and column order.
    /// </summary>
    public class BarManager : Component, ISupportInitialize
    {
        public BarManager(IContainer container) { container.Add(this); }

        public List<Bar> Bars { get; } = new List<Bar>();
        public List<BarDockControl> DockControls { get; } = new List<BarDockControl>();
        public List<BarItem> Items { get; } = new List<BarItem>();
        public List<RepositoryItem> RepositoryItems { get; } = new List<RepositoryItem>();
        public Form Form { get; set; }
        public int MaxItemId { get; set; }
        public Bar StatusBar { get; set; }

        public void BeginInit() { }

        /// <summary>
        /// Bars are laid out only here, once. Bars or links added after EndInit never reach the
        /// tool strips, while DevExpress shows such changes as they are made.
        /// </summary>
        public void EndInit()
        {
            foreach (BarDockControl dock in DockControls)
            {
                var strip = new ToolStrip { Dock = DockStyle.Fill, GripStyle = ToolStripGripStyle.Hidden };
                foreach (Bar bar in Bars.Where(b => b.DockStyle.ToString() == dock.Dock.ToString()).OrderBy(b => b.DockRow).ThenBy(b => b.DockCol))
                {
                    if (strip.Items.Count > 0)
                        strip.Items.Add(new ToolStripSeparator());
                    foreach (LinkPersistInfo link in bar.LinksPersistInfo)
                        strip.Items.Add(link.Item.Show());
                }
                if (strip.Items.Count == 0)
                    continue;
                dock.Controls.Add(strip);
                dock.Height = Math.Max(dock.Height, strip.PreferredSize.Height);
            }
        }
    }
}
