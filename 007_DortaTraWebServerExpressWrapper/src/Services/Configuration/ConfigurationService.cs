/*
 * Keeps a cached snapshot of the system configuration, read from the property manager, and
 * rebuilds it whenever any property changes. After each rebuild it raises UpdatedConfigProperty
 * with the enum value for the changed key, if that key is mapped. UpdateSystemConfiguration writes
 * only the login fields that differ from the snapshot and logs each successful write.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Logging;
using DortaTra.Core;
using DortaTra.WebServer.ExpressWrapper.DataConverters;
using DortaTra.WebServer.ExpressWrapper.Services.Log;
using DortaTra.Database.Properties;

namespace DortaTra.WebServer.ExpressWrapper.Services.Configuration
{
  public class ConfigurationService : IConfigurationService
  {
    protected IExpressPropertyManagerWrapper expressPropertyService;
    protected IExpressLogServicesWrapper expressLogService;
    /// <summary>
    /// This snapshot is replaced as a whole on every modification, so callers that hold an earlier
    /// result keep the old values.
    /// </summary>
    protected LorledorSystemConfiguration systemConfig;

    /// <summary>
    /// Used only in reverse, to find the enum value for the key of a modification event. Keys
    /// missing from this map raise no UpdatedConfigProperty.
    /// </summary>
    protected Dictionary<LorledorSystemConfigurationProperty, string> propertyTranslation = new Dictionary<LorledorSystemConfigurationProperty, string>()
    {
      { LorledorSystemConfigurationProperty.AlarmAckMustSelectPredefined, "alarm_ack_must_select_predefined" },
      { LorledorSystemConfigurationProperty.CumulativeCountsEnable, "dataset_cumulative_counts_enable" },
      { LorledorSystemConfigurationProperty.DifferentialCountsEnable, "dataset_differential_counts_enable" },
      { LorledorSystemConfigurationProperty.IAQCountsEnable, "dataset_IAQ_counts_enable" },
      { LorledorSystemConfigurationProperty.LoginAuthenticate, "login_authenticate" },
      { LorledorSystemConfigurationProperty.LoginEnable, "login_enable" },
      { LorledorSystemConfigurationProperty.LoginEnterName, "login_enter_name" },
      { LorledorSystemConfigurationProperty.LoginOnStartup, "login_on_startup" },
      { LorledorSystemConfigurationProperty.NormalizedCountsEnable, "dataset_normalized_counts_enable" },
      { LorledorSystemConfigurationProperty.SummationCountsEnable, "dataset_summation_counts_enable" },
      { LorledorSystemConfigurationProperty.UserPasswordMinLength, "login_minimum_password_length" }
    };

    public ConfigurationService(IExpressPropertyManagerWrapper propertyManager, IExpressLogServicesWrapper logServiceWrapper)
    {
      expressPropertyService = propertyManager;
      expressPropertyService.PropertyModified += propertyModifiedHandler;

      expressLogService = logServiceWrapper;
      // Defaults come from a fresh LorledorSystemConfiguration wherever a key is absent.
      systemConfig = getSystemConfig();
    }

    public LorledorSystemConfiguration GetSystemConfiguration()
    {
      return systemConfig;
    }

    /// <summary>
    /// Only the five login fields are compared and written; changes to the other fields are
    /// ignored. The result is that of the last write attempted, so a failed earlier write can be
    /// masked by a later success. It is false when no field differs.
    /// </summary>
    public bool UpdateSystemConfiguration(LorledorSystemConfiguration config)
    {
      bool result = false;

      // systemConfig isn't changed here; it is refreshed only by propertyModifiedHandler.
      if (systemConfig.LoginAuthenticate != config.LoginAuthenticate)
      {
        result = setProperty("login_authenticate", config.LoginAuthenticate);
      }
      
      if (systemConfig.LoginEnable != config.LoginEnable)
      {
        result = setProperty("login_enable", config.LoginEnable);
      }
      
      if (systemConfig.LoginEnterName != config.LoginEnterName)
      {
        result = setProperty("login_enter_name", config.LoginEnterName);
      }
      
      if (systemConfig.LoginOnStartup != config.LoginOnStartup)
      {
        result = setProperty("login_on_startup", config.LoginOnStartup);
      }
      
      if (systemConfig.UserPasswordMinLength != config.UserPasswordMinLength)
      {
        result = setProperty("login_minimum_password_length", config.UserPasswordMinLength);
      }

      return result;
    }

    /// <summary>
    /// Each key falls back to the value already in a fresh LorledorSystemConfiguration, so a missing
    /// key keeps that default.
    /// </summary>
    protected LorledorSystemConfiguration getSystemConfig()
    {
      LorledorSystemConfiguration systemConfig = new LorledorSystemConfiguration();

      systemConfig.AlarmAckMustSelectPredefined = expressPropertyService.Get("alarm_ack_must_select_predefined", systemConfig.AlarmAckMustSelectPredefined);
      systemConfig.CumulativeCountsEnable = expressPropertyService.Get("dataset_cumulative_counts_enable", systemConfig.CumulativeCountsEnable);
      systemConfig.DifferentialCountsEnable = expressPropertyService.Get("dataset_differential_counts_enable", systemConfig.DifferentialCountsEnable);
      systemConfig.IAQCountsEnable = expressPropertyService.Get("dataset_IAQ_counts_enable", systemConfig.IAQCountsEnable);
      systemConfig.LoginAuthenticate = expressPropertyService.Get("login_authenticate", systemConfig.LoginAuthenticate);
      systemConfig.LoginEnable = expressPropertyService.Get("login_enable", systemConfig.LoginEnable);
      systemConfig.LoginEnterName = expressPropertyService.Get("login_enter_name", systemConfig.LoginEnterName);
      systemConfig.LoginOnStartup = expressPropertyService.Get("login_on_startup", systemConfig.LoginOnStartup);
      systemConfig.NormalizedCountsEnable = expressPropertyService.Get("dataset_normalized_counts_enable", systemConfig.NormalizedCountsEnable);
      systemConfig.SummationCountsEnable = expressPropertyService.Get("dataset_summation_counts_enable", systemConfig.SummationCountsEnable);
      systemConfig.UserPasswordMinLength = expressPropertyService.Get("login_minimum_password_length", systemConfig.UserPasswordMinLength);

      return systemConfig;
    }
    /// <summary>
    /// Every modification rereads all keys, even when the changed key has nothing to do with this
    /// configuration.
    /// </summary>
    protected void propertyModifiedHandler(object sender, EventArgsProperty e)
    {
      systemConfig = getSystemConfig();

      EventHandler<ConfigurationEventArgs> eventHandler = UpdatedConfigProperty;
      if (eventHandler != null)
      {
        // On a miss, FirstOrDefault returns the default pair, whose value is null. No map entry
        // has a null value, so comparing against that pair separates a miss from a hit.
        KeyValuePair<LorledorSystemConfigurationProperty, string> pair = propertyTranslation.FirstOrDefault((propPair) => { return propPair.Value == e.Key; });
        
        if (!pair.Equals(default(KeyValuePair<LorledorSystemConfigurationProperty, string>)))
        {
          ConfigurationEventArgs args = new ConfigurationEventArgs(pair.Key);

          // Subscribers run after the snapshot is rebuilt, so GetSystemConfiguration already
          // returns the new values.
          eventHandler(this, args);
        }
      }
    }

    /// <summary>
    /// Nothing is logged when Set returns false. Every key uses the same log format string.
    /// </summary>
    protected bool setProperty<T>(string propertyKey, T value)
    {
      bool response = expressPropertyService.Set(propertyKey, value);
      if (response)
      {
        string valueString = "";

        switch (propertyKey)
        {
          case "login_authenticate":
          case "login_enable":
          case "login_enter_name":
          case "login_on_startup":
            // A boolean true logs as "1" and false as "-1". Keys not listed here log an empty
            // string.
            valueString = value.Equals(true) ? 1 + "" : -1 + "";
            break;

          case "login_minimum_password_length":
            valueString = value.ToString();
            break;

          default:
            break;
        }

        string result = string.Format(Strings.LogLoginAuthenticateEnableModified, valueString);
        expressLogService.Write(LogEntryType.Modify, result);
      }

      return response;
    }

    public event EventHandler<ConfigurationEventArgs> UpdatedConfigProperty;
  }
}
