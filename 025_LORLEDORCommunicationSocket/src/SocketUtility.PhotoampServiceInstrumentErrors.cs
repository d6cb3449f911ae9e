/*
 * Copies chosen members of dynamic photoamp, service and instrument error objects, and a service
 * status object, into string-keyed dictionaries. Each method returns null for a null input instead
 * of an empty dictionary, so callers must handle null.
 */
using System.Collections.Generic;
using ApexZDriver.Instrument.Components;
using LORLEDOR.DataStructures;

namespace LORLEDOR.Communication.Socket
{
    public partial class SocketUtility
    {
	    private Dictionary<string, object> GetPhotoampErrorDictionary(dynamic photoampError)
	    {
		    if( photoampError == null )
		    {
			    return null;
		    }

		    var photoampErrorDictionary = new Dictionary<string, object>();
		    // Members are bound at run time, so an input lacking all, photoampBackground or
		    // photoampSupply fails here rather than at compile time.
		    photoampErrorDictionary.Add("all", photoampError.all);
		    photoampErrorDictionary.Add("photoampBackground", photoampError.photoampBackground);
		    photoampErrorDictionary.Add("photoampSupply", photoampError.photoampSupply);
		    return photoampErrorDictionary;
	    }

	    private Dictionary<string, object> GetServiceErrorDictionary(dynamic serviceError)
	    {
		    if( serviceError == null )
		    {
			    return null;
		    }

		    var serviceErrorDictionary = new Dictionary<string, object>();
		    // Produces the same single calDue key as GetServiceStatusDictionary, so both service
		    // dictionaries share one shape.
		    serviceErrorDictionary.Add("calDue", serviceError.calDue);
		    return serviceErrorDictionary;
	    }

        private Dictionary<string, object> GetInstrumentErrorDictionary(dynamic instrumentError)
        {
	        if( instrumentError == null )
			{
				return null;
			}

			var instrumentErrorDictionary = new Dictionary<string, object>();
			// Only flowTempSensor is copied; other members are dropped.
			instrumentErrorDictionary.Add("flowTempSensor", instrumentError.flowTempSensor);
			return instrumentErrorDictionary;
        }

	    private Dictionary<string, object> GetServiceStatusDictionary(dynamic serviceStatus)
	    {
		    if( serviceStatus == null )
		    {
			    return null;
		    }

		    var calStatus = new Dictionary<string, object>();
		    calStatus.Add("calDue", serviceStatus.calDue);
		    return calStatus;
	    }
    }
}
