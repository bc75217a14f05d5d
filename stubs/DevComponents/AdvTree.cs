// Stand-in for DevComponents.AdvTree: a multi-column tree made of a Windows Forms TreeView (whose
// nodes are the Node class) under a strip of column headers. Cells(0) is the node's own text;
// Cells(1) and on fill the next columns. Setting Node.Checked, in code or by a click, raises
// AfterCheck once; FindNodeByName/FindNodeByText search the whole tree.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevComponents.DotNetBar;

namespace DevComponents.AdvTree
{
	public delegate void AdvTreeCellEventHandler(object sender, AdvTreeCellEventArgs e);
	public delegate void AdvTreeNodeCancelEventHandler(object sender, AdvTreeNodeCancelEventArgs e);
	public delegate void TreeNodeMouseEventHandler(object sender, TreeNodeMouseEventArgs e);

	public class AdvTreeCellEventArgs : EventArgs
	{
		public AdvTreeCellEventArgs(Cell cell)
		{
			Cell = cell;
		}

		public Cell Cell { get; }
	}

	public class AdvTreeNodeCancelEventArgs : CancelEventArgs
	{
		public AdvTreeNodeCancelEventArgs(Node node)
		{
			Node = node;
		}

		public Node Node { get; }
	}

	public class TreeNodeMouseEventArgs : MouseEventArgs
	{
		public TreeNodeMouseEventArgs(Node node, MouseButtons button, int clicks, int x, int y)
			: base(button, clicks, x, y, 0)
		{
			Node = node;
		}

		public Node Node { get; }
	}

	public class AdvTree : Control, ISupportInitialize
	{
		private readonly NodeView _view;
		private readonly HeaderStrip _header;
		private readonly ImageList _images = new ImageList { ColorDepth = ColorDepth.Depth32Bit, ImageSize = new Size(16, 16) };
		private readonly Dictionary<Image, int> _imageIndex = new Dictionary<Image, int>();
		private readonly List<Node> _selected = new List<Node>();
		private Node _anchor;
		private int _suppressCheck;
		private int _expandWidth = 20;
		internal Point MouseInView { get; private set; } = new Point(-1, -1);

		public AdvTree()
		{
			_view = new NodeView(this) { Dock = DockStyle.Fill, DrawMode = TreeViewDrawMode.OwnerDrawText, HideSelection = false, BorderStyle = BorderStyle.None };
			_header = new HeaderStrip(this) { Dock = DockStyle.Top, Visible = false };
			_images.Images.Add(new Bitmap(16, 16));
			_view.ImageList = _images;
			Controls.Add(_view);
			Controls.Add(_header);
			Nodes = new NodeCollection(_view.Nodes);
			Columns = new ColumnHeaderCollection(this);

			_view.DrawNode += DrawNode;
			_view.AfterCheck += (s, e) =>
			{
				if (_suppressCheck == 0 && e.Node is Node n) RaiseAfterCheck(n);
			};
			_view.BeforeExpand += (s, e) =>
			{
				if (!(e.Node is Node n)) return;
				var args = new AdvTreeNodeCancelEventArgs(n);
				BeforeExpand?.Invoke(this, args);
				e.Cancel = args.Cancel;
			};
			_view.AfterSelect += (s, e) =>
			{
				if (e.Action == TreeViewAction.ByKeyboard && e.Node is Node n) SelectOnly(n);
			};
			_view.MouseDown += (s, e) => Select(NodeAtY(e.Y), e);
			_view.MouseMove += (s, e) => MouseInView = e.Location;
			_view.MouseLeave += (s, e) => MouseInView = new Point(-1, -1);
			_view.MouseClick += (s, e) =>
			{
				Node n = NodeAtY(e.Y);
				if (n != null) NodeClick?.Invoke(this, new TreeNodeMouseEventArgs(n, e.Button, e.Clicks, e.X, e.Y));
				OnMouseClick(Translate(e));
			};
			_view.MouseDoubleClick += (s, e) => OnMouseDoubleClick(Translate(e));
			_view.Click += (s, e) => OnClick(e);
		}

