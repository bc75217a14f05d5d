// Stand-in for the DevComponents DotNetBar enums: only the values the project's files name.
// A value marked "unset" is the stand-in's own default.
using System;

namespace DevComponents.DotNetBar
{
	public enum eStyle { Office2010Black, VisualStudio2010Blue }

	public enum eCornerType { Square }

	public enum eDotNetBarStyle { Office2007, Metro, StyleManagerControlled }

	public enum eBorderType { None, SingleLine }

	[Flags]
	public enum eBorderSide { Left = 1, Top = 2, Bottom = 4 }

	/// <summary>None is unset: the colour is then taken from ElementColor.Color.</summary>
	public enum eColorSchemePart { None, PanelBackground, PanelBackground2, PanelBorder, PanelText, BarBackground, BarBackground2, BarDockedBorder, BarText }

	public enum eButtonColor { BlueOrb, BlueWithBackground, OrangeWithBackground }

	/// <summary>CheckBox is unset (a plain check box).</summary>
	public enum eCheckBoxStyle { CheckBox, RadioButton }

	public enum eBackgroundImagePosition { Tile, Left, BottomRight }

	public enum eShortcut { None, F2 }

	public enum eDockSide { Document }

	public enum eTabStripStyle { Metro }

	public enum eTabLayoutType { FixedWithNavigationBox }
}
