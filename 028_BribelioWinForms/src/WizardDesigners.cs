/*
 * Adds design-time behaviour for the wizard controls on top of ParentControlDesigner. While the
 * Wizard is the primary selection, WizardDesigner catches left-button clicks and passes their
 * position to the wizard, so its buttons can be used on the design surface instead of the designer
 * handling the click. The header, info-panel and page designers hide the grid and remove
 * properties from what the designer exposes. The page designer also locks pages against moving and
 * resizing.
 */
#region WhidbeyProject Using Directives

using System;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel.Design;
using System.Drawing;
using System.Collections;

#endregion End of WhidbeyProject Using Directives

namespace Bribelio.WinForms
{
    public class WizardDesigner : ParentControlDesigner
    {
        /// <summary>
        /// These are the Win32 ids for a left-button press and a left-button double-click. Both
        /// carry the client-area cursor position in LParam.
        /// </summary>
        private const int WM_LBUTTONDOWN = 0x0201;
        private const int WM_LBUTTONDBLCLK = 0x0203;

        protected override bool DrawGrid
        {
            get
            {
                return false;
            } 
        }

        protected override void WndProc(ref Message m)
        {
            if ((m.Msg == WM_LBUTTONDBLCLK) || (m.Msg == WM_LBUTTONDOWN))
            {

                ISelectionService s = null;
                Wizard wizard = null;

                // check if wizard is the primary selection
                s = (ISelectionService)GetService(typeof(ISelectionService));
                if (s != null)
                {
                    // A failed cast leaves wizard null, so a click with any other control selected
                    // goes to the base handler.
                    wizard = s.PrimarySelection as Wizard;
                }

                // enable hittesting of the Wizard buttons if the Wizard is the primary selection
                if (wizard != null)
                {
                    // x is in the low 16 bits of LParam and y in the high 16 bits. Casting each to
                    // short keeps negative values: LParam 0x00200010 gives x = 16, y = 32, and a
                    // low word of 0xFFFF gives x = -1.
                    int x = (short)((int)m.LParam & 0xFFFF);
                    int y = (short)(((int)m.LParam >> 16) & 0xFFFF);

                    wizard.ClickButtons(m.HWnd, new Point(x,y));

                    // Returning without calling base.WndProc skips the designer's usual handling
                    // of this click.
                    return;
                }
            }
        
            base.WndProc(ref m);
        }

    }

    public class WizardHeaderDesigner : ParentControlDesigner
    {
        protected override bool DrawGrid
        {
            get
            {
                return false;
            } 
        }

        /// <summary>
        /// BackgroundImage and DrawGrid are removed after the base filtering, so they are not
        /// offered for the header at design time.
        /// </summary>
        protected override void PreFilterProperties(IDictionary properties)
        {
            base.PreFilterProperties(properties);

            if (properties.Contains("BackgroundImage"))
            {
                properties.Remove("BackgroundImage");
            }
            if (properties.Contains("DrawGrid"))
            {
                properties.Remove("DrawGrid");
            }
        }
    }

    public class WizardInfoPanelDesigner : ParentControlDesigner 
    {
        protected override bool DrawGrid
        {
            get
            {
                return false;
            } 
        }


        protected override void PreFilterProperties(IDictionary properties)
        {
            base.PreFilterProperties(properties); 

            if (properties.Contains("BackgroundImage"))
            {
                properties.Remove("BackgroundImage");
            }
        }
    }
    
    public class WizardPageDesigner : ParentControlDesigner 
    {
        public override SelectionRules SelectionRules
        {
            get
            {
                // Locked means the page cannot be moved or resized with the mouse in the designer.
                return SelectionRules.Locked;
            } 
        }

        protected override void PreFilterProperties(IDictionary properties) 
        {
            base.PreFilterProperties(properties);

            // Layout, visibility and tab properties are kept out of what the designer exposes for
            // a page.
            RemovePropertyFrom(properties, "Dock");
            RemovePropertyFrom(properties, "BorderStyle");
            RemovePropertyFrom(properties, "Location");
            RemovePropertyFrom(properties, "AutoSize");
            RemovePropertyFrom(properties, "AutoSizeMode");
            RemovePropertyFrom(properties, "Enabled");
            RemovePropertyFrom(properties, "Visible");
            RemovePropertyFrom(properties, "TabStop");
            RemovePropertyFrom(properties, "TabIndex");
            RemovePropertyFrom(properties, "MaximumSize");
            RemovePropertyFrom(properties, "MinimumSize");
            RemovePropertyFrom(properties, "Location");
        }

        /// <summary>
        /// Contains is checked first, so a name the base filtering did not include is skipped.
        /// </summary>
        private static void RemovePropertyFrom(IDictionary properties, string propertyName)
        {
            if (properties.Contains(propertyName))
            {
                properties.Remove(propertyName);
            }
        }
    }
}
