#define CODE_ANALYSIS

using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Diagnostics.CodeAnalysis;

namespace Bribelio.WinForms
{
	[Designer(typeof (System.Windows.Forms.Design.ParentControlDesigner))]
	public class TaskPanel : UserControl
	{
		private const Int32 TopMarginInPixels = 9;
		private const Int32 HeaderMarginInPixels = 3;
		private Boolean m_isExpanded;
		private Boolean m_isCollapsible;
		private Boolean m_isHoveringOverHeader;
		private TaskPanelTheme m_theme;
		private Size m_expandedPanelSize;
		private Image m_headerImage;
		private Font m_headerFont;
		private List<Control> m_hiddenControls;

		#region Constructor
		public TaskPanel() : base()
		{
			this.InitializeComponent();

			// Double buffering with AllPaintingInWmPaint avoids flicker on hover repaints, and
			// ResizeRedraw repaints the whole control on every resize.
			this.SetStyle(ControlStyles.ContainerControl |
				ControlStyles.ResizeRedraw |
				ControlStyles.SupportsTransparentBackColor |
				ControlStyles.AllPaintingInWmPaint |
				ControlStyles.OptimizedDoubleBuffer,
				true);

			m_isExpanded = true;
			m_isCollapsible = true;
			m_isHoveringOverHeader = false;
			m_theme = new TaskPanelTheme(TaskPanelThemeStyle.ExpressSpecial);
			m_headerImage = null;
			// The header font starts as a bold copy of the control font. This control owns it and
			// disposes it.
			m_headerFont = new Font(this.Font, FontStyle.Bold);
			m_hiddenControls = new List<Control>();

			this.Padding = this.DefaultPadding;

			// Apply the desired theme's styling.
			this.Theme = m_theme.ThemeStyle;

			// Hook up events
			m_theme.ThemeChanged += this.ThemeChanged;
		}
		#endregion

		#region Event Handeling Methods
		private void TaskPanel_Load(Object sender, EventArgs e)
		{
			// This records the size at load as the height to return to when the panel expands.
			m_expandedPanelSize = this.Size;
		}

		private void TaskPanel_MouseClick(Object sender, MouseEventArgs e)
		{
			if (e == null) { return; }
			if (!m_isCollapsible) { return; }
			// Clicks are ignored in the designer so the panel never collapses there, and the
			// designer never removes its children.
			if (this.DesignMode) { return; }

			if (this.GetHeaderRectangle().Contains(e.Location) == true)
			{
				this.Expanded = !this.Expanded;
			}
		}

		private void TaskPanel_MouseMove(Object sender, MouseEventArgs e)
		{
			Boolean isHovering;

			if (e == null) { return; }

			// Check to see if the mouse is hovering over the header area.
			isHovering = this.GetHeaderRectangle().Contains(e.Location);
			// Nothing changes unless the hover state flips, so a plain mouse move never triggers
			// repeated header repaints.
			if (isHovering == m_isHoveringOverHeader) { return; }
			m_isHoveringOverHeader = isHovering;

			// Change the mouse cursor appearance.
			if ((m_isHoveringOverHeader == true) && (m_isCollapsible == true))
			{ this.Cursor = Cursors.Hand; }
			else
			{ this.Cursor = Cursors.Default; }

			// Refresh the header
			this.Invalidate(this.GetHeaderRectangle());
		}

		private void TaskPanel_MouseLeave(Object sender, EventArgs e)
		{
			if (m_isHoveringOverHeader != true) { return; }
			m_isHoveringOverHeader = false;
			this.Cursor = Cursors.Default;
			this.Invalidate(this.GetHeaderRectangle());
		}

		private void ThemeChanged(Object sender, EventArgs e)
		{
			this.Invalidate();
		}

		private void TaskPanel_PaddingChanged(Object sender, EventArgs e)
		{
			this.Invalidate();
		}

		private void TaskPanel_FontChanged(Object sender, EventArgs e)
		{
			// A change of family on Font is carried into the header font, keeping its own size,
			// style and unit.
			if (m_headerFont.FontFamily != this.Font.FontFamily)
			{
				this.HeaderFont = new Font(this.Font.FontFamily, m_headerFont.Size,
					m_headerFont.Style, m_headerFont.Unit);
			}
		}

