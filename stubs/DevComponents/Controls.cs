// Stand-in for DevComponents.DotNetBar.Controls (TextBoxX, CheckBoxX, ProgressBarX) and
// DevComponents.Editors.IpAddressInput: plain Windows Forms subclasses. TextBoxX shows its
// watermark while empty and unfocused; CheckBoxX in radio style is a radio button among its
// CheckBoxX siblings; ProgressBarX paints the share Value is of Maximum, and its Text.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;

namespace DevComponents.DotNetBar.Controls
{
	public class TextBoxX : TextBox
	{
		private Label _watermark;
		private string _watermarkText;

		public ElementStyle Border { get; } = new ElementStyle();

		/// <summary>Grey hint shown while the box is empty and has no focus.</summary>
		public string WatermarkText
		{
			get { return _watermarkText; }
			set { _watermarkText = value; UpdateWatermark(); }
		}

		private void UpdateWatermark()
		{
			if (_watermark == null)
			{
				if (string.IsNullOrEmpty(_watermarkText)) return;
				_watermark = new Label { ForeColor = SystemColors.GrayText, Dock = DockStyle.Fill, Cursor = Cursors.IBeam, AutoSize = false };
				_watermark.Click += (s, e) => Focus();
				Controls.Add(_watermark);
			}
			_watermark.Text = _watermarkText;
			_watermark.BackColor = BackColor;
			_watermark.Font = Font;
			_watermark.TextAlign = Multiline ? ContentAlignment.TopLeft : ContentAlignment.MiddleLeft;
			_watermark.Visible = !string.IsNullOrEmpty(_watermarkText) && TextLength == 0 && !Focused;
		}

		protected override void OnTextChanged(EventArgs e)
		{
			base.OnTextChanged(e);
			UpdateWatermark();
		}

		protected override void OnGotFocus(EventArgs e)
		{
			base.OnGotFocus(e);
			UpdateWatermark();
		}

		protected override void OnLostFocus(EventArgs e)
		{
			base.OnLostFocus(e);
			UpdateWatermark();
		}
	}

	public class CheckBoxX : CheckBox
	{
		private eCheckBoxStyle _checkBoxStyle;

		public ElementStyle BackgroundStyle { get; } = new ElementStyle();
		public eDotNetBarStyle Style { get; set; }

		/// <summary>RadioButton: a click only ticks, and ticking unticks the other radio-style CheckBoxX of the same parent.</summary>
		public eCheckBoxStyle CheckBoxStyle
		{
			get { return _checkBoxStyle; }
			set { _checkBoxStyle = value; AutoCheck = value != eCheckBoxStyle.RadioButton; Invalidate(); }
		}

		/// <summary>"Y" when ticked, "N" when not; setting either ticks or unticks.</summary>
		public object CheckValue
		{
			get { return Checked ? "Y" : "N"; }
			set
			{
				if (Equals(value, "Y")) Checked = true;
				else if (Equals(value, "N")) Checked = false;
			}
		}

		private bool IsRadio => _checkBoxStyle == eCheckBoxStyle.RadioButton;

		protected override void OnClick(EventArgs e)
		{
			if (IsRadio) Checked = true;
			base.OnClick(e);
		}

		protected override void OnCheckedChanged(EventArgs e)
		{
			if (IsRadio && Checked && Parent != null)
			{
				foreach (Control c in Parent.Controls)
				{
					if (c != this && c is CheckBoxX other && other.IsRadio) other.Checked = false;
				}
			}
			base.OnCheckedChanged(e);
			if (IsRadio) Invalidate();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			if (!IsRadio)
			{
				base.OnPaint(e);
				return;
			}
			int box = 13;
			var glyph = new Rectangle(1, (Height - box) / 2, box, box);
			ButtonState state = (Checked ? ButtonState.Checked : ButtonState.Normal) | (Enabled ? 0 : ButtonState.Inactive);
			ControlPaint.DrawRadioButton(e.Graphics, glyph, state);
			var textRect = new Rectangle(box + 4, 0, Math.Max(0, Width - box - 4), Height);
			TextRenderer.DrawText(e.Graphics, Text, Font, textRect, Enabled ? ForeColor : SystemColors.GrayText,
				TextFormatFlags.Left | TextFormatFlags.VerticalCenter | TextFormatFlags.WordBreak);
			if (Focused && ShowFocusCues) ControlPaint.DrawFocusRectangle(e.Graphics, textRect);
		}
	}

	public class ProgressBarX : ProgressBar
	{
		private bool _textVisible;

		public ProgressBarX()
		{
			SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
		}

		public ElementStyle BackgroundStyle { get; } = new ElementStyle();
		public new eDotNetBarStyle Style { get; set; }

		/// <summary>Shows Text over the bar.</summary>
		public bool TextVisible
		{
			get { return _textVisible; }
			set { _textVisible = value; Invalidate(); }
		}

		public new int Value
		{
			get { return base.Value; }
			set { base.Value = value; Invalidate(); }
		}

		public new int Maximum
		{
			get { return base.Maximum; }
			set { base.Maximum = value; Invalidate(); }
		}

		[Browsable(true)]
		public override string Text
		{
			get { return base.Text; }
			set { base.Text = value; Invalidate(); }
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			Rectangle r = ClientRectangle;
			e.Graphics.FillRectangle(SystemBrushes.Window, r);
			int range = base.Maximum - Minimum;
			if (range > 0 && r.Width > 2)
			{
				int w = (int)((long)(r.Width - 2) * (base.Value - Minimum) / range);
				e.Graphics.FillRectangle(SystemBrushes.Highlight, 1, 1, w, r.Height - 2);
			}
			e.Graphics.DrawRectangle(SystemPens.ControlDark, 0, 0, r.Width - 1, r.Height - 1);
			if (_textVisible && !string.IsNullOrEmpty(Text))
				TextRenderer.DrawText(e.Graphics, Text, Font, r, SystemColors.ControlText, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
		}
	}
}

namespace DevComponents.Editors
{
	/// <summary>A TextBox for an IPv4 address: digits and dots only; Value is the text, Nothing when empty.</summary>
	public class IpAddressInput : TextBox, ISupportInitialize
	{
		public IpAddressInput()
		{
			MaxLength = 15;
		}

		public bool AutoOverwrite { get; set; }
		public ElementStyle BackgroundStyle { get; } = new ElementStyle();
		public InputButtonSettings ButtonFreeText { get; } = new InputButtonSettings();

		public string Value
		{
			get { string t = Text.Trim(); return t.Length == 0 ? null : t; }
			set { Text = value ?? ""; }
		}

		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			if (!char.IsControl(e.KeyChar) && !char.IsDigit(e.KeyChar) && e.KeyChar != '.') e.Handled = true;
			base.OnKeyPress(e);
		}

		public void BeginInit() { }
		public void EndInit() { }
	}

	/// <summary>Settings of the input's free-text button, kept as given.</summary>
	public class InputButtonSettings
	{
		public eShortcut Shortcut { get; set; }
		public bool Visible { get; set; }
	}
}