		public event AdvTreeCellEventHandler AfterCheck;
		public event AdvTreeNodeCancelEventHandler BeforeExpand;
		public event TreeNodeMouseEventHandler NodeClick;
		public event MouseEventHandler ColumnHeaderMouseDown;

		public NodeCollection Nodes { get; }
		public ColumnHeaderCollection Columns { get; }
		public List<ElementStyle> Styles { get; } = new List<ElementStyle>();
		public ElementStyle NodeStyle { get; set; }
		public ElementStyle BackgroundStyle { get; } = new ElementStyle();
		public NodeConnector NodesConnector { get; set; }
		public string LicenseKey { get; set; }
		public bool MultiSelect { get; set; }
		public bool DragDropEnabled { get; set; }
		public bool DragDropNodeCopyEnabled { get; set; }
		public bool GridColumnLines { get; set; }

		/// <summary>0 hides the expand buttons and root lines.</summary>
		public int ExpandWidth
		{
			get { return _expandWidth; }
			set { _expandWidth = value; _view.ShowPlusMinus = value > 0; _view.ShowRootLines = value > 0; }
		}

		public string PathSeparator
		{
			get { return _view.PathSeparator; }
			set { _view.PathSeparator = value; }
		}

		/// <summary>The selected nodes still in this tree, in the order they were selected.</summary>
		public ReadOnlyCollection<Node> SelectedNodes
		{
			get { return _selected.Where(n => n.TreeView == _view).ToList().AsReadOnly(); }
		}

		public void BeginUpdate() { _view.BeginUpdate(); }
		public void EndUpdate() { _view.EndUpdate(); }

		public Node FindNodeByName(string name)
		{
			return AllNodes(Nodes).FirstOrDefault(n => n.Name == name);
		}

		public Node FindNodeByText(string text)
		{
			return AllNodes(Nodes).FirstOrDefault(n => n.Text == text);
		}

		public void BeginInit() { }
		public void EndInit() { }

		protected override void OnBackColorChanged(EventArgs e)
		{
			base.OnBackColorChanged(e);
			_view.BackColor = BackColor;
		}

		private static IEnumerable<Node> AllNodes(NodeCollection nodes)
		{
			foreach (Node n in nodes)
			{
				yield return n;
				foreach (Node d in AllNodes(n.Nodes)) yield return d;
			}
		}

		internal void RaiseAfterCheck(Node n)
		{
			AfterCheck?.Invoke(this, new AdvTreeCellEventArgs(n.Cells[0]));
		}

		/// <summary>Sets a node's check without the view raising AfterCheck itself.</summary>
		internal void SetCheckedQuietly(Action set)
		{
			_suppressCheck++;
			try { set(); }
			finally { _suppressCheck--; }
		}

		/// <summary>Called when a node (and its sub-tree) joins this tree.</summary>
		internal void Attach(Node n)
		{
			RegisterImage(n);
			if (n.CheckBoxVisible) _view.CheckBoxes = true;
			foreach (Node child in n.Nodes) Attach(child);
		}

		internal void RegisterImage(Node n)
		{
			if (n.Image == null) { n.ImageIndex = n.SelectedImageIndex = 0; return; }
			if (!_imageIndex.TryGetValue(n.Image, out int index))
			{
				_images.Images.Add(n.Image);
				index = _images.Images.Count - 1;
				_imageIndex[n.Image] = index;
			}
			n.ImageIndex = n.SelectedImageIndex = index;
		}

		internal void CheckBoxShown()
		{
			_view.CheckBoxes = true;
		}

		internal void ColumnsChanged()
		{
			_header.Height = Font.Height + 6;
			_header.Visible = Columns.Count > 0;
			_header.Invalidate();
			_view.Invalidate();
		}

		/// <summary>Index of the column under x (view coordinates), or -1.</summary>
		internal int ColumnAt(int x)
		{
			int left = 0;
			for (int i = 0; i < Columns.Count; i++)
			{
				int w = Columns[i].Width.Absolute;
				if (x >= left && x < left + w) return i;
				left += w;
			}
			return Columns.Count == 0 ? 0 : -1;
		}