		private void TaskPanel_SizeChanged(Object sender, EventArgs e)
		{
			// While collapsed, only the width is tracked. The stored expanded height stays in
			// place so expanding can restore it.
			if (m_isExpanded)
			{ m_expandedPanelSize = this.Size; }
			else
			{ m_expandedPanelSize = new Size(this.Size.Width, m_expandedPanelSize.Height); }
		}

		private void TaskPanel_Paint(Object sender, PaintEventArgs e)
		{
			PanelBorderStyle borderStyle;
			Boolean isExpanded = m_isExpanded;
			if (e == null) { return; }
			if (e.Graphics == null) { return; }

			// In design-mode, always show the panel as expanded.
			if (this.DesignMode)
			{ isExpanded = true; }

			// Draw the panel
			if (isExpanded == true)
			{
				DrawingServices.DrawPanel(e.Graphics, this.GetPanelRectangle(),
					m_theme.PanelFill, m_theme.BorderStyle, m_theme.BorderColor);
			}

			// Draw the header
			if ((m_theme.BorderStyle == PanelBorderStyle.Rounded) && (isExpanded == true))
			{
				// If the panel is expanded, the header needs to look different (bottom edge straight).
				borderStyle = PanelBorderStyle.RoundedTab;
			}
			else
			{
				borderStyle = m_theme.BorderStyle;
			}
			DrawingServices.DrawPanel(e.Graphics, this.GetHeaderRectangle(),
				m_theme.HeaderFill, borderStyle, m_theme.BorderColor);

			// Draw the header text
			if (this.HeaderText.Length > 0)
			{
				using (SolidBrush textBrush = new SolidBrush(
					(m_isHoveringOverHeader == true) ? m_theme.HoverHeaderTextColor : m_theme.HeaderTextColor))
				using (StringFormat textFormat = new StringFormat())
				{
					textFormat.FormatFlags = StringFormatFlags.NoWrap;
					textFormat.Alignment = StringAlignment.Near;
					textFormat.LineAlignment = StringAlignment.Center;
					textFormat.Trimming = StringTrimming.EllipsisCharacter;

					e.Graphics.DrawString(this.HeaderText, m_headerFont,
						textBrush, this.GetHeaderTextRectangle(), textFormat);
				}
			}

			// Draw the header image
			if (m_headerImage != null)
			{
				e.Graphics.DrawImage(m_headerImage, this.GetHeaderImageRectangle());
			}

			// Draw the expand/collapse button
			if (m_isCollapsible == true)
			{
				// Hover and expanded state together pick one of four theme images.
				Image buttonImage = null;
				if (isExpanded == true)
				{
					if (m_isHoveringOverHeader == true)
					{ buttonImage = m_theme.HoverCollapseButtonImage; }
					else
					{ buttonImage = m_theme.CollapseButtonImage; }
				}
				else
				{
					if (m_isHoveringOverHeader == true)
					{ buttonImage = m_theme.HoverExpandButtonImage; }
					else
					{ buttonImage = m_theme.ExpandButtonImage; }
				}
				e.Graphics.DrawImage(buttonImage, this.GetCollapseButtonRectangle());
			}
		}
		#endregion

		#region Properties

		#region Docking & Layout Properties
		/// <summary>
		/// Gets a rectangle that represents the display area of the control. This Rectangle 
		/// is used by docking and layout engines to determine the docking and layout of a 
		/// control within another control.
		/// </summary>
		public override Rectangle DisplayRectangle
		{
			get
			{
				Rectangle displayRect = this.GetHeaderRectangle();
				Rectangle clientRect = this.GetPanelRectangle();

				// Get the complete display rect area (even when collapsed) for the display rectangle
				if (!this.DesignMode && !m_isExpanded)
				{ clientRect.Height = m_expandedPanelSize.Height - clientRect.Y; }

				// Move below the header
				clientRect.Y += displayRect.Height;
				// Example for the default 180x120 size with a 24-pixel header: the panel rectangle
				// is (8, 17, 164, 103). The header moves this to Y 41 with height 79, and the
				// inset below gives (14, 47, 152, 67).
				clientRect.Height -= displayRect.Height;

				// Shrink by 6 pixels on each side to keep away from the border
				clientRect.Inflate(-6, -6);

				return clientRect;
			}
		}
		#endregion

		#region Collapsible Properties
		[Browsable(true)]
		[DefaultValue(typeof(Boolean), "true")]
		[Description("Set TRUE to show the collapse button. Set FALSE to not allow this panel to be collapsed.")]
		public Boolean Collapsible
		{
			get { return m_isCollapsible; }
			set
			{
				if (value == m_isCollapsible) { return; }

				if ((value == false) && (this.Expanded == false))
				{ this.Expanded = true; }

				m_isCollapsible = value;
				this.Invalidate();
			}
		}

