// Stand-in for DevExpress.XtraBars (not the real DevExpress library).
// A BarManager shows its bars with plain WinForms: a bar docked at the top becomes a MenuStrip,
// a bar docked at the bottom a StatusStrip. The strips are made when the manager has a form and
// is not between BeginInit and EndInit, and they follow later changes (links added or cleared,
// captions, glyphs, Enabled, Down). Clicking an item raises its ItemClick with the manager as
// sender and PressedLink set to the clicked link.

using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraBars
{
    /// <summary>
    /// Only Top and Bottom exist here, so a bar cannot float or dock left or right; DevExpress's
    /// BarDockStyle also has None, Left, Right and Standalone.
    /// </summary>
    public enum BarDockStyle
    {
        Top,
        Bottom
    }

    /// <summary>
    /// Only Bottom exists here, and Bar.CanDockStyle is merely stored; in DevExpress this is a set
    /// of flags that limits where the bar may be docked.
    /// </summary>
    public enum BarCanDockStyle
    {
        Bottom
    }

    public enum BarButtonStyle
    {
        Default,
        Check
    }

    public enum BarItemLinkAlignment
    {
        Default,
        Right
    }

    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    /// <summary>
    /// Carries only Item, unlike DevExpress's ItemClickEventArgs, which also has a Link property;
    /// in this stub the clicked link is reachable only through the sending BarManager's PressedLink
    /// during the handler.
    /// </summary>
    public class ItemClickEventArgs : EventArgs
    {
        private readonly BarItem item;

        internal ItemClickEventArgs(BarItem item)
        {
            this.item = item;
        }

        public BarItem Item
        {
            get { return item; }
        }
    }

    public class BarAppearanceOptions
    {
        public bool UseBackColor { get; set; }
        public bool UseForeColor { get; set; }
    }

    public class BarAppearance
    {
        private readonly BarAppearanceOptions options = new BarAppearanceOptions();

        public Color BackColor { get; set; }
        public Color ForeColor { get; set; }

        public BarAppearanceOptions Options
        {
            get { return options; }
        }
    }

    // Kept only; the strips always fill their row.
    public class BarOptions
    {
        public bool AllowQuickCustomization { get; set; }
        public bool DrawDragBorder { get; set; }
        public bool MultiLine { get; set; }
        public bool UseWholeRow { get; set; }
    }

    // Placeholder the designer puts on the form; the strips are docked on the form itself.
    public class BarDockControl : Control
    {
    }

    internal enum StripContext
    {
        Menu,
        Status
    }

    // A Bar or a BarSubItem: something that holds links.
    internal interface ILinkOwner
    {
        BarManager OwnerManager { get; }
        void LinksChanged();
    }

    public class BarItemLink
    {
        private readonly BarItem item;
        private bool beginGroup;

        internal BarItemLink(BarItem item, ILinkOwner owner)
        {
            this.item = item;
            Owner = owner;
        }

        internal ILinkOwner Owner { get; set; }

        public BarItem Item
        {
            get { return item; }
        }

        // A separator is drawn before the link.
        public bool BeginGroup
        {
            get { return beginGroup; }
            set
            {
                if (beginGroup == value) return;
                beginGroup = value;
                if (Owner != null) Owner.LinksChanged();
            }
        }
    }

    public class BarItemLinkCollection : IEnumerable<BarItemLink>
    {
        private readonly List<BarItemLink> links = new List<BarItemLink>();
        private readonly ILinkOwner owner;

        internal BarItemLinkCollection(ILinkOwner owner)
        {
            this.owner = owner;
        }

        public int Count
        {
            get { return links.Count; }
        }

        public BarItemLink this[int index]
        {
            get { return links[index]; }
        }

        internal BarItemLink Add(BarItem item)
        {
            BarItemLink link = new BarItemLink(item, owner);
            links.Add(link);
            owner.LinksChanged();
            return link;
        }

        internal void Clear()
        {
            foreach (BarItemLink link in links) link.Owner = null;
            links.Clear();
            owner.LinksChanged();
        }

        public IEnumerator<BarItemLink> GetEnumerator()
        {
            return links.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    public class LinkPersistInfo
    {
        private readonly BarItem item;

        public LinkPersistInfo(BarItem item)
        {
            this.item = item;
        }

        internal BarItem Item
        {
            get { return item; }
        }
    }

    // Adding a LinkPersistInfo adds a link to its owner; Clear forgets the infos and leaves the
    // links.
    public class LinksInfo : Collection<LinkPersistInfo>
    {
        private readonly BarItemLinkCollection links;

        internal LinksInfo(BarItemLinkCollection links)
        {
            this.links = links;
        }

        public void AddRange(LinkPersistInfo[] infos)
        {
            foreach (LinkPersistInfo info in infos) Add(info);
        }

        protected override void InsertItem(int index, LinkPersistInfo info)
        {
            base.InsertItem(index, info);
            if (info != null && info.Item != null) links.Add(info.Item);
        }
    }

    public abstract class BarItem
    {
        private readonly List<ToolStripItem> strips = new List<ToolStripItem>();
        private string caption;
        private Image glyph;
        private bool enabled = true;
        private BarItemLinkAlignment alignment;

        public event ItemClickEventHandler ItemClick;

        internal BarManager Manager { get; set; }

        public int Id { get; set; }
        public string Name { get; set; }
        public object Tag { get; set; }

        public string Caption
        {
            get { return caption; }
            set
            {
                caption = value;
                foreach (ToolStripItem strip in Strips()) strip.Text = value;
            }
        }

        public Image Glyph
        {
            get { return glyph; }
            set
            {
                glyph = value;
                foreach (ToolStripItem strip in Strips()) strip.Image = value;
            }
        }

        public bool Enabled
        {
            get { return enabled; }
            set
            {
                enabled = value;
                foreach (ToolStripItem strip in Strips()) strip.Enabled = value;
            }
        }

        public BarItemLinkAlignment Alignment
        {
            get { return alignment; }
            set
            {
                alignment = value;
                foreach (ToolStripItem strip in Strips()) strip.Alignment = StripAlignment();
            }
        }

        internal List<ToolStripItem> Strips()
        {
            strips.RemoveAll(s => s.IsDisposed);
            return new List<ToolStripItem>(strips);
        }

        internal ToolStripItemAlignment StripAlignment()
        {
            return alignment == BarItemLinkAlignment.Right ? ToolStripItemAlignment.Right : ToolStripItemAlignment.Left;
        }

        // Makes the WinForms item that shows this link.
        internal abstract ToolStripItem CreateStrip(BarItemLink link, StripContext context, int depth);

        // Fills in the common parts and keeps the item up to date from now on.
        internal ToolStripItem Attach(ToolStripItem strip, BarItemLink link, bool clickable)
        {
            strip.Text = caption;
            strip.Image = glyph;
            strip.Enabled = enabled;
            strip.Alignment = StripAlignment();
            if (clickable) strip.Click += delegate { OnLinkClick(link); };
            strip.Disposed += delegate { strips.Remove(strip); };
            strips.Add(strip);
            return strip;
        }

        internal virtual void BeforeClick()
        {
        }

        internal void OnLinkClick(BarItemLink link)
        {
            if (!enabled) return;
            BeforeClick();
            BarManager manager = Manager;
            if (manager == null && link != null && link.Owner != null) manager = link.Owner.OwnerManager;
            BarItemLink previous = null;
            if (manager != null)
            {
                previous = manager.PressedLink;
                manager.PressedLink = link;
            }
            try
            {
                ItemClickEventHandler handler = ItemClick;
                if (handler != null) handler(manager != null ? (object)manager : this, new ItemClickEventArgs(this));
            }
            finally
            {
                if (manager != null) manager.PressedLink = previous;
            }
        }
    }

    public class BarButtonItem : BarItem
    {
        private BarButtonStyle buttonStyle;
        private bool down;

        public BarButtonItem()
        {
        }

        public BarButtonItem(BarManager manager, string caption)
        {
            Caption = caption;
            if (manager != null) manager.Items.Add(this);
        }

        public BarButtonStyle ButtonStyle
        {
            get { return buttonStyle; }
            set
            {
                buttonStyle = value;
                UpdateChecked();
            }
        }

        // Pressed state; shown as a check mark when ButtonStyle is Check.
        public bool Down
        {
            get { return down; }
            set
            {
                down = value;
                UpdateChecked();
            }
        }

        private bool IsChecked
        {
            get { return down && buttonStyle == BarButtonStyle.Check; }
        }

        private void UpdateChecked()
        {
            foreach (ToolStripItem strip in Strips())
            {
                ToolStripMenuItem menuItem = strip as ToolStripMenuItem;
                if (menuItem != null) menuItem.Checked = IsChecked;
                ToolStripButton button = strip as ToolStripButton;
                if (button != null) button.Checked = IsChecked;
            }
        }

        internal override void BeforeClick()
        {
            if (buttonStyle == BarButtonStyle.Check) Down = !down;
        }

        internal override ToolStripItem CreateStrip(BarItemLink link, StripContext context, int depth)
        {
            if (context == StripContext.Menu)
            {
                ToolStripMenuItem menuItem = new ToolStripMenuItem();
                menuItem.Checked = IsChecked;
                return Attach(menuItem, link, true);
            }
            ToolStripButton button = new ToolStripButton();
            button.Checked = IsChecked;
            return Attach(button, link, true);
        }
    }

    public class BarStaticItem : BarItem
    {
        private StringAlignment textAlignment;

        public StringAlignment TextAlignment
        {
            get { return textAlignment; }
            set
            {
                textAlignment = value;
                foreach (ToolStripItem strip in Strips()) strip.TextAlign = StripTextAlign();
            }
        }

        private ContentAlignment StripTextAlign()
        {
            switch (textAlignment)
            {
                case StringAlignment.Center: return ContentAlignment.MiddleCenter;
                case StringAlignment.Far: return ContentAlignment.MiddleRight;
                default: return ContentAlignment.MiddleLeft;
            }
        }

        internal override ToolStripItem CreateStrip(BarItemLink link, StripContext context, int depth)
        {
            ToolStripLabel label;
            if (context == StripContext.Status)
            {
                ToolStripStatusLabel statusLabel = new ToolStripStatusLabel();
                statusLabel.BorderSides = ToolStripStatusLabelBorderSides.Right;
                statusLabel.BorderStyle = Border3DStyle.Etched;
                label = statusLabel;
            }
            else
            {
                label = new ToolStripLabel();
            }
            label.TextAlign = StripTextAlign();
            return Attach(label, link, true);
        }
    }

    public class BarSubItem : BarItem, ILinkOwner
    {
        private const int MaxDepth = 16;
        private readonly BarItemLinkCollection itemLinks;
        private readonly LinksInfo linksPersistInfo;

        public BarSubItem()
        {
            itemLinks = new BarItemLinkCollection(this);
            linksPersistInfo = new LinksInfo(itemLinks);
        }

        public BarItemLinkCollection ItemLinks
        {
            get { return itemLinks; }
        }

        public LinksInfo LinksPersistInfo
        {
            get { return linksPersistInfo; }
        }

        public BarItemLink AddItem(BarItem item)
        {
            return itemLinks.Add(item);
        }

        public void ClearLinks()
        {
            itemLinks.Clear();
        }

        BarManager ILinkOwner.OwnerManager
        {
            get { return Manager; }
        }

        // Rebuilds the drop-down of every place this menu is shown.
        void ILinkOwner.LinksChanged()
        {
            foreach (ToolStripItem strip in Strips())
            {
                ToolStripDropDownItem dropDown = strip as ToolStripDropDownItem;
                if (dropDown != null) BarManager.Fill(dropDown.DropDownItems, itemLinks, StripContext.Menu, 1);
            }
        }

        internal override ToolStripItem CreateStrip(BarItemLink link, StripContext context, int depth)
        {
            ToolStripDropDownItem dropDown = context == StripContext.Menu
                ? (ToolStripDropDownItem)new ToolStripMenuItem()
                : new ToolStripDropDownButton();
            Attach(dropDown, link, false);
            if (depth < MaxDepth) BarManager.Fill(dropDown.DropDownItems, itemLinks, StripContext.Menu, depth + 1);
            return dropDown;
        }
    }

    public class Bar : ILinkOwner
    {
        private readonly BarAppearance appearance = new BarAppearance();
        private readonly BarOptions optionsBar = new BarOptions();
        private readonly BarItemLinkCollection links;
        private readonly LinksInfo linksPersistInfo;
        private BarDockStyle dockStyle;
        private ToolStrip strip;

        public Bar()
        {
            links = new BarItemLinkCollection(this);
            linksPersistInfo = new LinksInfo(links);
        }

        internal BarManager Manager { get; set; }

        public BarAppearance Appearance
        {
            get { return appearance; }
        }

        public BarOptions OptionsBar
        {
            get { return optionsBar; }
        }

        public LinksInfo LinksPersistInfo
        {
            get { return linksPersistInfo; }
        }

        public string BarName { get; set; }
        public string Text { get; set; }
        /// <summary>
        /// DockCol and DockRow are only stored and do not order the strips, unlike DevExpress,
        /// where they set the bar's column and row within its dock.
        /// </summary>
        public int DockCol { get; set; }
        public int DockRow { get; set; }
        public BarCanDockStyle CanDockStyle { get; set; }

        public BarDockStyle DockStyle
        {
            get { return dockStyle; }
            set
            {
                dockStyle = value;
                ((ILinkOwner)this).LinksChanged();
            }
        }

        BarManager ILinkOwner.OwnerManager
        {
            get { return Manager; }
        }

        void ILinkOwner.LinksChanged()
        {
            if (Manager != null && Manager.Ready) Build();
        }

        private bool IsStatus
        {
            get { return dockStyle == BarDockStyle.Bottom || (Manager != null && Manager.StatusBar == this); }
        }

        // Makes (or remakes) this bar's strip on the manager's form.
        internal void Build()
        {
            Control form = Manager.Form;
            bool status = IsStatus;
            if (strip != null && (strip is StatusStrip) != status)
            {
                RemoveStrip();
            }
            if (strip == null)
            {
                if (status)
                {
                    StatusStrip statusStrip = new StatusStrip();
                    statusStrip.SizingGrip = false;
                    statusStrip.LayoutStyle = ToolStripLayoutStyle.HorizontalStackWithOverflow;
                    strip = statusStrip;
                }
                else
                {
                    strip = new MenuStrip();
                }
            }
            strip.Text = Text;
            strip.Name = BarName;
            // Appearance.ForeColor is kept but not applied: the main menu asks for white text,
            // which cannot be read on its light background without a skin.
            if (appearance.Options.UseBackColor)
            {
                // The system renderer fills the whole strip with BackColor, not only the items.
                strip.RenderMode = ToolStripRenderMode.System;
                strip.BackColor = appearance.BackColor;
            }
            strip.SuspendLayout();
            BarManager.Fill(strip.Items, links, status ? StripContext.Status : StripContext.Menu, 0);
            strip.ResumeLayout(true);
            if (strip.Parent != form)
            {
                if (strip.Parent != null) strip.Parent.Controls.Remove(strip);
                form.Controls.Add(strip);
            }
            Form asForm = form as Form;
            MenuStrip menuStrip = strip as MenuStrip;
            if (asForm != null && menuStrip != null && Manager.MainMenu == this) asForm.MainMenuStrip = menuStrip;
        }

        internal void RemoveStrip()
        {
            if (strip == null) return;
            BarManager.Clear(strip.Items);
            if (strip.Parent != null) strip.Parent.Controls.Remove(strip);
            Form form = Manager != null ? Manager.Form as Form : null;
            if (form != null && form.MainMenuStrip == strip) form.MainMenuStrip = null;
            strip.Dispose();
            strip = null;
        }
    }

    public class BarCollection : Collection<Bar>
    {
        private readonly BarManager manager;

        internal BarCollection(BarManager manager)
        {
            this.manager = manager;
        }

        public void AddRange(Bar[] bars)
        {
            foreach (Bar bar in bars) Add(bar);
        }

        protected override void InsertItem(int index, Bar bar)
        {
            base.InsertItem(index, bar);
            bar.Manager = manager;
            manager.Refresh();
        }
    }

    public class BarItemCollection : Collection<BarItem>
    {
        private readonly BarManager manager;

        internal BarItemCollection(BarManager manager)
        {
            this.manager = manager;
        }

        public void AddRange(BarItem[] items)
        {
            foreach (BarItem item in items) Add(item);
        }

        protected override void InsertItem(int index, BarItem item)
        {
            base.InsertItem(index, item);
            item.Manager = manager;
        }
    }

    public class BarDockControlCollection : Collection<BarDockControl>
    {
    }

    public class BarManager : Component, ISupportInitialize
    {
        private readonly BarCollection bars;
        private readonly BarItemCollection items;
        private readonly BarDockControlCollection dockControls = new BarDockControlCollection();
        private readonly RepositoryItemCollection repositoryItems = new RepositoryItemCollection();
        private Control form;
        private Bar mainMenu;
        private Bar statusBar;
        private int initCount;

        public BarManager(IContainer container)
        {
            bars = new BarCollection(this);
            items = new BarItemCollection(this);
            if (container != null) container.Add(this);
        }

        public BarCollection Bars
        {
            get { return bars; }
        }

        public BarItemCollection Items
        {
            get { return items; }
        }

        public BarDockControlCollection DockControls
        {
            get { return dockControls; }
        }

        public RepositoryItemCollection RepositoryItems
        {
            get { return repositoryItems; }
        }

        public int MaxItemId { get; set; }

        // The link whose click is being handled; Nothing outside ItemClick.
        public BarItemLink PressedLink { get; internal set; }

        public Control Form
        {
            get { return form; }
            set
            {
                if (form == value) return;
                if (form != null)
                {
                    foreach (Bar bar in bars) bar.RemoveStrip();
                }
                form = value;
                Refresh();
            }
        }

        public Bar MainMenu
        {
            get { return mainMenu; }
            set
            {
                mainMenu = value;
                Refresh();
            }
        }

        public Bar StatusBar
        {
            get { return statusBar; }
            set
            {
                statusBar = value;
                Refresh();
            }
        }

        internal bool Ready
        {
            get { return form != null && initCount == 0; }
        }

        public void BeginInit()
        {
            initCount++;
        }

        public void EndInit()
        {
            if (initCount > 0) initCount--;
            Refresh();
        }

        internal void Refresh()
        {
            if (!Ready) return;
            foreach (Bar bar in bars) bar.Build();
        }

        // Replaces the WinForms items in target by ones for the links.
        internal static void Fill(ToolStripItemCollection target, BarItemLinkCollection links, StripContext context, int depth)
        {
            Clear(target);
            foreach (BarItemLink link in links)
            {
                ToolStripItem strip = link.Item.CreateStrip(link, context, depth);
                if (link.BeginGroup && target.Count > 0)
                {
                    ToolStripSeparator separator = new ToolStripSeparator();
                    separator.Alignment = strip.Alignment;
                    target.Add(separator);
                }
                target.Add(strip);
            }
        }

        internal static void Clear(ToolStripItemCollection target)
        {
            ToolStripItem[] old = new ToolStripItem[target.Count];
            target.CopyTo(old, 0);
            target.Clear();
            foreach (ToolStripItem strip in old)
            {
                ToolStripDropDownItem dropDown = strip as ToolStripDropDownItem;
                if (dropDown != null) Clear(dropDown.DropDownItems);
                strip.Dispose();
            }
        }
    }
}
