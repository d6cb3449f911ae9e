using System;
using System.Globalization;
using Bribelio.Core.Resources;

namespace Bribelio.Instrumentation
{
  /// <summary>
  /// Provides services for handling resources and localization.
  /// </summary>
  public static class ResourceServices
  {
    /// <summary>
    /// Gets the culture settings that should be used to provide localized text or formatting
    /// to the end-user.
    /// </summary>
    /// <value>Value of <see cref="CultureInfo.CurrentUICulture"/>.</value>
    public static CultureInfo LocalCulture
    {
      get { return CultureInfo.CurrentUICulture; }
    }

    /// <summary>
    /// Gets the culture settings that should be used for program execution, such as string formatting
    /// that is not shown to the end-user:
    /// <code>
    /// Console.Write(value.ToString(ResourceServices.InvariantCulture));
    /// </code>
    /// </summary>
    /// <value>Value of <see cref="CultureInfo.InvariantCulture"/>.</value>
    public static CultureInfo InvariantCulture
    {
      get { return CultureInfo.InvariantCulture; }
    }

    /// <summary>
    /// Loads string resources declared in the Strings class.
    /// </summary>
#if !CODE_ANALYSIS
    [System.Diagnostics.DebuggerNonUserCode]
#endif
    public static ResourceClassProxy<string> Strings
    {
      get
      {
        if (s_stringResources == null)
        {
          Type type = typeof(Strings);
          s_stringResources = new ResourceClassProxy<string>(type);
        }

        return s_stringResources;
      }
    }

    static ResourceClassProxy<string> s_stringResources;
  }
}
