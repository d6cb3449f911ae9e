/*
 * Attaches to one TreeView at a time, turns on its protected DoubleBuffered property by
 * reflection, and gives its native window the "explorer" visual theme when the operating system
 * supports themes. The TreeView setter unhooks the previous control's HandleCreated event and
 * hooks the new one. If the new control already has a handle, the setter applies the theme at
 * once; otherwise the HandleCreated handler applies it later. Dispose clears the property, so the
 * extender drops its subscription.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

using Bribelio.Win32;

namespace Bribelio.WinForms
{
    /// <summary>Extends a TreeView as ListViewExtender does a ListView: the Explorer look where the
    /// operating system has themes, and double buffering against flicker.</summary>
    [ToolboxItem(true), DesignTimeVisible(true)]
    public class TreeViewExtender : Component
    {
        private System.ComponentModel.IContainer components;
        private TreeView m_treeView;

        public TreeViewExtender()
            : this(null)
        {
        }

        public TreeViewExtender(System.ComponentModel.IContainer container)
        {
            if (container != null)
            {
                // Registering with the container lets the container dispose this extender together
                // with its other components.
                container.Add(this);
            }

            this.components = new System.ComponentModel.Container();
            m_treeView = null;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (m_treeView != null)
                {
                    // Cleared through the property rather than the field, so the HandleCreated
                    // handler is removed and the control no longer refers to this extender.
                    TreeView = null;
                }

                if (components != null)
                {
                    components.Dispose();
                }
            }

            base.Dispose(disposing);
        }

        /// <summary>Gets or sets the TreeView control to be extended.</summary>
        [DefaultValue(typeof(TreeView), "Nothing"), Description("The TreeView control to be extended.")]
        public TreeView TreeView
        {
            get
            {
                return m_treeView;
            }
            set
            {
                // Assigning the current control again returns here, so nothing is unhooked,
                // rehooked or themed a second time.
                if ((object)value == (object)m_treeView)
                {
                    return;
                }

                if (m_treeView != null)
                {
                    m_treeView.HandleCreated -= m_treeView_HandleCreated;
                }

                m_treeView = value;

                if (m_treeView != null)
                {
                    m_treeView.HandleCreated += m_treeView_HandleCreated;

                    // DoubleBuffered is protected on Control, so it can only be set through
                    // reflection.
                    m_treeView.GetType().InvokeMember("DoubleBuffered",
                        System.Reflection.BindingFlags.SetProperty |
                        System.Reflection.BindingFlags.Instance |
                        System.Reflection.BindingFlags.NonPublic, null, m_treeView, new object[] { true }, System.Globalization.CultureInfo.InvariantCulture);

                    // Without a handle, HandleCreated fires later and applies the theme. With a
                    // handle, that event has already passed, so the theme must be applied now.
                    if (m_treeView.IsHandleCreated)
                    {
                        ApplyTheme();
                    }
                }
            }
        }

        private void m_treeView_HandleCreated(object sender, EventArgs e)
        {
            ApplyTheme();
        }

        /// <summary>The theme belongs to the native window, so it is applied again whenever the
        /// handle is recreated.</summary>
        private void ApplyTheme()
        {
            // Skipped in the designer, where the control keeps its default look.
            if (m_treeView == null || this.DesignMode)
            {
                return;
            }

            // Themes may be absent from the operating system, and then the call is skipped.
            if (System.Windows.Forms.OSFeature.Feature.IsPresent(System.Windows.Forms.OSFeature.Themes))
            {
                NativeMethods.SetWindowTheme(m_treeView.Handle, "explorer", null);
            }
        }
    }
}
