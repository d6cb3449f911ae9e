using System;
using System.Globalization;
using System.Resources;

namespace Bribelio.Core.Resources
{
  /// <summary>
  ///   A named resource of a resource class, whose value is fetched on demand in a given culture.
  /// </summary>
  /// 
  /// <threadsafety static="true" instance="false"/>
  /// 
  public class Resource<TResourceValue>
  {
    /// <summary>
    ///   Creates a resource read through <paramref name="resourceManager"/>.
    /// </summary>
    /// 
    public Resource (ResourceManager resourceManager, string resourceName)
    {
      if (resourceManager == null)
        throw new ArgumentNullException ("resourceManager");

      if (resourceName == null)
        throw new ArgumentNullException ("resourceName");

      m_resourceManager = resourceManager;
      m_resourceName    = resourceName;
    }


    /// <summary>
    ///   Gets the resource's name.
    /// </summary>
    /// 
    public string Name
    {
      get { return m_resourceName; }
    }


    /// <summary>
    ///   Gets the resource manager the value is read through.
    /// </summary>
    /// 
    public ResourceManager ResourceManager
    {
      get { return m_resourceManager; }
    }


    /// <summary>
    ///   Fetches the value for <paramref name="culture"/>; a null culture means the current UI
    ///   culture.
    /// </summary>
    /// 
    public TResourceValue FetchValue (CultureInfo culture)
    {
      return (TResourceValue) m_resourceManager.GetObject (m_resourceName, culture);
    }


    /// <summary>
    ///   Fetches the value for the current UI culture.
    /// </summary>
    /// 
    public TResourceValue FetchLocalizedValue()
    {
      return FetchValue (CultureInfo.CurrentUICulture);
    }


    /// <summary>
    ///   Fetches the value for the invariant culture.
    /// </summary>
    /// 
    public TResourceValue FetchInvariantValue()
    {
      return FetchValue (CultureInfo.InvariantCulture);
    }


    /// <summary>
    ///   Returns the resource's <see cref="Name">name</see>.
    /// </summary>
    /// 
    public override string ToString()
    {
      return m_resourceName;
    }


    private ResourceManager m_resourceManager;
    private string          m_resourceName;
  }
}  // Bribelio.Core.Resources
