// Stand-in for DevComponents DotNetBar's TabControl, TabControlPanel and TabItem: the control
// shows only the selected TabItem's AttachedControl, and draws a row of tabs when TabsVisible.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
	public class TabControl : Panel, ISupportInitialize
	{
		private int _selectedTabIndex;
		private bool _tabsVisible = true;

		public TabControl()
		{
			Tabs = new TabsCollection(this);
			SetStyle(ControlStyles.ResizeRedraw, true);
			Padding = new Padding(0, StripHeight, 0, 0);
		}

		public TabsCollection Tabs { get; }
		public bool CanReorderTabs { get; set; }
		public Font SelectedTabFont { get; set; }
		public eTabStripStyle Style { get; set; }
		public eTabLayoutType TabLayoutType { get; set; }

		public bool TabsVisible
		{
			get { return _tabsVisible; }
			set { _tabsVisible = value; Padding = new Padding(0, StripHeight, 0, 0); Invalidate(); }
		}

		/// <summary>May be set before the tabs are added; it takes effect once that tab is there.</summary>
		public int SelectedTabIndex
		{
			get { return _selectedTabIndex; }
			set { _selectedTabIndex = value; ShowSelected(); }
		}

		private int StripHeight => _tabsVisible ? Font.Height + 8 : 0;

		internal void ShowSelected()
		{
			for (int i = 0; i < Tabs.Count; i++)
			{
				Control c = Tabs[i].AttachedControl;
				if (c == null) continue;
				c.Visible = i == _selectedTabIndex;
				if (c.Visible) c.BringToFront();
			}
			Invalidate();
		}

		public void BeginInit() { }

		public void EndInit()
		{
			ShowSelected();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			if (!_tabsVisible) return;
			int x = 0;
			for (int i = 0; i < Tabs.Count; i++)
			{
				Font f = i == _selectedTabIndex && SelectedTabFont != null ? SelectedTabFont : Font;
				int w = TextRenderer.MeasureText(Tabs[i].Text ?? "", f).Width + 16;
				var r = new Rectangle(x, 0, w, StripHeight);
				Tabs[i].Bounds = r;
				if (i == _selectedTabIndex) e.Graphics.FillRectangle(SystemBrushes.Window, r);
				e.Graphics.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height - 1);
				TextRenderer.DrawText(e.Graphics, Tabs[i].Text ?? "", f, r, ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
				x += w;
			}
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			if (!_tabsVisible) return;
			for (int i = 0; i < Tabs.Count; i++)
				if (Tabs[i].Bounds.Contains(e.Location)) SelectedTabIndex = i;
		}
	}

	public class TabsCollection : Collection<TabItem>
	{
		private readonly TabControl _owner;

		internal TabsCollection(TabControl owner)
		{
			_owner = owner;
		}

		protected override void InsertItem(int index, TabItem item)
		{
			base.InsertItem(index, item);
			item.Owner = _owner;
			_owner.ShowSelected();
		}
	}

	public class TabItem : Component
	{
		private Control _attachedControl;

		public TabItem() { }

		public TabItem(IContainer container)
		{
			container?.Add(this);
		}

		public string Name { get; set; }
		public string Text { get; set; }

		/// <summary>The control shown while this tab is selected.</summary>
		public Control AttachedControl
		{
			get { return _attachedControl; }
			set { _attachedControl = value; Owner?.ShowSelected(); }
		}

		internal TabControl Owner { get; set; }
		internal Rectangle Bounds { get; set; }
	}

	public class TabControlPanel : PanelEx
	{
		public TabItem TabItem { get; set; }
	}
}