		internal Node NodeAtY(int y)
		{
			return AllNodes(Nodes).FirstOrDefault(n => n.IsVisible && n.Bounds.Top <= y && y < n.Bounds.Bottom);
		}

		internal void RaiseColumnHeaderMouseDown(MouseEventArgs e)
		{
			int index = ColumnAt(e.X);
			if (index >= 0 && index < Columns.Count) Columns[index].IsMouseDown = true;
			try { ColumnHeaderMouseDown?.Invoke(this, e); }
			finally { foreach (ColumnHeader c in Columns) c.IsMouseDown = false; }
		}

		private void SelectOnly(Node n)
		{
			_selected.Clear();
			_selected.Add(n);
			_anchor = n;
			_view.Invalidate();
		}

		private void Select(Node n, MouseEventArgs e)
		{
			if (n == null) return;
			bool ctrl = (ModifierKeys & Keys.Control) != 0, shift = (ModifierKeys & Keys.Shift) != 0;
			if (MultiSelect && ctrl)
			{
				if (!_selected.Remove(n)) _selected.Add(n);
				_anchor = n;
			}
			else if (MultiSelect && shift && _anchor != null && _anchor.TreeView == _view)
			{
				List<Node> shown = AllNodes(Nodes).Where(x => x.IsVisible).ToList();
				int a = shown.IndexOf(_anchor), b = shown.IndexOf(n);
				_selected.Clear();
				for (int i = Math.Min(a, b); i <= Math.Max(a, b); i++) if (i >= 0) _selected.Add(shown[i]);
			}
			else if (!(e.Button == MouseButtons.Right && _selected.Contains(n)))
			{
				SelectOnly(n);
			}
			_view.SelectedNode = n;
			_view.Invalidate();
		}

		private MouseEventArgs Translate(MouseEventArgs e)
		{
			return new MouseEventArgs(e.Button, e.Clicks, e.X + _view.Left, e.Y + _view.Top, e.Delta);
		}

		private void DrawNode(object sender, DrawTreeNodeEventArgs e)
		{
			if (!(e.Node is Node node) || e.Bounds.Width <= 0 || e.Bounds.Height <= 0)
			{
				e.DrawDefault = true;
				return;
			}
			Graphics g = e.Graphics;
			Font font = node.NodeFont ?? _view.Font;
			bool selected = _selected.Contains(node);
			Color fore = NodeStyle != null && !NodeStyle.TextColor.IsEmpty ? NodeStyle.TextColor : _view.ForeColor;
			const TextFormatFlags flags = TextFormatFlags.Left | TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine | TextFormatFlags.EndEllipsis | TextFormatFlags.NoPrefix;

			int textWidth = TextRenderer.MeasureText(g, node.Text, font).Width + 2;
			int firstRight = Columns.Count > 0 ? Columns[0].Width.Absolute : e.Bounds.X + textWidth;
			var first = new Rectangle(e.Bounds.X, e.Bounds.Y, Math.Max(0, Math.Min(textWidth, firstRight - e.Bounds.X)), e.Bounds.Height);
			if (selected) g.FillRectangle(SystemBrushes.Highlight, first);
			TextRenderer.DrawText(g, node.Text, font, first, selected ? SystemColors.HighlightText : fore, flags);

			int left = firstRight;
			for (int i = 1; i < Columns.Count; i++)
			{
				int w = Columns[i].Width.Absolute;
				if (i < node.Cells.Count)
					TextRenderer.DrawText(g, node.Cells[i].Text, font, new Rectangle(left + 2, e.Bounds.Y, Math.Max(0, w - 4), e.Bounds.Height), fore, flags);
				left += w;
			}
		}

		private sealed class NodeView : TreeView
		{
			internal NodeView(AdvTree owner)
			{
				Owner = owner;
			}

			internal AdvTree Owner { get; }
		}

		internal static AdvTree OwnerOf(TreeView view)
		{
			return (view as NodeView)?.Owner;
		}

