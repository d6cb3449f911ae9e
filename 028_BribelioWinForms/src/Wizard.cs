/*
 * A WinForms user control that shows one page at a time above a bottom strip of Back, Next/Finish
 * and Cancel buttons. Moves go through GoToPage, which raises the current page's going-to event
 * and then the wizard's own, lets either handler cancel or redirect the move, and then passes the
 * chosen page to ShowPage. ShowPage hides the old page, shows the new one, sets the buttons'
 * enabled state and text, and raises the closed and opened page events. The page collection's add,
 * replace, remove and clear events also feed into ShowPage, so the shown page and the buttons
 * follow changes to Pages. Finishing or cancelling sets the parent form's DialogResult before the
 * matching event is raised.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel.Design;


namespace Bribelio.WinForms
{
	/// <summary>
	/// A designer double-click wires up Finished by default, and WizardDesigner supplies the
	/// design-time behaviour.
	/// </summary>
	[
	DefaultEvent("Finished"),
	Designer(typeof(WizardDesigner))
	]
	public class Wizard : System.Windows.Forms.UserControl
	{
		#region Local variables

		private System.ComponentModel.Container components;

		private System.Windows.Forms.Panel m_buttonsPanel;
		private System.Windows.Forms.Panel pnlButtonBright3d;
		private System.Windows.Forms.Panel pnlButtonDark3d;
		private System.Windows.Forms.Button m_backButton;
		private System.Windows.Forms.Button m_nextButton;
		private System.Windows.Forms.Button m_cancelButton;

		/// <summary>
		/// The Next button is shared by two captions, so both are stored here; ShowPage picks
		/// Finish on the last page and Next on any other page.
		/// </summary>
		private string m_nextButtonText;
		private string m_finishButtonText;
		private WizardPageCollection m_pages;
		private WizardPage m_currentPage;

		#endregion


		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Designer generated code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.m_buttonsPanel = new System.Windows.Forms.Panel();
			this.m_cancelButton = new System.Windows.Forms.Button();
			this.m_nextButton = new System.Windows.Forms.Button();
			this.m_backButton = new System.Windows.Forms.Button();
			this.pnlButtonBright3d = new System.Windows.Forms.Panel();
			this.pnlButtonDark3d = new System.Windows.Forms.Panel();
			this.m_buttonsPanel.SuspendLayout();
			this.SuspendLayout();

			// m_buttonsPanel
			this.m_buttonsPanel.Controls.Add(this.m_cancelButton);
			this.m_buttonsPanel.Controls.Add(this.m_nextButton);
			this.m_buttonsPanel.Controls.Add(this.m_backButton);
			this.m_buttonsPanel.Controls.Add(this.pnlButtonBright3d);
			this.m_buttonsPanel.Controls.Add(this.pnlButtonDark3d);
			this.m_buttonsPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.m_buttonsPanel.Location = new System.Drawing.Point(0, 224);
			this.m_buttonsPanel.Name = "m_buttonsPanel";
			this.m_buttonsPanel.Size = new System.Drawing.Size(444, 48);
			this.m_buttonsPanel.TabIndex = 0;

			// m_cancelButton
			this.m_cancelButton.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.m_cancelButton.Location = new System.Drawing.Point(356, 12);
			this.m_cancelButton.Name = "m_cancelButton";
			this.m_cancelButton.Size = new System.Drawing.Size(75, 23);
			this.m_cancelButton.TabIndex = 5;
			this.m_cancelButton.Text = "Cancel";
			this.m_cancelButton.Click += new System.EventHandler(this.m_cancelButton_Click);

			// m_nextButton
			this.m_nextButton.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.m_nextButton.Location = new System.Drawing.Point(272, 12);
			this.m_nextButton.Name = "m_nextButton";
			this.m_nextButton.Size = new System.Drawing.Size(75, 23);
			this.m_nextButton.TabIndex = 4;
			this.m_nextButton.Text = "&Next >";
			this.m_nextButton.Click += new System.EventHandler(this.m_nextButton_Click);

			// m_backButton
			this.m_backButton.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.m_backButton.Location = new System.Drawing.Point(196, 12);
			this.m_backButton.Name = "m_backButton";
			this.m_backButton.Size = new System.Drawing.Size(75, 23);
			this.m_backButton.TabIndex = 3;
			this.m_backButton.Text = "< &Back";
			this.m_backButton.Click += new System.EventHandler(this.m_backButton_Click);

			// pnlButtonBright3d
			this.pnlButtonBright3d.BackColor = System.Drawing.SystemColors.ControlLightLight;
			this.pnlButtonBright3d.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlButtonBright3d.Location = new System.Drawing.Point(0, 1);
			this.pnlButtonBright3d.Name = "pnlButtonBright3d";
			this.pnlButtonBright3d.Size = new System.Drawing.Size(444, 1);
			this.pnlButtonBright3d.TabIndex = 1;

			// pnlButtonDark3d
			this.pnlButtonDark3d.BackColor = System.Drawing.SystemColors.ControlDark;
			this.pnlButtonDark3d.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlButtonDark3d.Location = new System.Drawing.Point(0, 0);
			this.pnlButtonDark3d.Name = "pnlButtonDark3d";
			this.pnlButtonDark3d.Size = new System.Drawing.Size(444, 1);
			this.pnlButtonDark3d.TabIndex = 2;
			// Wizard
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
			this.Controls.Add(this.m_buttonsPanel);
			this.Name = "Wizard";
			this.Size = new System.Drawing.Size(444, 272);
			this.Load += new System.EventHandler(this.Wizard_Load);
			this.m_buttonsPanel.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion



		public event EventHandler<WizardNavigationEventArgs> GoingToNextPage;
		public event EventHandler<WizardNavigationEventArgs> GoingToPreviousPage;
		public event EventHandler<EventArgs> Canceled;
		public event EventHandler<EventArgs> Finished;



		public Wizard()
			: base()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			m_pages = new WizardPageCollection();
			// The designer's "&Next >" becomes the starting Next caption, which matches the
			// NextButtonText default.
			m_nextButtonText = m_nextButton.Text;
			m_finishButtonText = "Fi&nish";
			m_currentPage = null;

			// These handlers keep the shown page and the button states in step with every change
			// made to Pages.
			m_pages.AddedItem += new EventHandler<WizardPageEventArgs>( m_pages_AddedItem );
			m_pages.ReplacedItem += new EventHandler<WizardPageReplacedEventArgs>( m_pages_ReplacedItem );
			m_pages.RemovingItem += new EventHandler<WizardPageEventArgs>( m_pages_RemovingItem );
			m_pages.RemovedItem += new EventHandler<EventArgs>( m_pages_RemovedItem );
			m_pages.Cleared += new EventHandler<EventArgs>( m_pages_Cleared );
		}

		#region Event handlers

		private void Wizard_Load(object sender, System.EventArgs e)
		{
			// Pages added at design time already exist by Load, so the first page is shown, or
			// none when Pages is empty.
			ShowPage( m_pages.Count > 0 ? m_pages[ 0 ] : null ); 
			// Registering the button as the form's CancelButton lets the Escape key press it.
			if ((this.FindForm() != null) && !this.DesignMode)
				FindForm().CancelButton = m_cancelButton;// may be null in the Form Designer
		}

		private void m_nextButton_Click(object sender, EventArgs e)
		{
			Next();
		}

		private void m_backButton_Click(object sender, EventArgs e)
		{
			Back();
		}

		private void m_cancelButton_Click(object sender, EventArgs e)
		{
			// The result is set before Canceled is raised, so its handlers already see
			// DialogResult.Cancel on the form.
			ParentForm.DialogResult = DialogResult.Cancel;
			if ( Canceled != null )
				Canceled( this, EventArgs.Empty );
		}

		private void m_pages_AddedItem(object sender, WizardPageEventArgs e)
		{
			if ( e == null )
				return;

			if ( e.Page == null )
				return;

			// For the first page added, current and new page are the same object, so ShowPage
			// closes and then reopens that page. Every later add also switches the display to the
			// newly added page.
			if ( m_currentPage == null )
				m_currentPage = e.Page;

			ShowPage( e.Page );
		}

		private void m_pages_ReplacedItem(object sender, WizardPageReplacedEventArgs e)
		{
			if ( e == null )
				return;

			// A replacement changes the display only when the replaced page was the one on show.
			if ( m_currentPage == e.ReplacedPage )
				ShowPage( e.NewPage );
		}

		private void m_pages_RemovingItem(object sender, WizardPageEventArgs e)
		{
			if ( e == null )
				return;
			if ( e.Page == null )
				return;

			// Runs before the page leaves the collection, so Count still includes it: the
			// following page is preferred, otherwise the one before, or none for the only page.
			// It is shown once the page has left, so the buttons count only the pages that stay.
			if ( m_currentPage == e.Page )
			{
				int index = m_pages.IndexOf( m_currentPage );
				// Example: with pages A, B, C and B current, index is 1 and 2 < 3, so C is chosen;
				// once B leaves, C is last and the button reads Finish.
				if ( index + 1 < m_pages.Count )
					m_currentPage = m_pages[ index + 1 ];
				else
					m_currentPage = index > 0 ? m_pages[ index - 1 ] : null;
			}
		}

		private void m_pages_RemovedItem(object sender, EventArgs e)
		{
			// When the removed page was not the current one, m_currentPage is unchanged and this
			// only refreshes the buttons for the smaller count.
			ShowPage( m_currentPage );
		}

		private void m_pages_Cleared(object sender, EventArgs e)
		{
			ShowPage( null );
		}

		#endregion

		#region Properties

		/// <summary>
		/// Content serialization makes the designer write each page into this existing collection,
		/// which has no setter.
		/// </summary>
		[
		Category( "Wizard" ),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Content ),
		Editor( typeof( System.ComponentModel.Design.CollectionEditor ),
	typeof(System.Drawing.Design.UITypeEditor) )
		]
		public WizardPageCollection Pages
		{
			get { return m_pages; }
		}

		[
		Browsable( false )
		]
		public int CurrentPageIndex
		{
			set
			{
				// Both setters go through GoToPage, so navigation events fire and may cancel the
				// move. An out-of-range index throws, and with no pages the set does nothing.
				if ( value != this.CurrentPageIndex )
					GoToPage( value );
			}

			get { return m_pages.IndexOf( m_currentPage ); }
		}

		[
		Browsable( false )
		]
		public WizardPage CurrentPage
		{
			set
			{
				// A page that is not in Pages gets a negative index, which GoToPage rejects when
				// Pages is not empty.
				if ( value != m_currentPage )
					GoToPage( value );
			}

			get { return m_currentPage; }
		}

		[
		Category( "Behavior" ),
		DefaultValue( typeof( System.Boolean ), "true" ),
		Browsable( false ),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )
		]
		public bool NextButtonEnabled
		{
			// ShowPage resets this on every page change, so a page that disables Next must set it
			// again after each navigation.
			set { m_nextButton.Enabled = value; }
			get { return m_nextButton.Enabled; }
		}

		[
		Category( "Behavior" ),
		DefaultValue( typeof( System.Boolean ), "true" ),
		Browsable( false ),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )
		]
		public bool BackButtonEnabled
		{
			set
			{
				// On the first page, or with no page shown, the request is ignored and Back stays
				// disabled.
				if ( CurrentPageIndex <= 0 )
					return;
				m_backButton.Enabled = value;
			}
			get
			{ return m_backButton.Enabled; }
		}

		[
		Category( "Behavior" ),
		DefaultValue( typeof( System.Boolean ), "true" ),
		Browsable( false ),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )
		]
		public bool CancelButtonEnabled
		{
			set { m_cancelButton.Enabled = value; }
			get { return m_cancelButton.Enabled; }
		}

		[
		Category( "Appearance" ),
		Localizable( true ),
		DefaultValue( typeof( System.String ), "&Next >" ),
		Browsable( true )
		]
		public string NextButtonText
		{
			set
			{
				if ( value == null )
					value = string.Empty;
				m_nextButtonText = value;
				// On the last page the button shows the Finish caption, so the new text is only
				// stored. Example: with 3 pages at index 2, 2 < 2 is false.
				if ( m_pages.IndexOf( m_currentPage ) < m_pages.Count - 1 )
					m_nextButton.Text = value;
			}
			get
			{ return m_nextButtonText; }
		}

		[
		Category( "Appearance" ),
		Localizable( true ),
		DefaultValue( typeof( System.String ), "< &Back" ),
		Browsable( true )
		]
		public string BackButtonText
		{
			set
			{
				if ( value == null )
					value = string.Empty;
				m_backButton.Text = value;
			}
			get { return m_backButton.Text; }
		}

		[
		Category( "Appearance" ),
		Localizable( true ),
		DefaultValue( typeof( System.String ), "Cancel" ),
		Browsable( true )
		]
		public string CancelButtonText
		{
			set
			{
				if ( value == null )
					value = string.Empty;
				m_cancelButton.Text = value;
			}
			get { return m_cancelButton.Text; }
		}

		[
		Category( "Appearance" ),
		Localizable( true ),
		DefaultValue( typeof( System.String ), "Fi&nish" ),
		Browsable( true )
		]
		public string FinishButtonText
		{
			set
			{
				if ( value == null )
					value = string.Empty;
				m_finishButtonText = value;
				// Mirrors NextButtonText: the button takes the new caption only while the last
				// page is current.
				if ( m_pages.IndexOf( m_currentPage ) == m_pages.Count - 1 )
					m_nextButton.Text = value;
			}
			get
			{ return m_finishButtonText; }
		}



		#endregion

		#region Public methods

		public void SetFocusOnBackButton()
		{
			m_backButton.Focus();
		}

		public void SetFocusOnNextButton()
		{
			m_nextButton.Focus();
		}

		public void SetFocusOnCancelButton()
		{
			m_cancelButton.Focus();
		}

		public void Next()
		{
			// On the last page Next does not move. It sets the form's result to OK and raises
			// Finished.
			if ( CurrentPageIndex < m_pages.Count - 1 )
				CurrentPageIndex++;
			else
			{
				ParentForm.DialogResult = DialogResult.OK;
				if ( Finished != null )
					Finished( this, EventArgs.Empty );
			}
		}

		public void Back()
		{
			// The Back button is disabled on the first page, but a direct call there asks for
			// index -1, which GoToPage rejects with an exception.
			CurrentPageIndex--;
		}

		public void GoToPage( int pageIndex )
		{
			// With no pages, every navigation request is ignored instead of raising an exception.
			if ( m_pages.Count <= 0 )
				return;

			if ( pageIndex < 0 || pageIndex >= m_pages.Count )
				throw new ArgumentOutOfRangeException( "pageIndex", "Page index is out of range." );

			int oldPageIndex = CurrentPageIndex;
			if ( oldPageIndex == pageIndex )
				return;

			WizardPage nextPage = m_pages[ pageIndex ];
			WizardNavigationEventArgs goingToEventArgs =
				new WizardNavigationEventArgs( m_currentPage, nextPage );

			// Raise the PageX.GoingToY event and then the wizard's event
			if ( pageIndex > oldPageIndex )
			{
				// The page handler runs first and the wizard's handler gets the same args object,
				// so either one can set Cancel or NextPage.
				m_currentPage.OnGoingToNextPage( goingToEventArgs );
				if ( GoingToNextPage != null )
					GoingToNextPage( this, goingToEventArgs );
			}
			else
			{
				m_currentPage.OnGoingToPreviousPage( goingToEventArgs );
				if ( GoingToPreviousPage != null )
					GoingToPreviousPage( this, goingToEventArgs );
			}

			// A cancelled move leaves the current page and the buttons as they were, and no closed
			// or opened events are raised.
			if ( goingToEventArgs.Cancel )
				return;

			// Update nextPage and pageIndex if the user set the NextPage property
			if ( goingToEventArgs.NextPage != nextPage )
			{
				nextPage = goingToEventArgs.NextPage;
				// The direction events are not raised again for the redirected target, and that
				// page must belong to Pages.
				pageIndex = m_pages.IndexOf( nextPage );
				if ( pageIndex < 0 )
					throw new InvalidOperationException( "The Wizard's NextPage property was not set to a page reference belonging to the Wizard's Pages collection." );
			}

			// Show the page; ShowPage raises the PageClosed and PageOpened events
			ShowPage( nextPage );
		}

		public void GoToPage( WizardPage page )
		{
			GoToPage( m_pages.IndexOf( page ) );
		}

		#endregion

		#region Private helper routines

		private void ShowPage( WizardPage page )
		{
			WizardPage oldPage = m_currentPage;
			// The index stays -1 when no page is given, which later disables both Back and Next.
			int pageIndex = -1;
			if ( m_currentPage != null )
				m_currentPage.Visible = false;
			oldPage = m_currentPage;
			m_currentPage = page;
			if ( m_currentPage != null )
				pageIndex = m_pages.IndexOf( m_currentPage );

			if ( m_currentPage != null )
			{
				// The page is parented into this control, and it is also added to Container when
				// it is not yet a child.
				m_currentPage.Parent = this;
				if ( !Contains( m_currentPage ) )
					Container.Add( m_currentPage );
				m_currentPage.Visible = true;
				m_currentPage.BringToFront();
			}

			// Back is enabled only after the first page.
			m_backButton.Enabled = ( pageIndex > 0 );

			if ( pageIndex < 0 )
			{
				m_nextButton.Enabled = false;
			}
			else if ( pageIndex >= m_pages.Count - 1 )
			{
				// The last page shows Finish, and DialogResult.OK lets a click close a modal form.
				// In design mode the button is disabled so a click cannot finish.
				m_nextButton.Text = m_finishButtonText;
				if ( DesignMode )
					m_nextButton.Enabled = false;
				else
				{
					m_nextButton.Enabled = true;
					m_nextButton.DialogResult = DialogResult.OK;
				}
			}
			else
			{
				// On every page but the last, the Next caption returns and DialogResult is
				// cleared, so a click does not close the form.
				m_nextButton.Text = m_nextButtonText;
				m_nextButton.Enabled = true;
				m_nextButton.DialogResult = DialogResult.None;
			}

			// Raise the PageClosed and PageOpened events
			WizardPageOpenedEventArgs pageOpenedEventArgs =
				new WizardPageOpenedEventArgs( oldPage );
			if ( oldPage != null )
				oldPage.OnClosed();
			if ( m_currentPage != null )
				m_currentPage.OnOpened( pageOpenedEventArgs );

			// Redraw the screen
			if ( m_currentPage != null )
				m_currentPage.Invalidate();
			else
				Invalidate();
		}

		#endregion

		/// <summary>
		/// Runs the real click handler when the given handle is Next or Back, that button is
		/// enabled, and the point falls inside its client rectangle. The point must be in the
		/// button's client coordinates, and Cancel is not handled here.
		/// </summary>
		internal void ClickButtons( IntPtr buttonHandle, Point point )
		{
			if ( buttonHandle == m_nextButton.Handle )
			{
				if ( m_nextButton.Enabled )
				{
					Rectangle r = m_nextButton.ClientRectangle;
					if ( r.Contains( point ) )
					{
						m_nextButton_Click( this, EventArgs.Empty );
						return;
					}
				}
			}
			else if ( buttonHandle == m_backButton.Handle )
			{
				if ( m_backButton.Enabled )
				{
					if ( m_backButton.ClientRectangle.Contains( point ) )
					{
						m_backButton_Click( this, EventArgs.Empty );
						return;
					}
				}
			}
		}
	}
}
