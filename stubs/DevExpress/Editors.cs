// Stand-in for the DevExpress WinForms editors, wait form, splash screen manager, skins and super
// tool tips that frmSolvavo uses, on plain WinForms. Only the members the program calls; it is not
// the DevExpress suite.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevExpress.XtraEditors
{
    public class XtraForm : Form { }

    public class PanelControl : Panel, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class SplitterControl : Splitter { }

    public class SimpleButton : Button
    {
        private readonly ToolTip toolTip = new ToolTip();
        public Utils.SuperToolTip SuperTip { set { toolTip.SetToolTip(this, value.ToString()); } }
    }

    /// <summary>The editor a bar edit item shows; its EditValue is the value the user chose.</summary>
    public class BaseEdit : UserControl
    {
        public object EditValue { get; set; }

        /// <summary>A tool strip sizes the editor it hosts by this; keep the size the editor was given.</summary>
        public override Size GetPreferredSize(Size proposedSize) { return Size; }
    }
}

namespace DevExpress.XtraEditors.Repository
{
    public enum ScrollThumbStyle { Rectangle, ArrowDownRight }

    public class RepositoryItem : Component, ISupportInitialize
    {
        public string Name { get; set; }
        public event EventHandler EditValueChanged;
        public void BeginInit() { }
        public void EndInit() { }
        internal void OnEditValueChanged(BaseEdit editor) { EditValueChanged?.Invoke(editor, EventArgs.Empty); }
    }

    public class RepositoryItemZoomTrackBar : RepositoryItem
    {
        public int Maximum { get; set; } = 10;
        public int Middle { get; set; }
        public ScrollThumbStyle ScrollThumbStyle { get; set; }

        /// <summary>A track bar from 0 to Maximum inside a BaseEdit that carries its position.</summary>
        internal BaseEdit CreateEditor(object value, int width)
        {
            var editor = new BaseEdit { EditValue = value, Size = new Size(width, 45) };
            var track = new TrackBar { Minimum = 0, Maximum = Maximum, Value = Convert.ToInt32(value), Dock = DockStyle.Fill };
            track.ValueChanged += (s, e) =>
            {
                editor.EditValue = track.Value;
                OnEditValueChanged(editor);
            };
            editor.Controls.Add(track);
            return editor;
        }
    }
}

namespace DevExpress.XtraWaitForm
{
    public class WaitForm : Form
    {
        public WaitForm()
        {
            FormBorderStyle = FormBorderStyle.FixedSingle;
            ControlBox = false;
            StartPosition = FormStartPosition.CenterScreen;
            ShowInTaskbar = false;
            TopMost = true;
        }
    }
}

namespace DevExpress.XtraSplashScreen
{
    public class SplashScreenManager : Component
    {
        private static Form shown;

        public SplashScreenManager(Form parentForm, Type splashFormType, bool useFadeIn, bool useFadeOut) { }

        public int ClosingDelay { get; set; }

        public static void ShowForm(Type formType, bool useFadeIn, bool useFadeOut)
        {
            CloseForm(false);
            shown = (Form)Activator.CreateInstance(formType);
            shown.Show();
            Application.DoEvents();
        }

        public static void CloseForm(bool throwExceptionIfAlreadyClosed)
        {
            if (shown == null)
            {
                if (throwExceptionIfAlreadyClosed)
                    throw new InvalidOperationException("Splash screen form was not shown.");
                return;
            }
            shown.Close();
            shown.Dispose();
            shown = null;
        }
    }
}

namespace DevExpress.Skins
{
    /// <summary>Skins only change looks; plain WinForms keeps its own.</summary>
    public static class SkinManager
    {
        public static void EnableFormSkins() { }
    }
}

namespace DevExpress.UserSkins
{
    public static class BonusSkins
    {
        public static void Register() { }
    }
}

namespace DevExpress.Utils
{
    public enum DefaultBoolean { True, False, Default }

    public class AppearanceOptions
    {
        public bool UseImage { get; set; }
    }

    public class AppearanceObject
    {
        public Image Image { get; set; }
        public AppearanceOptions Options { get; } = new AppearanceOptions();
    }

    public class ToolTipItem
    {
        public string Text { get; set; }
        public int LeftIndent { get; set; }
    }

    public class ToolTipTitleItem : ToolTipItem
    {
        public Image Image { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }

    public class SuperToolTip
    {
        public List<ToolTipItem> Items { get; } = new List<ToolTipItem>();

        /// <summary>The texts of the items, one a line, as a plain tool tip shows them.</summary>
        public override string ToString()
        {
            return string.Join(Environment.NewLine, Items.Select(i => i.Text).Where(t => !string.IsNullOrEmpty(t)));
        }
    }
}