		[Browsable(true)]
		[DefaultValue(typeof(Boolean), "true")]
		[Description("Set TRUE to show the panel in the expanded state. Set FALSE to collapse it.")]
		public Boolean Expanded
		{
			get { return m_isExpanded; }
			set
			{
				if (m_isCollapsible == false) { return; }
				if (m_isExpanded == value) { return; }

				m_isExpanded = value;

				// In design-mode, child controls aren't removed (if they were, the
				// controls would be lost and disposed).
				if (this.DesignMode) { return; }
				
				// Size the control
				if (m_isExpanded == true)
				{
					// Expand the control and restore the set-aside child controls
					this.Height = m_expandedPanelSize.Height;
					// Walking m_hiddenControls backwards re-adds the children in their original
					// order, which keeps their z-order and docking order as before.
					for (Int32 i = m_hiddenControls.Count - 1; i >= 0; i--)
					{ this.Controls.Add(m_hiddenControls[i]); }
					m_hiddenControls.Clear();
				}
				else
				{
					// Remove all child controls, keeping them aside so they aren't disposed.
					// Collapse the panel control.
					for (Int32 i = this.Controls.Count - 1; i >= 0; i--)
					{
						Control childControl = this.Controls[i];
						m_hiddenControls.Add(childControl);
						// Children are removed from the end so the remaining indices stay valid,
						// and each is kept in m_hiddenControls so it is not lost. The list
						// therefore holds them in reverse order.
						this.Controls.RemoveAt(i);
					}
					// Collapsed height is the header's bottom edge plus one pixel. With the
					// default padding and a 24-pixel header this gives 17 + 24 + 1 = 42.
					this.Height = this.GetHeaderRectangle().Bottom + 1;
				}
				
				// Force the panel to be redrawn
				this.Invalidate();
			}
		}
		#endregion

		#region Style Properties
		[Browsable(true)]
		[DefaultValue(typeof(TaskPanelThemeStyle), "TaskPanelThemeStyle.ExpressSpecial")]
		[Description("The theme to be applied to this control. Sets pre-defined colors, border styles, font styles, etc. for a consistent look and feel.")]
		public TaskPanelThemeStyle Theme
		{
			get { return m_theme.ThemeStyle; }
			set
			{
				if (value == m_theme.ThemeStyle) { return; }

				m_theme.ThemeStyle = value;

				// Perform the things we can't do via event handling
				if (m_headerFont.Style != m_theme.HeaderTextFontStyle)
				{
					// The new font is built from the old one before the old one is disposed, so
					// size and family carry over while only the style changes.
					Font oldFont = m_headerFont;
					m_headerFont = new Font(m_headerFont, m_theme.HeaderTextFontStyle);
					oldFont.Dispose();
					this.Invalidate();
				}
			}
		}
		
