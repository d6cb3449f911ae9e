using System.CodeDom.Compiler;
using System.Diagnostics.CodeAnalysis;
using System.Resources;
using System.Runtime.CompilerServices;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Drawing;

namespace Bribelio.WinForms
{
   [GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")]
   [DebuggerNonUserCode]
   internal class Images
	{
      private static ResourceManager resourceMan;
      private static CultureInfo resourceCulture;

      [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
      internal Images()
      {
      }

      [EditorBrowsable(EditorBrowsableState.Advanced)]
      internal static ResourceManager ResourceManager
      {
         get
         {
            if (object.ReferenceEquals(resourceMan, null))
            {
               ResourceManager temp = new ResourceManager("Bribelio.WinForms.Images", typeof(Images).Assembly);
               resourceMan = temp;
            }
            return resourceMan;
         }
      }
      [EditorBrowsable(EditorBrowsableState.Advanced)]
      internal static CultureInfo Culture
      {
         get
         {
            return resourceCulture;
         }
         set
         {
            resourceCulture = value;
         }
      }
      internal static Bitmap NormalCollapseButton
      {
         get
         {
            object obj = ResourceManager.GetObject("NormalCollapseButton", resourceCulture);
            return ((Bitmap)(obj));
         }
      }
      internal static Bitmap NormalCollapseButtonHovered
      {
         get
         {
            object obj = ResourceManager.GetObject("NormalCollapseButtonHovered", resourceCulture);
            return ((Bitmap)(obj));
         }
      }
      internal static Bitmap NormalExpandButton
      {
         get
         {
            object obj = ResourceManager.GetObject("NormalExpandButton", resourceCulture);
            return ((Bitmap)(obj));
         }
      }
      internal static Bitmap NormalExpandButtonHovered
      {
         get
         {
            object obj = ResourceManager.GetObject("NormalExpandButtonHovered", resourceCulture);
            return ((Bitmap)(obj));
         }
      }
      internal static Bitmap SpecialCollapseButton
      {
         get
         {
            object obj = ResourceManager.GetObject("SpecialCollapseButton", resourceCulture);
            return ((Bitmap)(obj));
         }
      }
      internal static Bitmap SpecialCollapseButtonHovered
      {
         get
         {
            object obj = ResourceManager.GetObject("SpecialCollapseButtonHovered", resourceCulture);
            return ((Bitmap)(obj));
         }
      }
      internal static Bitmap SpecialExpandButton
      {
         get
         {
            object obj = ResourceManager.GetObject("SpecialExpandButton", resourceCulture);
            return ((Bitmap)(obj));
         }
      }
      internal static Bitmap SpecialExpandButtonHovered
      {
         get
         {
            object obj = ResourceManager.GetObject("SpecialExpandButtonHovered", resourceCulture);
            return ((Bitmap)(obj));
         }
      }
      internal static Bitmap SymbolCollapseButton
      {
         get
         {
            object obj = ResourceManager.GetObject("SymbolCollapseButton", resourceCulture);
            return ((Bitmap)(obj));
         }
      }
      internal static Bitmap SymbolExpandButton
      {
         get
         {
            object obj = ResourceManager.GetObject("SymbolExpandButton", resourceCulture);
            return ((Bitmap)(obj));
         }
      }

      internal static Bitmap WizardHeaderIcon
      {
         get
         {
            object obj = ResourceManager.GetObject("WizardHeaderIcon", resourceCulture);
            return ((Bitmap)(obj));
         }
      }

      internal static Bitmap WizardSideBanner
      {
         get
         {
            object obj = ResourceManager.GetObject("WizardSideBanner", resourceCulture);
            return ((System.Drawing.Bitmap)(obj));
         }
      }
   }
}
