using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Resources;

namespace Bribelio.Core.Resources
{
  /// <summary>
  ///   Bypasses code marshalling performed by ASP .NET, allowing a Web 
  ///   application to access a resource class's members.
  /// </summary>
  /// 
  /// <remarks>
  ///   Although the <see cref="ResourceLocator"/> class encapsulates access to
  ///   resource classes, it is unable to access the resource classes' members
  ///   when hosted in an ASP .NET Web application. This problem is caused by a
  ///   marshalling 'feature' of ASP .NET that moves all executable code to a
  ///   different directory, breaking all dependencies in the process. To work
  ///   around this problem, a proxy object is used, which is responsible for
  ///   dynamically loading and accessing a resource class. 
  /// </remarks>
  /// 
  /// <threadsafety static="true" instance="false"/>
  /// 
  public class ResourceClassProxy
  {
    // PUBLIC INTERFACE

    /// <summary>
    ///   Creates a proxy for the specified resource class.
    /// </summary>
    /// 
    /// <param name="resourceClassType">
    ///   The type of the resource class represented by the proxy.
    /// </param>
    /// 
    public ResourceClassProxy (Type resourceClassType)
    {
      // A null type is rejected here, before FetchResourceManager would dereference it for the
      // error message.
      if (resourceClassType == null)
        throw new ArgumentNullException ("resourceClassType");

      m_resourceClassType = resourceClassType;
      // The manager is resolved once per proxy, so a type without a readable ResourceManager
      // property fails at construction with InvalidOperationException rather than on the first
      // fetch.
      m_resourceManager   = FetchResourceManager (resourceClassType);
    }


    /// <summary>
    ///   Gets the resource class type.
    /// </summary>
    /// 
    /// <seealso cref="ResourceManager"/>
    /// 
    public Type ResourceClassType
    {
      get { return m_resourceClassType; }
    }


    /// <summary>
    ///   Gets the resource's resource manager.
    /// </summary>
    /// 
    /// <seealso cref="ResourceClassType"/>
    /// 
    public ResourceManager ResourceManager
    {
      get { return m_resourceManager; }
    }


    /// <summary>
    ///   Validates a resource belonging to the proxy's resource class.
    /// </summary>
    /// 
    [SuppressMessage("Microsoft.Performance", "CA1804:RemoveUnusedLocals", MessageId = "stringPropertyCallback")]
    [SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter")]
    [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "Bribelio.Core.PropertyCallback`1<type parameter.TResourceValue>")]
    public void ValidateResource<TResourceValue> (string resourceName)
    {
      if (resourceName == null)
        throw new ArgumentNullException ("resourceName");

      if (resourceName.Length <= 0)
        throw new ArgumentException ("Resource name cannot be empty.", "resourceName");

      // The instance is discarded on purpose: constructing the PropertyCallback is the validation,
      // and any failure surfaces as whatever exception its constructor throws.
      new PropertyCallback<TResourceValue> (m_resourceClassType, resourceName);
    }


