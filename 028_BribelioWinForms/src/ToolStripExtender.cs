/*
 * Connects one ToolStrip to a chosen rendering mode and keeps its renderer in line with that mode.
 * Changing the strip or the mode re-applies the mode to the current strip. A strip that gets
 * replaced is first set back to ManagerRenderMode. None hands rendering back to the manager.
 * Express2006 installs a new ToolStripExpress2006Renderer unless the strip already uses exactly
 * that type in Custom mode. Disposing detaches the strip, so it also returns to manager rendering.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing.Drawing2D;

namespace Bribelio.WinForms
{
    [DesignTimeVisible(true)]
    [ToolboxItem(true)]
    public class ToolStripExtender : Component
    {
        private ToolStrip m_toolStrip = null;
        private ToolStripOverrideRenderMode m_renderMode;

        public ToolStripExtender() : this(null) { }
        public ToolStripExtender(System.ComponentModel.IContainer container)
        {
            // Adding itself to the container means that disposing the container disposes this
            // extender, which in turn detaches the strip.
            if (container != null) container.Add(this);
            InitializeComponent();

            m_toolStrip = null;
            // The field is set directly and matches the DefaultValue attribute. No renderer is
            // applied yet because there is no strip.
            m_renderMode = ToolStripOverrideRenderMode.Express2006;
        }
        [DefaultValue(typeof(ToolStrip), "Nothing")]
        [Description("The ToolStrip control to be extended.")]
        public ToolStrip ToolStrip
        {
            get { return m_toolStrip; }
            set
            {
                // This is a reference comparison, so setting the same strip again does not reapply
                // the renderer.
                if (m_toolStrip == value) return; // Equivalent value
                
                // Restore to default the ToolStrip being disconnected
                if (m_toolStrip != null) m_toolStrip.RenderMode = ToolStripRenderMode.ManagerRenderMode; 

                m_toolStrip = value;
                // Applies the current mode to the new strip. For null this does nothing.
                ApplyRenderMode();
            }
        }
        [Description("Overrides the ToolStrip's Renderer with the selected RenderMode. " +
            "Set to None to not override the ToolStrip's Renderer.")]
        [DefaultValue(typeof(ToolStripOverrideRenderMode), "Express2006")]
        public ToolStripOverrideRenderMode RenderMode
        {
            get { return m_renderMode; }
            set
            {
                if (m_renderMode == value) return; // Equivalent value
                m_renderMode = value;
                ApplyRenderMode();
            }
        }
        private void ApplyRenderMode()
        {
            if (m_toolStrip == null) return; // Nothing to set

            switch (m_renderMode)
            {
                case ToolStripOverrideRenderMode.None:
                    // Restore to default to let the manager manage the renderer
                    if (m_toolStrip.Renderer != null) m_toolStrip.Renderer = null; 
                    if (m_toolStrip.RenderMode != ToolStripRenderMode.ManagerRenderMode)
                        m_toolStrip.RenderMode = ToolStripRenderMode.ManagerRenderMode;
                    break;
                case ToolStripOverrideRenderMode.Express2006:
                    // An exact type check: a subclass of the Express2006 renderer also gets
                    // replaced. Assigning Renderer puts the ToolStrip in Custom render mode.
                    if (m_toolStrip.RenderMode != ToolStripRenderMode.Custom || m_toolStrip.Renderer == null ||
                        m_toolStrip.Renderer.GetType() != typeof(ToolStripExpress2006Renderer))
                        m_toolStrip.Renderer = new ToolStripExpress2006Renderer();
                    break;
                // Any mode other than the two handled here throws, whether it is set through the
                // property or reached by changing the strip.
                default: throw new System.NotImplementedException(
                    "The selected RenderMode has not been implemented by the ToolStripExtender.");
            }
        }

        #region Component Designer generated code
        private System.ComponentModel.IContainer components;

        protected override void Dispose(bool disposing)
        {
            if (disposing) {
                // Going through the property setter sets the attached strip back to
                // ManagerRenderMode before the extender goes away.
                if (m_toolStrip != null) this.ToolStrip = null; // Detach control
                if (components != null) components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }
        #endregion
    }
}