		/// <summary>
		/// Gets or sets the text associated with this control.
		/// </summary>
		[Browsable(true)]
		[DefaultValue(typeof(String), "base.Name")]
		[Localizable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public String HeaderText
		{
			get { return base.Text; }
			set
			{
				if (value == null) { throw new ArgumentNullException("value"); }
				if (value.Equals(base.Text) == true) { return; }

				base.Text = value;
				this.Invalidate();
			}
		}

		[Browsable(true)]
		[DefaultValue(typeof(Color), "System.Drawing.SystemColors.ControlText")]
		[Description("The border to be drawn around the panel.")]
		public Color HeaderTextColor
		{
			get { return m_theme.HeaderTextColor; }
			set { m_theme.HeaderTextColor = value; }
		}

		[Browsable(true)]
		[DefaultValue(typeof(Color), "System.Drawing.SystemColors.ControlText")]
		[Description("The color of the header text while the mouse is hovering over the header.")]
		public Color HoverHeaderTextColor
		{
			get { return m_theme.HoverHeaderTextColor; }
			set { m_theme.HoverHeaderTextColor = value; }
		}

		[Browsable(true)]
		[DefaultValue(typeof(Image), "Nothing")]
		[Localizable(true)]
		[Description("The 32x32 image to be shown in the header. A PNG image with transparency is preferred.")]
		public Image HeaderImage
		{
			get { return m_headerImage; }
			set
			{
				if (m_headerImage == value) { return; }

				m_headerImage = value;
				this.Invalidate();
			}
		}

		[Browsable(true)]
		[Description("The font to be used by the header text.")]
		[Localizable(true)]
		public Font HeaderFont
		{
			get { return m_headerFont; }
			set
			{
				if (value == null) { throw new ArgumentNullException("value"); }
				if (value == m_headerFont) { return; }

				// Keep the font family the same as the original
				if (value.FontFamily != this.Font.FontFamily)
				{
					value = new Font(this.Font.FontFamily, value.Size,
						value.Style, value.Unit);
				}

				// The previous header font is owned by this control and is disposed here. Callers
				// must not dispose a font after assigning it.
				m_headerFont.Dispose();
				m_headerFont = value;
				// The chosen style is written back to the theme so the Theme setter sees the same
				// style and does not rebuild the font.
				m_theme.HeaderTextFontStyle = value.Style;

				this.Invalidate();
			}
		}

		[Browsable(true)]
		[Description("The font to be used by the panel's child controls.")]
		[Localizable(true)]
		public override Font Font
		{
			get { return base.Font; }
			set
			{
				if (base.Font == value) { return; }
				base.Font = value;
			}
		}

		[Browsable(true)]
		[Description("Describes the color fill formatting inside of the header.")]
		[TypeConverter(typeof(Bribelio.WinForms.FillFormatConverter))]
		public FillFormat HeaderFill
		{
			get { return m_theme.HeaderFill; }
			set { m_theme.HeaderFill = value; }
		}

		/// <summary>
		/// The fill is always serialized because FillFormat has no DefaultValue to compare against.
		/// </summary>
		public Boolean ShouldSerializeHeaderFill()
		{ return true; }

		[Browsable(true)]
		[Description("Describes the color fill formatting inside of the panel.")]
		[TypeConverter(typeof(Bribelio.WinForms.FillFormatConverter))]
		public FillFormat PanelFill
		{
			get { return m_theme.PanelFill; }
			set { m_theme.PanelFill = value; }
		}

		public Boolean ShouldSerializePanelFill()
		{ return true; }

		[Browsable(true)]
		[DefaultValue(typeof(PanelBorderStyle), "PanelBorderStyle.Solid")]
		[Description("The border to be drawn around the panel.")]
		public PanelBorderStyle BorderStyle
		{
			get { return m_theme.BorderStyle; }
			set { m_theme.BorderStyle = value; }
		}

		[Browsable(true)]
		[DefaultValue(typeof(Color), "System.Drawing.Color.Black")]
		[Description("The color to be used by the panel's border.")]
		public Color BorderColor
		{
			get { return m_theme.BorderColor; }
			set { m_theme.BorderColor = value; }
		}
		#endregion

		#region Default Property Values
		[Browsable(false)]
		protected override Padding DefaultPadding
		{ get { return new Padding(8, 8, 8, 0); } }
		#endregion

		#endregion

		#region Rectangle Helpers

		/// <summary>
		/// Gets the rectangle to be used by the panel portion of the control.
		/// </summary>
		private Rectangle GetPanelRectangle()
		{
			Rectangle panelRect = this.ClientRectangle;
			// The top edge is pushed down by the fixed 9-pixel margin plus Padding.Top. With the
			// default padding of 8, the panel starts at Y 17.
			panelRect.Y += (TopMarginInPixels + this.Padding.Top);
			panelRect.Height -= (TopMarginInPixels + this.Padding.Top);
			panelRect.Height -= this.Padding.Bottom;
			panelRect.X += this.Padding.Left;
			panelRect.Width -= (this.Padding.Left + this.Padding.Right);
			return panelRect;
		}

		/// <summary>
		/// Gets the rectangle to be used by the header portion of the control.
		/// </summary>
		private Rectangle GetHeaderRectangle()
		{
			// Start with the same width as the panel
			Rectangle headerRect = this.GetPanelRectangle();

			// Add a bit of space around the font
			Int32 newHeight = m_headerFont.Height + 6;

			// Make sure the theme's button will fit vertically, too
			if (m_isCollapsible == true)
			{
				if (newHeight < this.CollapseButtonSize.Height)
				{ newHeight = this.CollapseButtonSize.Height; }
			}
			headerRect.Height = newHeight;

			return headerRect;
		}

		/// <summary>
		/// Gets the area for the header text.
		/// </summary>
		private Rectangle GetHeaderTextRectangle()
		{
			// Start with the header rect
			Rectangle textRect = this.GetHeaderRectangle();

			// Give a little bit of breathing room around the text, both vert & horiz
			textRect.Inflate(-3, -3);

			// Move the text region over to the right to give room for the icon, if
			// it's visible.
			if (m_headerImage != null)
			{
				// This reserves a fixed 32 pixels to match the 32x32 area that
				// GetHeaderImageRectangle returns.
				textRect.X += 32;
				textRect.Width -= 32;
			}

			// Avoid the collapse button.
			if (m_isCollapsible == true)
			{ textRect.Width -= this.CollapseButtonSize.Width; }

			return textRect;
		}

		/// <summary>
		/// Gets the 32x32 area for the header image.
		/// </summary>
		[SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic")]
		private Rectangle GetHeaderImageRectangle()
		{
			Rectangle headerRect = this.GetHeaderRectangle();
			headerRect.X += 1;
			headerRect.Y = headerRect.Bottom - 31; // 1 pixel off the bottom
			headerRect.Width = 32;
			headerRect.Height = 32;
			return headerRect;
		}

		/// <summary>
		/// Gets the rectangle in the top-right corner of the header which
		/// holds the collapse/expand button.
		/// </summary>
		private Rectangle GetCollapseButtonRectangle()
		{
			Rectangle headerRectangle = this.GetHeaderRectangle();

			// The button sits flush against the header's right edge.
			headerRectangle.X = headerRectangle.Right - this.CollapseButtonSize.Width;
			headerRectangle.Width = this.CollapseButtonSize.Width;

			// Only move the button down if we have extra room (i.e. added space for icon)
			Int32 remainingSpace = headerRectangle.Height - this.CollapseButtonSize.Height;
			if (remainingSpace > 0)
			{ headerRectangle.Y += (remainingSpace / 2); }
			headerRectangle.Height = this.CollapseButtonSize.Height;

			return headerRectangle;
		}

		/// <summary>
		/// Gets the size of the collapse button (as defined by the theme,
		/// which draws it).
		/// </summary>
		private Size CollapseButtonSize
		{
			get
			{
				// 24x24 is used when there is no theme or no collapse image yet. The property can
				// be reached while m_theme is still being set up.
				Size buttonSize = new Size(24, 24);
				if (m_theme == null) { return buttonSize; }
				if (m_theme.CollapseButtonImage == null) { return buttonSize; }
				return m_theme.CollapseButtonImage.Size;
			}
		}
		#endregion

		protected override void Dispose(Boolean disposing)
		{
			if (disposing)
			{
				// Dispose of hidden controls
				if (m_hiddenControls != null)
				{
					// Children set aside while collapsed are outside Controls, so base.Dispose
					// would not reach them. They are disposed here.
					foreach (Control hiddenControl in m_hiddenControls)
					{ hiddenControl.Dispose(); }
					m_hiddenControls.Clear();
				}

				// Release hooked theme events
				m_theme.ThemeChanged -= this.ThemeChanged;

				// Dispose of managed resources holdings on to
				// unmanaged resources.
				if (m_headerFont != null)
				{ m_headerFont.Dispose(); }

				// Other managed clean-up
				if (this.components != null)
				{
					this.components.Dispose();
				}
			}

			// Call the base class now to ensure that all unmanaged
			// resources are released.
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		private System.ComponentModel.IContainer components;

		private void InitializeComponent()
		{
			this.SuspendLayout();
			// 
			// TaskPanel
			// 
			this.AutoScaleMode = AutoScaleMode.Inherit;
			this.BackColor = Color.Transparent;
			this.Name = "TaskPanel";
			this.Size = new Size(180, 120);
			this.Load += new EventHandler(this.TaskPanel_Load);
			this.MouseLeave += new EventHandler(this.TaskPanel_MouseLeave);
			this.Paint += new PaintEventHandler(this.TaskPanel_Paint);
			this.MouseMove += new MouseEventHandler(this.TaskPanel_MouseMove);
			this.FontChanged += new EventHandler(this.TaskPanel_FontChanged);
			this.PaddingChanged += new EventHandler(this.TaskPanel_PaddingChanged);
			this.MouseClick += new MouseEventHandler(this.TaskPanel_MouseClick);
			this.SizeChanged += new EventHandler(this.TaskPanel_SizeChanged);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
