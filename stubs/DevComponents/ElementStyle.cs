// Stand-in for DevComponents' ElementStyle: the look a DotNetBar control reads (colours, border,
// gradient). Colours named by a colour-scheme part are the matching system colours.
using System.ComponentModel;
using System.Drawing;

namespace DevComponents.DotNetBar
{
	public class ElementStyle : Component
	{
		public string Name { get; set; }
		public string Class { get; set; } = "";
		public eCornerType CornerType { get; set; }
		public Color TextColor { get; set; } = Color.Empty;
		public ElementColor BackColor1 { get; } = new ElementColor();
		public ElementColor BackColor2 { get; } = new ElementColor();
		public ElementColor BorderColor { get; } = new ElementColor();
		public ElementColor ForeColor { get; } = new ElementColor();
		public eBorderType Border { get; set; }
		/// <summary>0 (no flag set) draws all four sides.</summary>
		public eBorderSide BorderSide { get; set; }
		public int GradientAngle { get; set; }
		public StringAlignment Alignment { get; set; }
		public eBackgroundImagePosition BackgroundImagePosition { get; set; }
	}

	/// <summary>A colour given directly or by a part of the colour scheme.</summary>
	public class ElementColor
	{
		public Color Color { get; set; } = Color.Empty;
		public eColorSchemePart ColorSchemePart { get; set; }

		/// <summary>The colour to paint with; Color.Empty when neither is set.</summary>
		public Color Resolve()
		{
			if (!Color.IsEmpty) return Color;
			switch (ColorSchemePart)
			{
				case eColorSchemePart.PanelBackground: return SystemColors.Control;
				case eColorSchemePart.PanelBackground2: return SystemColors.ControlLight;
				case eColorSchemePart.BarBackground: return SystemColors.Control;
				case eColorSchemePart.BarBackground2: return SystemColors.ControlLight;
				case eColorSchemePart.PanelBorder:
				case eColorSchemePart.BarDockedBorder: return SystemColors.ControlDark;
				case eColorSchemePart.PanelText:
				case eColorSchemePart.BarText: return SystemColors.ControlText;
				default: return Color.Empty;
			}
		}
	}
}
