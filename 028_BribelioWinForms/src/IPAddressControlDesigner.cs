using System.Windows.Forms.Design;

namespace Bribelio.WinForms
{
   /// <summary>
   /// This class customizes the designer of the IPAddressControl
   /// </summary>
   public class IPAddressControlDesigner : ControlDesigner
   {
      #region Public methods

      /// <summary>
      /// Return the current SelectionRules for the IPAddressControl
      /// </summary>
      public override SelectionRules SelectionRules
      {
         get
         {
            // When AutoHeight is on, the control sets its own height, so the designer offers only
            // left and right resize handles. Otherwise all four edges can be dragged.
            return (Control as IPAddressControl).AutoHeight ? SelectionRules.Moveable | SelectionRules.Visible | SelectionRules.LeftSizeable | SelectionRules.RightSizeable :
                                                                                          SelectionRules.Moveable | SelectionRules.Visible | SelectionRules.TopSizeable | SelectionRules.BottomSizeable | SelectionRules.LeftSizeable | SelectionRules.RightSizeable;
         }
      }

      #endregion
   }
}