    /// <summary>
    ///   Validates resources belonging to the proxy's resource class.
    /// </summary>
    /// 
    [SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter")]
    public void ValidateResources<TResourceValue> (IEnumerable<string> resourceNames)
    {
      // A null sequence is not checked and fails on enumeration; validation stops at the first
      // invalid name, so later names are never checked.
      foreach (string resourceName in resourceNames)
        ValidateResource<TResourceValue> (resourceName);
    }


    /// <summary>
    ///   Checks a resource's existence.
    /// </summary>
    /// 
    [SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter")]
    [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
    public bool HasResource<TResourceValue> (string resourceName)
    {
      // Null and empty names report false instead of throwing, unlike ValidateResource.
      if (resourceName == null)
        return false;

      if (resourceName.Length <= 0)
        return false;

      // Every exception from validation, of any type, is turned into false; a resource that exists
      // but has an incompatible value type also yields false.
      try
      {
        ValidateResource<TResourceValue> (resourceName);
      }
      catch
      {
        return false;
      }
      
      return true;
    }


    /// <summary>
    ///   Fetches a resource belonging to the proxy's resource class.
    /// </summary>
    /// 
    [SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter")]
    public Resource<TResourceValue> FetchResource<TResourceValue> (string resourceName)
    {
      // Validation runs before the Resource is built, so an unknown name throws here and never
      // produces a Resource object.
      ValidateResource<TResourceValue> (resourceName);

      return new Resource<TResourceValue> (m_resourceManager, resourceName);
    }


    /// <summary>
    ///   Fetches a resource <i>value</i> belonging to the proxy's resource 
    ///   class.
    /// </summary>
    /// 
    [SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter")]
    public TResourceValue FetchValue<TResourceValue> (CultureInfo culture, string resourceName)
    {
      // Each call validates again and creates a new Resource; callers fetching many values should
      // keep the Resource from FetchResource.
      return FetchResource<TResourceValue> (resourceName).FetchValue (culture);
    }


    /// <summary>
    ///   Fetches a resource <i>value</i> belonging to the proxy's resource 
    ///   class, using the current culture.
    /// </summary>
    /// 
    [SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter")]
    public TResourceValue FetchLocalizedValue<TResourceValue> (string resourceName)
    {
      return FetchResource<TResourceValue> (resourceName).FetchLocalizedValue();
    }


    /// <summary>
    ///   Fetches a resource <i>value</i> belonging to the proxy's resource 
    ///   class, using the invariant culture.
    /// </summary>
    /// 
    [SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter")]
    public TResourceValue FetchInvariantValue<TResourceValue> (string resourceName)
    {
      return FetchResource<TResourceValue> (resourceName).FetchInvariantValue();
    }


    /// <summary>
    ///   Validates a resource from a resource class.
    /// </summary>
    /// 
    [SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter")]
    public static void ValidateResource<TResourceValue> (Type resourceClassType, string resourceName)
    {
      // Each static helper builds a throwaway proxy, so the resource manager lookup is repeated on
      // every call.
      var proxy = new ResourceClassProxy (resourceClassType);
      proxy.ValidateResource<TResourceValue> (resourceName);
    }


    /// <summary>
    ///   Validates resources from a resource class.
    /// </summary>
    /// 
    [SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter")]
    public static void ValidateResources<TResourceValue> (Type resourceClassType, IEnumerable<string> resourceNames)
    {
      var proxy = new ResourceClassProxy (resourceClassType);
      proxy.ValidateResources<TResourceValue> (resourceNames);
    }


    /// <summary>
    ///   Checks for a particular resource in a given resource class.
    /// </summary>
    /// 
    [SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter")]
    public static bool HasResource<TResourceValue> (Type resourceClassType, string resourceName)
    {
      var proxy = new ResourceClassProxy (resourceClassType);
      return proxy.HasResource<TResourceValue> (resourceName);
    }


    /// <summary>
    ///   Fetches a resource that is stored in a particular resource class.
    /// </summary>
    /// 
    [SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter")]
    public static Resource<TResourceValue> FetchResource<TResourceValue> (Type resourceClassType, string resourceName)
    {
      var proxy = new ResourceClassProxy (resourceClassType);
      return proxy.FetchResource<TResourceValue> (resourceName);
    }


    // IMPLEMENTATION

    private static ResourceManager FetchResourceManager (Type resourceClassType)
    {
      PropertyCallback<ResourceManager> item;

      try
      {
        // The resource class is recognised only by a property named "ResourceManager" that yields
        // a ResourceManager.
        item = new PropertyCallback<ResourceManager> (resourceClassType, "ResourceManager");
      }
      catch (Exception error)
      {
        // The original failure is kept as the inner exception so the cause stays visible.
        string message = "Type '" + resourceClassType.FullName + "' is not a resource class.";
        throw new InvalidOperationException (message, error);
      }

      return item.PropertyValue;
    }


    private Type            m_resourceClassType;
    private ResourceManager m_resourceManager;
  }
}  // Bribelio.Core.Resources
