using System;
using System.Collections.Generic;
using DataUtility;
using DortaTra.Database;
using DortaTra.Database.Properties;
using DortaTra.WebServer.ExpressWrapper.DataConverters;

namespace DortaTra.WebServer.ExpressWrapper.Services.Log
{
	/// <summary>
	/// Acknowledges alarms; the optional username and password allow credentials to be supplied
	/// with the acknowledgement.
	/// </summary>
	public interface IAcknowledgementService
	{
		event EventHandler<AlarmAcknowledgementArgs> AlarmAcknowledged;
		
		//
		// Summary:
		//     Acknowledges an Alarm, Writes a new AlarmAck with the specified message, and
		//     Requeries the list.
		LorledorAcknowledgementResult AcknowledgeAlarm(int[] alarmIdList, string message, string username = null,
			string password = null);
		
		//
		// Summary:
		//     Returns the distinct list of Alarm Log Entry Ack messages that are stored in
		//     the database.
		IEnumerable<string> GetAcknowledgementMessages();
	}
}
