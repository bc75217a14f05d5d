// Stand-in for DevComponents DotNetBar's context-menu bar and its items, the super tooltip and
// MessageBoxEx: a ButtonItem pops up its SubItems as a ContextMenuStrip, tooltips are the
// node's or control's ordinary tooltip, and MessageBoxEx is the Windows Forms MessageBox.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
	public class BaseItem : Component
	{
		public string Name { get; set; }
		public string Text { get; set; }
		public SubItemsCollection SubItems { get; } = new SubItemsCollection();

		public event EventHandler Click;

		internal void RaiseClick()
		{
			Click?.Invoke(this, EventArgs.Empty);
		}
	}

	public class SubItemsCollection : Collection<BaseItem>
	{
		public void AddRange(BaseItem[] items)
		{
			foreach (BaseItem item in items) Add(item);
		}
	}

	public class ButtonItem : BaseItem
	{
		private ContextMenuStrip _menu;

		public bool AutoExpandOnClick { get; set; }

		/// <summary>Shows the sub-items as a menu at the given screen point; a chosen item raises its Click.</summary>
		public void Popup(Point screenLocation)
		{
			if (_menu == null) _menu = new ContextMenuStrip();
			_menu.Items.Clear();
			foreach (BaseItem sub in SubItems)
			{
				_menu.Items.Add(new ToolStripMenuItem(sub.Text, null, (s, e) => sub.RaiseClick()));
			}
			_menu.Show(screenLocation);
		}
	}

	/// <summary>Holds the popup items; not shown itself.</summary>
	public class ContextMenuBar : Control, ISupportInitialize
	{
		public ContextMenuBar()
		{
			Visible = false;
		}

		public eDockSide DockSide { get; set; }
		public SubItemsCollection Items { get; } = new SubItemsCollection();
		public bool Stretch { get; set; }
		public eDotNetBarStyle Style { get; set; }

		public void BeginInit() { }
		public void EndInit() { }
	}

	public class SuperTooltipInfo
	{
		public string BodyText { get; set; }
		public bool FooterVisible { get; set; }
		public bool HeaderVisible { get; set; }
	}

	public class SuperTooltip : Component
	{
		private ToolTip _toolTip;

		public string LicenseKey { get; set; }
		public bool PositionBelowControl { get; set; }
		public bool ShowTooltipImmediately { get; set; }

		/// <summary>Gives a tree node or a control the info's body text as its tooltip.</summary>
		public void SetSuperTooltip(object item, SuperTooltipInfo info)
		{
			string text = info?.BodyText ?? "";
			if (item is TreeNode node)
			{
				node.ToolTipText = text;
				if (node.TreeView != null) node.TreeView.ShowNodeToolTips = true;
			}
			else if (item is Control control)
			{
				if (_toolTip == null) _toolTip = new ToolTip();
				_toolTip.InitialDelay = ShowTooltipImmediately ? 0 : 500;
				_toolTip.SetToolTip(control, text);
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing) _toolTip?.Dispose();
			base.Dispose(disposing);
		}
	}

	/// <summary>The Windows Forms MessageBox under DotNetBar's name; Show returns the user's answer.</summary>
	public static class MessageBoxEx
	{
		public static bool EnableGlass { get; set; }
		public static bool UseSystemLocalizedString { get; set; }
		public static bool ButtonsDividerVisible { get; set; }

		public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
		{
			return MessageBox.Show(owner, text, caption, buttons, icon);
		}

		/// <summary>topMost has no counterpart in MessageBox; the box is modal to owner either way.</summary>
		public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, bool topMost)
		{
			return MessageBox.Show(owner, text, caption, buttons, icon, defaultButton);
		}
	}
}
