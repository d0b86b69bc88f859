// Stands in for the DevExpress WinForms ribbon (DevExpress.XtraBars, DevExpress.XtraBars.Ribbon): only the members
// AuditaNET's forms and the framework's ribbon form call. The ribbon is a Windows Forms ToolStrip with one button per
// item link of its pages' groups; a button click, like BarItem.PerformClick, raises the item's ItemClick.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.XtraBars
{
    public enum BarItemLinkAlignment { Default, Left, Right }

    public class ItemClickEventArgs : EventArgs
    {
        public ItemClickEventArgs(BarItem item) { Item = item; }
        public BarItem Item { get; }
    }

    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    public class BarItemImageOptions
    {
        public Image Image { get; set; }
        public Image LargeImage { get; set; }
        public DevExpress.Utils.DefaultBoolean AllowGlyphSkinning { get; set; }
    }

    public class BarItem : Component
    {
        public string Caption { get; set; } = "";
        public int Id { get; set; }
        public string Name { get; set; } = "";
        public BarItemLinkAlignment Alignment { get; set; }
        public BarItemImageOptions ImageOptions { get; } = new BarItemImageOptions();
        public event ItemClickEventHandler ItemClick;

        public void PerformClick() { ItemClick?.Invoke(this, new ItemClickEventArgs(this)); }
    }

    public class BarButtonItem : BarItem { }

    public class BarEditItem : BarItem
    {
        public int EditWidth { get; set; }
    }
}

namespace DevExpress.XtraBars.Ribbon
{
    public class RibbonForm : Form
    {
        public RibbonForm() { IconOptions = new FormIconOptions(this); }
        public FormIconOptions IconOptions { get; }
    }

    public class FormIconOptions
    {
        private readonly Form form;
        public FormIconOptions(Form form) { this.form = form; }
        public Icon Icon { get => form.Icon; set { if (value != null) form.Icon = value; } }
    }

    public class RibbonPageGroup
    {
        public string Name { get; set; } = "";
        public string Text { get; set; } = "";
        public List<BarItem> ItemLinks { get; } = new List<BarItem>();
    }

    public class RibbonPage
    {
        public string Name { get; set; } = "";
        public string Text { get; set; } = "";
        public List<RibbonPageGroup> Groups { get; } = new List<RibbonPageGroup>();
    }

    public class RibbonQuickAccessToolbar
    {
        public bool ShowCustomizeItem { get; set; } = true;
    }

    public class RibbonControl : ToolStrip, ISupportInitialize
    {
        public RibbonControl() { Dock = DockStyle.Top; }
        public BarItemImageOptions ApplicationButtonImageOptions { get; } = new BarItemImageOptions();
        public BarItem ExpandCollapseItem { get; } = new BarItem();
        public BarEditItem SearchEditItem { get; } = new BarEditItem();
        public new List<BarItem> Items { get; } = new List<BarItem>();
        public List<RibbonPage> Pages { get; } = new List<RibbonPage>();
        /// <summary>
        /// ShowCustomizeItem is only stored here, while the real quick access toolbar hides its
        /// customize menu item when it is false.
        /// </summary>
        public RibbonQuickAccessToolbar Toolbar { get; } = new RibbonQuickAccessToolbar();
        public int MaxItemId { get; set; }

        public void BeginInit() { }

        /// <summary>Lays out one button for each item link of every page group.</summary>
        public void EndInit()
        {
            // Clearing first lets a second EndInit rebuild every button. Pages or links added
            // after the last EndInit get no button here, whereas the DevExpress ribbon shows them
            // as they are added.
            base.Items.Clear();
            foreach (var page in Pages)
                foreach (var group in page.Groups)
                    foreach (var item in group.ItemLinks)
                    {
                        // Only Image reaches the button. LargeImage, which DevExpress shows on
                        // large ribbon buttons, is ignored.
                        var button = new ToolStripButton(item.Caption, item.ImageOptions.Image) { Name = item.Name };
                        button.Click += (s, e) => item.PerformClick();
                        base.Items.Add(button);
                    }
        }
    }
}

namespace DevExpress.Utils
{
    public enum DefaultBoolean { True, False, Default }

    /// <summary>The images of an ImageCollection as the designer serializes them.</summary>
    [Serializable]
    public class ImageCollectionStreamer
    {
        public List<Image> Images { get; } = new List<Image>();
    }

    public class ImageCollection : Component, ISupportInitialize
    {
        public Images Images { get; } = new Images();

        public ImageCollectionStreamer ImageStream
        {
            get { var s = new ImageCollectionStreamer(); s.Images.AddRange(Images); return s; }
            set { Images.Clear(); if (value != null) Images.AddRange(value.Images); }
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    public class Images : List<Image>
    {
        /// <summary>The designer names each image; nothing here looks an image up by name.</summary>
        public void SetKeyName(int index, string name) { }
    }
}

namespace DevExpress.XtraEditors
{
    public class PanelControl : Panel, ISupportInitialize
    {
        public void BeginInit() { SuspendLayout(); }
        public void EndInit() { ResumeLayout(); }
    }
}

namespace DevExpress.XtraEditors.Repository
{
    /// <summary>The editor settings of a progress bar shown in a bar or grid cell.</summary>
    public class RepositoryItemProgressBar : Component, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
    }
}
