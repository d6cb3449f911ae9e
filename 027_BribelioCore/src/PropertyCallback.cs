using System;
using System.Globalization;
using System.Reflection;
using Bribelio.Core.Multitasking;

namespace Bribelio.Core
{
  ///<summary>
  /// A callback object that's been designed to interact with a given <typeparamref name="TPropertyValue"/> property.
  ///</summary>
  ///<typeparam name="TPropertyValue">The type you plan to use the property for.</typeparam>
  public class PropertyCallback<TPropertyValue>
  {
    /// <summary>
    /// Creates a new instance of <c>PropertyCallback&lt;<typeparamref name="TPropertyValue"/>&gt;</c>,
    /// which will be configured to target the instance property you specify.  If you need to target a
    /// static property, use the alternate constructor.
    /// </summary>
    /// <param name="instance">The instance containing a property you want to access later.</param>
    /// <param name="propertyName">The name of the property you want to access later in the instance you specify.</param>
    /// <exception cref="ArgumentNullException">One or both parameters are <c>null</c>.</exception>
    public PropertyCallback(object instance, string propertyName)
    {
      if (instance == null)
      {
        throw new ArgumentNullException("instance");
      }
      if (propertyName == null)
      {
        throw new ArgumentNullException("propertyName");
      }
      m_target = instance;
      // Stores the runtime type, so properties declared only on a derived class are still found.
      m_targetType = instance.GetType();
      m_property = FetchPropertyInfo(false, m_targetType, propertyName);
    }

    /// <summary>
    /// Creates a new instance of PropertyCallback set up to target the static property you specify.
    /// </summary>
    /// <param name="targetType">The type containing a static property you want to access later.</param>
    /// <param name="staticPropertyName">The name of the property you want to access later on the type you specify.</param>
    /// <exception cref="ArgumentNullException">One or both parameters are <c>null</c>.</exception>
    public PropertyCallback(Type targetType, string staticPropertyName)
    {
      if (targetType == null)
      {
        throw new ArgumentNullException("targetType");
      }
      if (staticPropertyName == null)
      {
        throw new ArgumentNullException("staticPropertyName");
      }
      // A null target is what GetValue and SetValue take for a static property.
      m_target = null;
      m_targetType = targetType;
      m_property = FetchPropertyInfo(true, targetType, staticPropertyName);
    }

    public object Target
    {
      get { return m_target; }
    }

    public Type TargetType
    {
      get { return m_targetType; }
    }

    public string PropertyName
    {
      get { return m_property.Name; }
    }

    public PropertyInfo PropertyInfo
    {
      get { return m_property; }
    }

    /// <summary>
    /// Gets or sets the value of the targeted property.  When getting, this is the same type
    /// as the <typeparamref name="TPropertyValue"/> you pass into <c>PropertyCallback</c>.
    /// </summary>
    public TPropertyValue PropertyValue
    {
      // The cast can throw if the property's runtime value is not a TPropertyValue.
      get { return (TPropertyValue) m_property.GetValue(m_target, null); }
      set { m_property.SetValue(m_target, value, null); }
    }

    public override string ToString()
    {
      return m_targetType.FullName + '.' + m_property.Name;
    }

    public override int GetHashCode()
    {
      // The target is mixed in only when present, so static callbacks hash on type and property
      // alone.
      Int32 hash = m_targetType.GetHashCode() ^ m_property.GetHashCode();
      if (m_target != null)
      {
        hash ^= m_target.GetHashCode();
      }
      return hash;
    }

    private static PropertyInfo FetchPropertyInfo(bool isStaticProperty, Type targetType, string propertyName)
    {
      BindingFlags flags;
      if (isStaticProperty)
      {
        flags = BindingFlags.Static;
      }
      else
      {
        flags = BindingFlags.Instance;
      }
      // Non-public properties are included, so private members can be reached by name.
      flags |= BindingFlags.Public | BindingFlags.NonPublic;

      // GetProperty throws AmbiguousMatchException when more than one property of this name
      // matches these flags.
      PropertyInfo property = targetType.GetProperty(propertyName, flags);
      if (property == null)
      {
        const string msg1 = "PropertyCallback was unable to access {0} property '{1}' from type '{2}'.";
        string message = String.Format(
          CultureInfo.InvariantCulture,
          msg1,
          isStaticProperty ? "static" : "instance",
          propertyName,
          targetType.FullName);
        // A missing property fails here in the constructor rather than on first use.
        throw new TargetException(message);
      }

      // The user can use a base class when they call PropertyCallback, but the property value must at least be type compatible.
      if (property.PropertyType != typeof(TPropertyValue) && !property.PropertyType.IsSubclassOf(typeof(TPropertyValue)) &&
          !(typeof(TPropertyValue).IsInterface && typeof(TPropertyValue).IsAssignableFrom(property.PropertyType)))
      {
        const string msg2 =
          "{0} property '{1}' belonging to type '{2}' has a value type of '{3}' which doesn't match PropertyCallback's expected value type of '{4}'.";
        string message = String.Format(
          CultureInfo.InvariantCulture,
          msg2,
          isStaticProperty ? "Static" : "Instance",
          propertyName,
          targetType.FullName,
          property.PropertyType.FullName,
          typeof (TPropertyValue).FullName);
        throw new TargetException(message);
      }

      return property;
    }

    public bool Equals(PropertyCallback<TPropertyValue> callback)
    {
      if (callback == null)
      {
        return false;
      }
      // Targets compare by reference, and properties by name rather than by PropertyInfo.
      return
        m_target == callback.m_target &&
        m_targetType.Equals(callback.m_targetType) &&
        m_property.Name.Equals(callback.m_property.Name);
    }

    public override bool Equals(object obj)
    {
      PropertyCallback<TPropertyValue> callback = obj as PropertyCallback<TPropertyValue>;
      if (callback == null)
      {
        return false;
      }
      return Equals(callback);
    }

    private object m_target;
    private Type m_targetType;
    private PropertyInfo m_property;
  }
}
