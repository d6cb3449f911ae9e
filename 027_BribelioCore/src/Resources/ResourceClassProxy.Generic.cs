using System;
using System.Collections.Generic;
using System.Globalization;
using System.Resources;

namespace Bribelio.Core.Resources
{
  /// <summary>
  ///   Bypasses code marshalling performed by ASP .NET, allowing a Web 
  ///   application to access a resource class's members.
  ///   All resource values are of type <c>TResourceValue</c>.
  /// </summary>
  /// 
  /// <remarks>
  /// <para>In most cases one should use <see cref="ResourceClassProxy"/> 
  /// instead of this class, as the former is more generic than the later.</para>
  ///   <para>Some resource identifiers may fall in the same name pattern as 
  ///     those used to represent resource classes in Visual Studio. 
  ///     If that is the case, doing:
  ///   <code>
  /// ResourceClassProxy&lt;T&gt; aProxy = new ResourceClassProxy&lt;T&gt; ( aResourceClassType );
  /// aProxy.FetchResource ( "My.Resource" );
  /// </code>
  ///     would resolve to a resource class, instead of a resource. In this 
  ///     situation, the programmer can choose to replace the resource 
  ///     identifier with something else, or do:
  ///   <code>
  /// ResourceClassProxy&lt;T&gt; aProxy = new ResourceClassProxy&lt;T&gt; ( aResourceClassType );
  /// aProxy.FetchResource ( ".My.Resource" ); // Beware of the dot at the beginning
  /// </code></para>
  /// </remarks>
  /// 
  /// <threadsafety static="true" instance="false" />
  /// 
  public class ResourceClassProxy<TResourceValue>
  {
    #region PUBLIC INTERFACE

    /// <summary>
    ///   Creates a new instance of a 
    ///   <see cref="ResourceClassProxy&lt;TResourceValue&gt;"/>.
    ///   </summary>
    ///   
    /// <param name="resourceProxy">
    ///   The untyped proxy of the resource class represented by the proxy.
    /// </param>
    public ResourceClassProxy (ResourceClassProxy resourceProxy)
    {
      // This proxy only forwards to the untyped one, which holds all state; several typed proxies
      // may share one untyped proxy.
      if (resourceProxy == null)
        throw new ArgumentNullException ("resourceProxy");

      m_resourceProxy = resourceProxy;
    }


    /// <summary>
    ///   Creates a new instance of a 
    ///   <see cref="ResourceClassProxy&lt;TResourceValue&gt;"/>.
    ///   </summary>
    ///   
    /// <param name="resourceClassType">
    ///   The type of the resource class represented by the proxy.
    /// </param>
    public ResourceClassProxy (Type resourceClassType)
      : this (new ResourceClassProxy (resourceClassType))
    {
    }


    /// <summary>
    ///   Gets the resource class type.
    /// </summary>
    /// 
    /// <seealso cref="ResourceManager"/>
    /// 
    public Type ResourceClassType
    {
      get { return m_resourceProxy.ResourceClassType; }
    }


    /// <summary>
    ///   Gets the resource's resource manager.
    /// </summary>
    /// 
    /// <seealso cref="ResourceClassType"/>
    /// 
    public ResourceManager ResourceManager
    {
      get { return m_resourceProxy.ResourceManager; }
    }


    /// <summary>
    ///   Validates a resource belonging to the proxy's resource class.
    /// </summary>
    /// 
    public void ValidateResource (string resourceName)
    {
      // Every member fixes the type argument to TResourceValue and delegates unchanged, so null
      // and empty names behave exactly as in the untyped proxy.
      m_resourceProxy.ValidateResource<TResourceValue> (resourceName);
    }


    /// <summary>
    ///   Validates a collection of resources belonging to the proxy's 
    ///   resource class.
    /// </summary>
    /// 
    public void ValidateResources (IEnumerable<string> resourceNames)
    {
      m_resourceProxy.ValidateResources<TResourceValue> (resourceNames);
    }


    /// <summary>
    ///   Fetches a resource belonging to the proxy's resource class.
    /// </summary>
    /// 
    public Resource<TResourceValue> FetchResource (string resourceName)
    {
      return m_resourceProxy.FetchResource<TResourceValue> (resourceName);
    }


    /// <summary>
    ///   Fetches a resource <i>value</i> belonging to the proxy's resource 
    ///   class.
    /// </summary>
    /// 
    public TResourceValue FetchValue (CultureInfo culture, string resourceName)
    {
      return m_resourceProxy.FetchValue<TResourceValue> (culture, resourceName);
    }


    /// <summary>
    ///   Fetches a resource <i>value</i> belonging to the proxy's resource 
    ///   class, using the current culture.
    /// </summary>
    /// 
    public TResourceValue FetchLocalizedValue (string resourceName)
    {
      return m_resourceProxy.FetchLocalizedValue<TResourceValue> (resourceName);
    }


    /// <summary>
    ///   Fetches a resource <i>value</i> belonging to the proxy's resource 
    ///   class, using the invariant culture.
    /// </summary>
    /// 
    public TResourceValue FetchInvariantValue (string resourceName)
    {
      return m_resourceProxy.FetchInvariantValue<TResourceValue> (resourceName);
    }


    /// <summary>
    ///   Checks a resource's existence.
    /// </summary>
    /// 
    public bool HasResource (string resourceName)
    {
      // Returns false rather than throwing for null, empty, missing or mistyped resources.
      return m_resourceProxy.HasResource<TResourceValue> (resourceName);
    }


    #endregion  // PUBLIC INTERFACE

    #region PRIVATE MEMBERS

    /// <summary>
    /// Never reassigned after construction and never null.
    /// </summary>
    private ResourceClassProxy m_resourceProxy;
    #endregion  // PRIVATE MEMBERS
  }
}  // Bribelio.Core.Resources
