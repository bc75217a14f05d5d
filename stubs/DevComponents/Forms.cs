// Stand-in for DevComponents DotNetBar's form, panel, label and button, and its style manager:
// plain Windows Forms controls that paint the colours and border their ElementStyle names.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
	/// <summary>A plain Form; there is no glass frame to turn on.</summary>
	public class Office2007Form : Form
	{
		public bool EnableGlass { get; set; }
	}

	/// <summary>A Panel painted from Style: BackColor1 to BackColor2 at GradientAngle, and the border.</summary>
	public class PanelEx : Panel
	{
		public PanelEx()
		{
			SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer, true);
		}

		public ElementStyle Style { get; } = new ElementStyle();
		public Color CanvasColor { get; set; } = SystemColors.Control;
		public eDotNetBarStyle ColorSchemeStyle { get; set; }

		protected override void OnPaintBackground(PaintEventArgs e)
		{
			Color c1 = Style.BackColor1.Resolve(), c2 = Style.BackColor2.Resolve();
			Rectangle r = ClientRectangle;
			if (c1.IsEmpty || r.Width <= 0 || r.Height <= 0)
			{
				base.OnPaintBackground(e);
			}
			else
			{
				if (c2.IsEmpty) c2 = c1;
				using (var b = new LinearGradientBrush(r, c1, c2, Style.GradientAngle))
					e.Graphics.FillRectangle(b, r);
			}
			if (Style.Border == eBorderType.SingleLine)
			{
				Color bc = Style.BorderColor.Resolve();
				if (bc.IsEmpty) bc = SystemColors.ControlDark;
				eBorderSide s = Style.BorderSide == 0 ? eBorderSide.Left | eBorderSide.Top | eBorderSide.Bottom : Style.BorderSide;
				using (var p = new Pen(bc))
				{
					int right = r.Right - 1, bottom = r.Bottom - 1;
					if ((s & eBorderSide.Left) != 0) e.Graphics.DrawLine(p, 0, 0, 0, bottom);
					if ((s & eBorderSide.Top) != 0) e.Graphics.DrawLine(p, 0, 0, right, 0);
					if ((s & eBorderSide.Bottom) != 0) e.Graphics.DrawLine(p, 0, bottom, right, bottom);
					if (Style.BorderSide == 0) e.Graphics.DrawLine(p, right, 0, right, bottom);
				}
			}
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			Color fore = Style.ForeColor.Resolve();
			if (string.IsNullOrEmpty(Text)) return;
			using (var sf = new StringFormat { Alignment = Style.Alignment, LineAlignment = StringAlignment.Center })
			using (var b = new SolidBrush(fore.IsEmpty ? ForeColor : fore))
				e.Graphics.DrawString(Text, Font, b, ClientRectangle, sf);
		}
	}

	/// <summary>A Label whose text sits by TextAlignment (across) and TextLineAlignment (down).</summary>
	public class LabelX : Label
	{
		private StringAlignment _textAlignment = StringAlignment.Near;
		private StringAlignment _textLineAlignment = StringAlignment.Center;

		public LabelX()
		{
			ApplyAlignment();
		}

		public ElementStyle BackgroundStyle { get; } = new ElementStyle();

		/// <summary>A Windows Forms Label wraps on its own when it is not AutoSize.</summary>
		public bool WordWrap { get; set; }

		public StringAlignment TextAlignment
		{
			get { return _textAlignment; }
			set { _textAlignment = value; ApplyAlignment(); }
		}

		public StringAlignment TextLineAlignment
		{
			get { return _textLineAlignment; }
			set { _textLineAlignment = value; ApplyAlignment(); }
		}

		public int PaddingLeft { get { return Padding.Left; } set { Padding = new Padding(value, Padding.Top, Padding.Right, Padding.Bottom); } }
		public int PaddingTop { get { return Padding.Top; } set { Padding = new Padding(Padding.Left, value, Padding.Right, Padding.Bottom); } }
		public int PaddingRight { get { return Padding.Right; } set { Padding = new Padding(Padding.Left, Padding.Top, value, Padding.Bottom); } }
		public int PaddingBottom { get { return Padding.Bottom; } set { Padding = new Padding(Padding.Left, Padding.Top, Padding.Right, value); } }

		private void ApplyAlignment()
		{
			// ContentAlignment: TopLeft = 1, each step across doubles, each step down is 16 times.
			TextAlign = (ContentAlignment)((1 << (int)_textAlignment) << (4 * (int)_textLineAlignment));
		}
	}

	/// <summary>A plain Button; its colour table and style are kept but not drawn.</summary>
	public class ButtonX : Button
	{
		public eButtonColor ColorTable { get; set; }
		public eDotNetBarStyle Style { get; set; }
		public bool AntiAlias { get; set; }
	}

	/// <summary>Holds the application's style choice; controls here draw in system colours.</summary>
	public class StyleManager : Component
	{
		public StyleManager() { }

		public StyleManager(IContainer container)
		{
			container?.Add(this);
		}

		public eStyle ManagerStyle { get; set; }
		public Color ManagerColorTint { get; set; }
		public Metro.ColorTables.MetroColorGeneratorParameters MetroColorParameters { get; set; }
	}
}

namespace DevComponents.DotNetBar.Metro.ColorTables
{
	/// <summary>The canvas and base colour the Metro colour tables are made from.</summary>
	public class MetroColorGeneratorParameters
	{
		public MetroColorGeneratorParameters(Color canvasColor, Color baseColor)
		{
			CanvasColor = canvasColor;
			BaseColor = baseColor;
		}

		public Color CanvasColor { get; }
		public Color BaseColor { get; }
	}
}
