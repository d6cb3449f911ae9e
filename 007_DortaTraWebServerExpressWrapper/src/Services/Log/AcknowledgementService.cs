/*
 * Acknowledges alarms for a user. It checks the credentials and the AcknowledgeAlarm permission,
 * may require the message to come from the predefined table, then writes an acknowledgement for
 * each listed alarm. It also relays the writer's acknowledgement events as AlarmAcknowledged,
 * wrapped in a LorledorAcknowledgement.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using DortaTra.Database;
using DortaTra.DataStructures.Alarming;
using DortaTra.WebServer.ExpressWrapper.Services.Configuration;
using DortaTra.WebServer.ExpressWrapper.Services.User;
using DortaTra.WebServer.ExpressWrapper.DataConverters;
using Security;

namespace DortaTra.WebServer.ExpressWrapper.Services.Log
{
  public class AcknowledgementService : IAcknowledgementService
  {
    protected IUserService userService;
    protected IAlarmAckWriterWrapper acknowledgementWriter;
    protected IAlarmLogService alarmService;
    protected IExpressUserServicesWrapper expressUserService;
    protected IConfigurationService configurationService;
    protected DatabaseConnection dbService;

    public event EventHandler<AlarmAcknowledgementArgs> AlarmAcknowledged;

    public AcknowledgementService(IUserService userService, IAlarmAckWriterWrapper acknowledgementWrapper, IExpressUserServicesWrapper expressUserWrapper, IAlarmLogService alarmService, IConfigurationService configService, DatabaseConnection expressDB)
    {
      this.userService = userService;
      this.acknowledgementWriter = acknowledgementWrapper;
      this.acknowledgementWriter.AckedAlarmLogEntry += acknowledgementHandler;
      this.expressUserService = expressUserWrapper;
      this.alarmService = alarmService;
      this.configurationService = configService;
      this.dbService = expressDB;
    }

    public LorledorAcknowledgementResult AcknowledgeAlarm(int[] alarmIdList, string message, string username = null, string password = null)
    {
      LorledorAcknowledgementResult result = new LorledorAcknowledgementResult();
      // Validation runs before the login lookup, but both must succeed, because the ConfigUser
      // found is what the writer records.
      result.Code = ValidateUser(username, password);

      ConfigUser configUser = expressUserService.Items.GetByLogin(username);
      // A missing ConfigUser is also reported as an invalid login, even when validation passed.
      // This check comes before the permission check.
      if (result.Code == LorledorAcknowledgementCode.AuthorizationFailure || configUser == null)
      {
        result.Code = LorledorAcknowledgementCode.AuthorizationFailure;
        result.ErrorMessage = "Invalid Login.";
        return result;
      }

      if (result.Code == LorledorAcknowledgementCode.InsufficientPermissions)
      {
        result.ErrorMessage = "Insufficient Permissions: Power User or Administrator account required.";
        return result;
      }

      // The check applies only when the setting is on. A message not found in the table, including
      // a null one, is rejected.
      if (configurationService.GetSystemConfiguration().AlarmAckMustSelectPredefined && GetAcknowledgementMessages().FirstOrDefault(m => m.Equals(message)) == null)
      {
        result.Code = LorledorAcknowledgementCode.InvalidMessage;
        result.ErrorMessage = "Invalid Message: The message isn't in the predefined list.";
        return result;
      }

      List<LorledorAlarm> alarmList = alarmService.GetAlarmEntries(alarmIdList);
      LorledorAlarm alarm = null;
      for (int i = 0; i < alarmList.Count; i++)
      {
        alarm = alarmList[i];
        // An alarm already acknowledged with the same message is skipped, while a different
        // message writes another acknowledgement.
        if (alarm.Ack == null || !alarm.Ack.Message.Equals(message))
        {
          acknowledgementWriter.Write(alarm.Id, alarm.Timestamp, alarm.DataSetId, message, configUser);
        }
      }
      
      // The code stays as ValidateUser set it; the results of the writes aren't checked.
      return result;
    }
    
    public IEnumerable<string> GetAcknowledgementMessages()
    {
      List<string> messages = new List<string>();

      StringBuilder sb = new StringBuilder(1024);
      sb.AppendLine("SELECT message");
      sb.AppendLine("FROM alarm_log_ack_predefined");

      using (IDataReader reader = dbService.SqlSelect(sb.ToString()))
      {
        // A null reader yields an empty list, which, with the predefined-message setting on,
        // rejects every message.
        if (reader != null)
        {
          while (reader.Read())
          {
            messages.Add(reader.GetString(0));
          }
        }
      }

      return messages;
    }

    protected void acknowledgementHandler(object sender, EventArgsAlarmAck e)
    {
      EventHandler<AlarmAcknowledgementArgs> eventHandler = AlarmAcknowledged;
      // Writer events without an acknowledgement are dropped.
      if (eventHandler != null && e.Acknowledgement != null)
      {
        AlarmAcknowledgementArgs args = new AlarmAcknowledgementArgs(new LorledorAcknowledgement(e.Acknowledgement));
        eventHandler(this, args);
      }
    }

    protected LorledorAcknowledgementCode ValidateUser(string username, string password)
    {
      // Authentication is checked before permission, so a bad login is always reported as
      // AuthorizationFailure.
      LorledorAuthorizationResult authorization = userService.ValidateUser(username, password);

      if (authorization.Success == false)
      {
        return LorledorAcknowledgementCode.AuthorizationFailure;
      }

      if (!userService.HasPermission(UserAction.AcknowledgeAlarm, authorization.User))
      {
        return LorledorAcknowledgementCode.InsufficientPermissions;
      }

      return LorledorAcknowledgementCode.Success;
    }
  }
}
