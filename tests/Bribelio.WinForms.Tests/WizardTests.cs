/*
 * Exercises the Wizard control's page navigation on a form that is actually shown. The constructor
 * builds a two-page wizard and subscribes to every page and wizard event with handlers that append
 * a label to m_events. It then shows the form, pumps messages and clears the list, so each test
 * sees only the events its own calls raise. Tests drive Next and Back, cancel a move, finish on
 * the last page, and remove or clear pages. They check CurrentPage, page visibility, the
 * button-enabled flags, the exact event sequence and the form's DialogResult.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Bribelio.WinForms;
using Xunit;

namespace Bribelio.WinForms.Tests
{
    /// <summary>A wizard with two pages on a shown form (run under Xvfb).</summary>
    public class WizardTests : IDisposable
    {
        private readonly Form m_form;
        private readonly Wizard m_wizard;
        private readonly WizardPage m_page1;
        private readonly WizardPage m_page2;
        /// <summary>
        /// Ordered log of "source.event" labels; tests compare it whole, so both the order and the
        /// number of raised events matter.
        /// </summary>
        private readonly List<string> m_events = new List<string>();

        public WizardTests()
        {
            m_form = new Form();
            m_wizard = new Wizard();
            m_wizard.Dock = DockStyle.Fill;
            m_page1 = new WizardPage();
            m_page2 = new WizardPage();
            m_page1.Name = "page1";
            m_page2.Name = "page2";
            m_form.Controls.Add(m_wizard);
            m_wizard.Pages.AddRange(new WizardPage[] { m_page1, m_page2 });

            foreach (WizardPage page in new WizardPage[] { m_page1, m_page2 })
            {
                // Each handler captures p, the page of its own iteration, so every label names the
                // page that raised the event.
                WizardPage p = page;
                p.GoingToNextPage += (s, e) => m_events.Add(p.Name + ".GoingToNextPage");
                p.GoingToPreviousPage += (s, e) => m_events.Add(p.Name + ".GoingToPreviousPage");
                // PreviousPage is null when no page was open before; that case is logged as
                // "none".
                p.Opened += (s, e) => m_events.Add(p.Name + ".Opened from " + (e.PreviousPage == null ? "none" : e.PreviousPage.Name));
                p.Closed += (s, e) => m_events.Add(p.Name + ".Closed");
            }
            m_wizard.GoingToNextPage += (s, e) => m_events.Add("wizard.GoingToNextPage");
            m_wizard.GoingToPreviousPage += (s, e) => m_events.Add("wizard.GoingToPreviousPage");
            m_wizard.Finished += (s, e) => m_events.Add("wizard.Finished");

            // Showing the form and pumping messages lets the wizard load and open its first page;
            // the events raised meanwhile are dropped so every test starts from an empty log.
            m_form.Show();
            Application.DoEvents();
            m_events.Clear();
        }

        public void Dispose()
        {
            m_form.Dispose();
        }

        [Fact]
        public void NextAndBackMoveBetweenPagesRaisingTheirEventsOnce()
        {
            Assert.Same(m_page1, m_wizard.CurrentPage);
            Assert.True(m_page1.Visible);

            m_wizard.Next();
            Assert.Same(m_page2, m_wizard.CurrentPage);
            Assert.True(m_page2.Visible);
            Assert.False(m_page1.Visible);
            Assert.True(m_wizard.BackButtonEnabled);
            // The page's GoingToNextPage runs before the wizard's, and the old page closes before
            // the new one opens with PreviousPage pointing at the old page.
            Assert.Equal(new[] { "page1.GoingToNextPage", "wizard.GoingToNextPage", "page1.Closed", "page2.Opened from page1" }, m_events);

            m_events.Clear();
            m_wizard.Back();
            Assert.Same(m_page1, m_wizard.CurrentPage);
            // Back on the first page is disabled again once the wizard returns there.
            Assert.False(m_wizard.BackButtonEnabled);
            Assert.Equal(new[] { "page2.GoingToPreviousPage", "wizard.GoingToPreviousPage", "page2.Closed", "page1.Opened from page2" }, m_events);
        }

        [Fact]
        public void CancelledNavigationStaysOnThePage()
        {
            // This handler is added after the constructor's logger, and setting Cancel stops the
            // move, so no page closes or opens.
            m_page1.GoingToNextPage += (s, e) => e.Cancel = true;

            m_wizard.Next();

            Assert.Same(m_page1, m_wizard.CurrentPage);
            Assert.DoesNotContain(m_events, e => e.Contains("Opened"));
        }

        [Fact]
        public void NextOnTheLastPageFinishesWithOk()
        {
            m_wizard.Next();
            m_events.Clear();

            // Next on the last page does not move; it only raises Finished and sets the host
            // form's DialogResult to OK.
            m_wizard.Next();

            Assert.Same(m_page2, m_wizard.CurrentPage);
            Assert.Equal(new[] { "wizard.Finished" }, m_events);
            Assert.Equal(DialogResult.OK, m_form.DialogResult);
        }

        [Fact]
        public void BackOnTheFirstPageThrows()
        {
            // Back on the first page throws and leaves the current page as it was.
            Assert.Throws<ArgumentOutOfRangeException>(() => m_wizard.Back());
            Assert.Same(m_page1, m_wizard.CurrentPage);
        }

        [Fact]
        public void RemovingTheOnlyPageLeavesNoCurrentPage()
        {
            // With both pages removed there is no current page, and Next is disabled.
            m_wizard.Pages.Remove(m_page2);
            m_wizard.Pages.Remove(m_page1);

            Assert.Null(m_wizard.CurrentPage);
            Assert.False(m_wizard.NextButtonEnabled);
        }

        [Fact]
        public void RemovingTheFirstPageLeavesBackDisabledOnTheOnlyPage()
        {
            // Removing the current first page makes page2 current; as the only page it is now
            // first, so Back is disabled.
            m_wizard.Pages.Remove(m_page1);

            Assert.Same(m_page2, m_wizard.CurrentPage);
            Assert.False(m_wizard.BackButtonEnabled);
        }

        [Fact]
        public void APageAddedAfterClearingCanBeFinished()
        {
            // After Clear, the next page added becomes current, and Next stays enabled because
            // Next on a last page finishes the wizard.
            m_wizard.Pages.Clear();
            m_wizard.Pages.Add(m_page1);

            Assert.Same(m_page1, m_wizard.CurrentPage);
            Assert.True(m_wizard.NextButtonEnabled);
        }

        [Fact]
        public void AWizardWithoutPagesLoads()
        {
            // A wizard with no pages must still load on a shown form; it has no current page, yet
            // the form still gets a CancelButton.
            using (Form form = new Form())
            {
                Wizard wizard = new Wizard();
                form.Controls.Add(wizard);

                form.Show();

                Assert.Null(wizard.CurrentPage);
                Assert.NotNull(form.CancelButton);
            }
        }
    }
}