		/// <summary>The strip of column headers above the nodes.</summary>
		private sealed class HeaderStrip : Control
		{
			private readonly AdvTree _owner;

			internal HeaderStrip(AdvTree owner)
			{
				_owner = owner;
				SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint, true);
			}

			protected override void OnPaint(PaintEventArgs e)
			{
				e.Graphics.FillRectangle(SystemBrushes.Control, ClientRectangle);
				int left = 0;
				foreach (ColumnHeader c in _owner.Columns)
				{
					var r = new Rectangle(left, 0, c.Width.Absolute, Height);
					TextRenderer.DrawText(e.Graphics, c.Text ?? "", Font, new Rectangle(r.X + 4, r.Y, Math.Max(0, r.Width - 8), r.Height), SystemColors.ControlText,
						TextFormatFlags.Left | TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine | TextFormatFlags.EndEllipsis);
					e.Graphics.DrawLine(SystemPens.ControlDark, r.Right - 1, 2, r.Right - 1, Height - 3);
					left += c.Width.Absolute;
				}
				e.Graphics.DrawLine(SystemPens.ControlDark, 0, Height - 1, Width, Height - 1);
			}

			protected override void OnMouseDown(MouseEventArgs e)
			{
				base.OnMouseDown(e);
				_owner.RaiseColumnHeaderMouseDown(e);
			}
		}
	}

	/// <summary>A tree node: a Windows Forms TreeNode with cells, an image and DotNetBar's extra keys.</summary>
	public class Node : TreeNode
	{
		private NodeCollection _nodes;
		private Image _image;
		private bool _checkBoxVisible;

		public Node()
		{
			Cells = new CellCollection(this);
			Cells.Add(new Cell(this));
		}

		/// <summary>Cells(0) is this node's text; the others fill the columns after the first.</summary>
		public CellCollection Cells { get; }

		public new NodeCollection Nodes => _nodes ?? (_nodes = new NodeCollection(base.Nodes));

		public new Node Parent => base.Parent as Node;

		public string TagString { get; set; }
		public string DataKeyString { get; set; }

		public Image Image
		{
			get { return _image; }
			set { _image = value; TreeControl?.RegisterImage(this); }
		}

		public bool CheckBoxVisible
		{
			get { return _checkBoxVisible; }
			set { _checkBoxVisible = value; if (value) TreeControl?.CheckBoxShown(); }
		}

		/// <summary>A change raises the tree's AfterCheck once, whether made in code or by a click.</summary>
		public new bool Checked
		{
			get { return base.Checked; }
			set
			{
				if (base.Checked == value) return;
				AdvTree tree = TreeControl;
				if (tree == null)
				{
					base.Checked = value;
					return;
				}
				tree.SetCheckedQuietly(() => base.Checked = value);
				tree.RaiseAfterCheck(this);
			}
		}

		public bool Expanded
		{
			get { return IsExpanded; }
			set { if (value) Expand(); else Collapse(); }
		}

		internal AdvTree TreeControl => AdvTree.OwnerOf(TreeView);
	}

	public class NodeCollection : IEnumerable<Node>
	{
		private readonly TreeNodeCollection _inner;

		internal NodeCollection(TreeNodeCollection inner)
		{
			_inner = inner;
		}

		public int Count => _inner.Count;

		public Node this[int index] => (Node)_inner[index];

		public int Add(Node node)
		{
			int index = _inner.Add(node);
			node.TreeControl?.Attach(node);
			return index;
		}

		public void Remove(Node node)
		{
			if (node != null) _inner.Remove(node);
		}

		public void RemoveAt(int index)
		{
			_inner.RemoveAt(index);
		}

		public void Clear()
		{
			_inner.Clear();
		}

		/// <summary>Orders the nodes by their text.</summary>
		public void Sort()
		{
			Sort((a, b) => string.Compare(a.Text, b.Text, StringComparison.CurrentCulture));
		}

		internal void Sort(Comparison<Node> comparison)
		{
			List<Node> sorted = this.OrderBy(n => n, Comparer<Node>.Create(comparison)).ToList();
			if (sorted.SequenceEqual(this)) return;
			_inner.Clear();
			foreach (Node n in sorted) _inner.Add(n);
		}

		public IEnumerator<Node> GetEnumerator()
		{
			return _inner.Cast<Node>().ToList().GetEnumerator();
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return GetEnumerator();
		}
	}

	/// <summary>A cell of a node: Cells(0) stands for the node's own text.</summary>
	public class Cell
	{
		private readonly bool _isNodeText;
		private string _text;

		public Cell(string text)
		{
			_text = text;
		}

		internal Cell(Node node)
		{
			_isNodeText = true;
			Parent = node;
		}

		public Node Parent { get; internal set; }

		public string Text
		{
			get { return _isNodeText ? Parent.Text : _text; }
			set
			{
				if (_isNodeText) { Parent.Text = value; return; }
				_text = value;
				Parent?.TreeView?.Invalidate();
			}
		}

		/// <summary>True while the mouse is over this cell's row and column.</summary>
		public bool IsMouseOver
		{
			get
			{
				AdvTree tree = Parent?.TreeControl;
				if (tree == null || tree.NodeAtY(tree.MouseInView.Y) != Parent) return false;
				return tree.ColumnAt(tree.MouseInView.X) == Parent.Cells.IndexOf(this);
			}
		}
	}

	public class CellCollection : Collection<Cell>
	{
		private readonly Node _owner;

		internal CellCollection(Node owner)
		{
			_owner = owner;
		}

		protected override void InsertItem(int index, Cell item)
		{
			item.Parent = _owner;
			base.InsertItem(index, item);
			_owner.TreeView?.Invalidate();
		}
	}

	public class ColumnHeader
	{
		private string _text;
		private bool _descending;

		public ColumnHeader()
		{
			Width = new ColumnWidth(this);
		}

		public string Name { get; set; }

		public string Text
		{
			get { return _text; }
			set { _text = value; Tree?.ColumnsChanged(); }
		}

		public ColumnWidth Width { get; }

		/// <summary>True while the mouse button is down on this header (during ColumnHeaderMouseDown).</summary>
		public bool IsMouseDown { get; internal set; }

		internal AdvTree Tree { get; set; }

		/// <summary>Orders the tree's top nodes by this column's cells, ascending then descending on each call.</summary>
		public void Sort()
		{
			if (Tree == null) return;
			int index = Tree.Columns.IndexOf(this);
			bool descending = _descending;
			Tree.Nodes.Sort((a, b) =>
			{
				int r = string.Compare(CellText(a, index), CellText(b, index), StringComparison.CurrentCulture);
				return descending ? -r : r;
			});
			_descending = !_descending;
		}

		private static string CellText(Node n, int index)
		{
			return index < n.Cells.Count ? n.Cells[index].Text : "";
		}
	}

	public class ColumnWidth
	{
		private readonly ColumnHeader _column;
		private int _absolute = 100;

		internal ColumnWidth(ColumnHeader column)
		{
			_column = column;
		}

		/// <summary>Width in pixels.</summary>
		public int Absolute
		{
			get { return _absolute; }
			set { _absolute = Math.Max(0, value); _column.Tree?.ColumnsChanged(); }
		}
	}

	public class ColumnHeaderCollection : Collection<ColumnHeader>
	{
		private readonly AdvTree _owner;

		internal ColumnHeaderCollection(AdvTree owner)
		{
			_owner = owner;
		}

		protected override void InsertItem(int index, ColumnHeader item)
		{
			item.Tree = _owner;
			base.InsertItem(index, item);
			_owner.ColumnsChanged();
		}

		protected override void RemoveItem(int index)
		{
			this[index].Tree = null;
			base.RemoveItem(index);
			_owner.ColumnsChanged();
		}

		protected override void ClearItems()
		{
			foreach (ColumnHeader c in this) c.Tree = null;
			base.ClearItems();
			_owner.ColumnsChanged();
		}
	}

	/// <summary>The lines between nodes; the colour is kept as given (the TreeView draws its own lines).</summary>
	public class NodeConnector
	{
		public Color LineColor { get; set; }
	}
}
