// Stand-in for the Infragistics tab control (not served by any registry): a tab strip over pages.
// Each UltraTab shows its UltraTabPageControl below the strip; picking a tab shows its page and
// raises SelectedTabChanged and ActiveTabChanged.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTabControl
{
    public enum ViewStyle { Default, Standard, Office2003 }

    public class UltraTabPageControl : Panel
    {
        public UltraTab Tab { get; internal set; }
    }

    public class UltraTabSharedControlsPage : UltraTabPageControl { }

    public class UltraTab
    {
        internal UltraTabControl Control;
        internal TabPage Header = new TabPage();
        private UltraTabPageControl page;

        public UltraTabPageControl TabPage
        {
            get { return page; }
            set { page = value; if (value != null) value.Tab = this; }
        }

        public string Text
        {
            get { return Header.Text; }
            set { Header.Text = value; }
        }

        public int Index { get { return Control == null ? -1 : Control.Tabs.IndexOf(this); } }
    }

    public class UltraTabsCollection : IEnumerable
    {
        private readonly UltraTabControl owner;
        private readonly List<UltraTab> tabs = new List<UltraTab>();

        internal UltraTabsCollection(UltraTabControl owner) { this.owner = owner; }

        public int Count { get { return tabs.Count; } }
        public UltraTab this[int index] { get { return tabs[index]; } }
        public int IndexOf(UltraTab tab) { return tabs.IndexOf(tab); }
        public IEnumerator GetEnumerator() { return tabs.GetEnumerator(); }

        public UltraTab Add(UltraTab tab)
        {
            tabs.Add(tab);
            owner.Attach(tab);
            return tab;
        }
    }

    public class SelectedTabChangedEventArgs : EventArgs
    {
        public SelectedTabChangedEventArgs(UltraTab tab) { Tab = tab; }
        public UltraTab Tab { get; private set; }
    }

    public class ActiveTabChangedEventArgs : EventArgs
    {
        public ActiveTabChangedEventArgs(UltraTab tab) { Tab = tab; }
        public UltraTab Tab { get; private set; }
    }

    public delegate void SelectedTabChangedEventHandler(object sender, SelectedTabChangedEventArgs e);
    public delegate void ActiveTabChangedEventHandler(object sender, ActiveTabChangedEventArgs e);

    public class UltraTabControl : Control, ISupportInitialize
    {
        private readonly TabControl strip = new TabControl();
        private UltraTab selected, active;

        public UltraTabControl()
        {
            Tabs = new UltraTabsCollection(this);
            strip.Dock = DockStyle.Top;
            strip.Height = 22;
            strip.SelectedIndexChanged += delegate
            {
                if (strip.SelectedIndex >= 0) SelectedTab = Tabs[strip.SelectedIndex];
            };
            Controls.Add(strip);
        }

        public event SelectedTabChangedEventHandler SelectedTabChanged;
        public event ActiveTabChangedEventHandler ActiveTabChanged;

        public UltraTabsCollection Tabs { get; private set; }
        public UltraTabSharedControlsPage SharedControlsPage { get; set; }
        /// <summary>
        /// Appearance, ActiveTabAppearance and ViewStyle are only stored in this stub and change
        /// nothing on screen, whereas the Infragistics control draws its tabs with them.
        /// </summary>
        public Appearance Appearance { get; set; }
        public Appearance ActiveTabAppearance { get; set; }
        public ViewStyle ViewStyle { get; set; }

        /// <summary>
        /// TabsPerRow here only turns on multiline wrapping of the strip when positive; the stub
        /// does not cap how many tabs sit in one row as the Infragistics control does.
        /// </summary>
        public int TabsPerRow
        {
            get { return tabsPerRow; }
            set { tabsPerRow = value; strip.Multiline = value > 0; }
        }
        private int tabsPerRow;

        public UltraTab SelectedTab
        {
            get { return selected; }
            set
            {
                if (value == selected) return;
                selected = value;
                foreach (UltraTab tab in Tabs)
                    if (tab.TabPage != null) tab.TabPage.Visible = tab == value;
                if (value != null && strip.SelectedIndex != value.Index) strip.SelectedIndex = value.Index;
                PerformLayout();
                if (SelectedTabChanged != null) SelectedTabChanged(this, new SelectedTabChangedEventArgs(value));
                ActiveTab = value;
            }
        }

        public UltraTab ActiveTab
        {
            get { return active; }
            set
            {
                if (value == active) return;
                active = value;
                if (ActiveTabChanged != null) ActiveTabChanged(this, new ActiveTabChangedEventArgs(value));
            }
        }

        internal void Attach(UltraTab tab)
        {
            tab.Control = this;
            if (tab.TabPage != null) tab.TabPage.Visible = false;
            strip.TabPages.Add(tab.Header);
            if (selected == null) SelectedTab = tab;
        }

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            if (e.Control is UltraTabSharedControlsPage) e.Control.Visible = false;
        }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            int top = strip.DisplayRectangle.Top > 0 && strip.TabCount > 0 ? strip.DisplayRectangle.Top : strip.Height;
            strip.Height = top;
            foreach (Control c in Controls)
                if (c is UltraTabPageControl) c.SetBounds(0, top, Width, Math.Max(0, Height - top));
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}
