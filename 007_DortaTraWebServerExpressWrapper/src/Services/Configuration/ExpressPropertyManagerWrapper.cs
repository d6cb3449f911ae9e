/*
 * Adapts the static PropertyManager to an injectable interface by sending the generic Get and Set
 * to the typed overloads for string, bool, int and double. The event forwards subscriptions
 * straight to PropertyManager.ModifiedProperty.
 */
using System;
using DortaTra.Database.Properties;

namespace DortaTra.WebServer.ExpressWrapper.Services.Configuration
{
  public class ExpressPropertyManagerWrapper : IExpressPropertyManagerWrapper
  {
    public T Get<T>(string propertyKey, T defaultValue)
    {
      // The match is on the exact type. Any other T, such as long or a nullable, returns
      // defaultValue without reading the store. The cast goes through object because a generic T
      // can't be cast directly to a concrete type.
      Type type = typeof(T);

      if (type.Equals(typeof(string)))
      {
        string defaultString = (string)(object)defaultValue;

        defaultString = PropertyManager.Get(propertyKey, defaultString);
        return (T)(object)defaultString;
      }

      if (type.Equals(typeof(bool)))
      {
        bool defaultBool = (bool)(object)defaultValue;

        defaultBool = PropertyManager.Get(propertyKey, defaultBool);
        return (T)(object)defaultBool;
      }

      if (type.Equals(typeof(int)))
      {
        int defaultInt = (int)(object)defaultValue;

        defaultInt = PropertyManager.Get(propertyKey, defaultInt);
        return (T)(object)defaultInt;
      }

      if (type.Equals(typeof(double)))
      {
        double defaultDouble = (double)(object)defaultValue;

        defaultDouble = PropertyManager.Get(propertyKey, defaultDouble);
        return (T)(object)defaultDouble;
      }

      return defaultValue;
    }

    /// <summary>
    /// An unsupported T writes nothing and returns false.
    /// </summary>
    public bool Set<T>(string propertyKey, T value)
    {
      Type type = typeof(T);
      bool result = false;

      if (type.Equals(typeof(string)))
      {
        string valueString = (string)(object)value;

        result = PropertyManager.Set(propertyKey, valueString);
      }
      else if (type.Equals(typeof(bool)))
      {
        bool valueBool = (bool)(object)value;

        result = PropertyManager.Set(propertyKey, valueBool);
      }
      else if (type.Equals(typeof(int)))
      {
        int valueInt = (int)(object)value;

        result = PropertyManager.Set(propertyKey, valueInt);
      }
      else if (type.Equals(typeof(double)))
      {
        double valueDouble = (double)(object)value;

        result = PropertyManager.Set(propertyKey, valueDouble);
      }

      return result;
    }

    /// <summary>
    /// There is no backing field, so handlers sit on the static event. Every wrapper instance
    /// shares them, and a handler stays attached until it is removed.
    /// </summary>
    public event EventHandler<EventArgsProperty> PropertyModified
    {
      add { PropertyManager.ModifiedProperty += value; }
      remove { PropertyManager.ModifiedProperty -= value; }
    }
  }
}
