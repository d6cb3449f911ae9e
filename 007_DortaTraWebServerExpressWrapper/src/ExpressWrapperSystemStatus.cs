/*
 * Turns the internal current-system-status structures into serializable objects.
 * LorledorSystemStatus keeps only the states whose status type is named "System" and routes each
 * one, by its state type string, into one of five named slots. The Alarm slot gets a
 * LorledorAlarmState, which replaces the message and active flag with values from the alarm
 * status. A slot with no matching state stays null. An unknown state name is written to the
 * console. If two states share a name, the later one overwrites the earlier.
 */
using System.Linq;
using DortaTra.DataStructures.Alarming;
using DortaTra.DataStructures.Statuses;
using DortaTra.WebServer.ExpressWrapper.DataConverters;
using Newtonsoft.Json;
using System;
using DataUtility;

namespace DortaTra.WebServer.ExpressWrapper
{
    public class LorledorState
    {

        /// <summary>
        /// Name and Type come from the configured type strings, while Message takes the state
        /// type's display name.
        /// </summary>
        public LorledorState(CurrentStateStatus state)
	{
            Name = state.Config.StateType.TypeString;
            Type = state.Config.StatusType.TypeString;
            Message = state.Config.StateType.Name;
            LastUpdated = state.LastUpdated;
            Active = state.IsActive();
        }

        public bool Active { get; set; }

        [JsonConverter(typeof(JSONDateConverter))]
        public DateTime LastUpdated { get; set; }
        public string Message { get; set; }
        public string Name { get; set; }
        public string Type { get; set; }
    }

    public class LorledorAlarmState : LorledorState
    {
        public LorledorAlarmState(CurrentStateStatus state, AlarmStatus alarmStatus)
            : base(state)
        {
            Message = alarmStatus.Name;
            AlarmStatusID = (LorledorAlarmStatusID)alarmStatus.ID;
            // Active depends only on the alarm status ID, not on state.IsActive(). Example: ID 0
            // gives inactive, and ID 2 gives active.
            Active = (int)AlarmStatusID > 0;
        }
        public LorledorAlarmStatusID AlarmStatusID { get; set; }
    }

    public class LorledorSystemStatus
    {
        public LorledorSystemStatus(CurrentSystemStatus currentStatus)
        {
            // Active is false only when the message is exactly "Unknown".
            Active = currentStatus.StatusMessage != "Unknown";
            Message = currentStatus.StatusMessage;

            CurrentStateStatus[] systemStates =
                currentStatus.AllStates.ToArray().Where(s => s.Config.StatusType.Name == "System").ToArray();

            LorledorState tmp = null;
            for (int i = 0; i < systemStates.Length; i++)
            {
                // A plain state is built for every entry, even Alarm, where it is used only to
                // read the name.
                tmp = new LorledorState(systemStates[i]);
                switch (tmp.Name)
                {
                    case "Alarm":
                        Alarm = new LorledorAlarmState(systemStates[i], currentStatus.AlarmStatus);
                        break;
                    case "DataCollectionError":
                        CollectionError = tmp;
                        break;
                    case "Normal":
                        Normal = tmp;
                        break;
                    case "UnackedAlarmsExist":
                        UnAckedAlarm = tmp;
                        break;
                    case "Warning":
                        Warning = tmp;
                        break;
                    default:
                        Console.WriteLine("Unexpected State Type while creating a new LorledorSystemStatus, StateType: " + tmp.Name);
                        break;
                }
            }
        }
        public bool Active { get; set; }
        public string Message { get; set; }

        public LorledorState Normal { get; set; }

        public LorledorState UnAckedAlarm { get; set; }

        public LorledorState Warning { get; set; }

        public LorledorState CollectionError { get; set; }

        public LorledorAlarmState Alarm { get; set; }

    }




}
