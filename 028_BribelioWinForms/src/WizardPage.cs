using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Bribelio.WinForms
{
    /// <summary>One page of a <see cref="Wizard"/>. The wizard shows one page at a time, filling
    /// the area above its buttons, and raises the page's events as the user moves.</summary>
    [
    DefaultEvent("GoingToNextPage"),
    Designer(typeof(WizardPageDesigner)),
    ToolboxItem(false)
    ]
    public class WizardPage : Panel
    {
        /// <summary>Raised before the wizard leaves this page for a later one; set Cancel to stay,
        /// or NextPage to go elsewhere.</summary>
        public event EventHandler<WizardNavigationEventArgs> GoingToNextPage;
        /// <summary>Raised before the wizard leaves this page for an earlier one.</summary>
        public event EventHandler<WizardNavigationEventArgs> GoingToPreviousPage;
        /// <summary>Raised once the page is shown; the args name the page shown before.</summary>
        public event EventHandler<WizardPageOpenedEventArgs> Opened;
        /// <summary>Raised once the page has been hidden.</summary>
        public event EventHandler<EventArgs> Closed;

        public WizardPage()
            : base()
        {
            // Pages fill the wizard above its buttons; the designer hides Dock and Location.
            this.Dock = DockStyle.Fill;
            this.Visible = false;
        }

        #region Event raisers (called by the Wizard)

        protected internal virtual void OnGoingToNextPage(WizardNavigationEventArgs e)
        {
            if (GoingToNextPage != null)
                GoingToNextPage(this, e);
        }

        protected internal virtual void OnGoingToPreviousPage(WizardNavigationEventArgs e)
        {
            if (GoingToPreviousPage != null)
                GoingToPreviousPage(this, e);
        }

        protected internal virtual void OnOpened(WizardPageOpenedEventArgs e)
        {
            if (Opened != null)
                Opened(this, e);
        }

        protected internal virtual void OnClosed()
        {
            if (Closed != null)
                Closed(this, EventArgs.Empty);
        }

        #endregion
    }

    /// <summary>The wizard's ordered pages. Adding, replacing, removing and clearing raise events
    /// the Wizard uses to keep its current page shown.</summary>
    public class WizardPageCollection : System.Collections.ObjectModel.Collection<WizardPage>
    {
        /// <summary>Raised after a page was added.</summary>
        public event EventHandler<WizardPageEventArgs> AddedItem;
        /// <summary>Raised after a page was replaced by another.</summary>
        public event EventHandler<WizardPageReplacedEventArgs> ReplacedItem;
        /// <summary>Raised before a page leaves the collection.</summary>
        public event EventHandler<WizardPageEventArgs> RemovingItem;
        /// <summary>Raised after a page left the collection.</summary>
        public event EventHandler<EventArgs> RemovedItem;
        /// <summary>Raised after every page was removed.</summary>
        public event EventHandler<EventArgs> Cleared;

        public WizardPageCollection()
            : base()
        {
        }

        public void AddRange(WizardPage[] pages)
        {
            if (pages == null)
                throw new ArgumentNullException("pages");

            foreach (WizardPage page in pages)
                Add(page);
        }

        protected override void InsertItem(int index, WizardPage item)
        {
            base.InsertItem(index, item);
            if (AddedItem != null)
                AddedItem(this, new WizardPageEventArgs(item));
        }

        protected override void SetItem(int index, WizardPage item)
        {
            WizardPage replacedPage = this[index];
            base.SetItem(index, item);
            if (ReplacedItem != null)
                ReplacedItem(this, new WizardPageReplacedEventArgs(replacedPage, item));
        }

        protected override void RemoveItem(int index)
        {
            if (RemovingItem != null)
                RemovingItem(this, new WizardPageEventArgs(this[index]));
            base.RemoveItem(index);
            if (RemovedItem != null)
                RemovedItem(this, EventArgs.Empty);
        }

        protected override void ClearItems()
        {
            base.ClearItems();
            if (Cleared != null)
                Cleared(this, EventArgs.Empty);
        }
    }

    /// <summary>Arguments of the wizard's and its pages' GoingToNextPage and GoingToPreviousPage
    /// events.</summary>
    public class WizardNavigationEventArgs : CancelEventArgs
    {
        private WizardPage m_currentPage;
        private WizardPage m_nextPage;

        public WizardNavigationEventArgs(WizardPage currentPage, WizardPage nextPage)
            : base(false)
        {
            m_currentPage = currentPage;
            m_nextPage = nextPage;
        }

        /// <summary>The page being left.</summary>
        public WizardPage CurrentPage
        {
            get { return m_currentPage; }
        }

        /// <summary>The page the wizard goes to; a handler may point it at another page of the
        /// same wizard.</summary>
        public WizardPage NextPage
        {
            get { return m_nextPage; }
            set { m_nextPage = value; }
        }
    }

    /// <summary>Arguments of a page's Opened event.</summary>
    public class WizardPageOpenedEventArgs : EventArgs
    {
        private WizardPage m_previousPage;

        public WizardPageOpenedEventArgs(WizardPage previousPage)
        {
            m_previousPage = previousPage;
        }

        /// <summary>The page shown before this one; null when there was none.</summary>
        public WizardPage PreviousPage
        {
            get { return m_previousPage; }
        }
    }

    /// <summary>Arguments of the page collection's AddedItem and RemovingItem events.</summary>
    public class WizardPageEventArgs : EventArgs
    {
        private WizardPage m_page;

        public WizardPageEventArgs(WizardPage page)
        {
            m_page = page;
        }

        public WizardPage Page
        {
            get { return m_page; }
        }
    }

    /// <summary>Arguments of the page collection's ReplacedItem event.</summary>
    public class WizardPageReplacedEventArgs : EventArgs
    {
        private WizardPage m_replacedPage;
        private WizardPage m_newPage;

        public WizardPageReplacedEventArgs(WizardPage replacedPage, WizardPage newPage)
        {
            m_replacedPage = replacedPage;
            m_newPage = newPage;
        }

        public WizardPage ReplacedPage
        {
            get { return m_replacedPage; }
        }

        public WizardPage NewPage
        {
            get { return m_newPage; }
        }
    }
}
