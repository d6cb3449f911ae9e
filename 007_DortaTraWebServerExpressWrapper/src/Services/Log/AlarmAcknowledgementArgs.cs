/*
 * Event data holding the LorledorAcknowledgement that AcknowledgementService passes through
 * AlarmAcknowledged for each reported acknowledgement.
 */
using System;
using DortaTra.WebServer.ExpressWrapper.DataConverters;

namespace DortaTra.WebServer.ExpressWrapper.Services.Log
{
  public class AlarmAcknowledgementArgs : EventArgs
  {
    public LorledorAcknowledgement Acknowledgement { get; set; }

    public AlarmAcknowledgementArgs(LorledorAcknowledgement acknowledgement)
    {
      this.Acknowledgement = acknowledgement;
    }
  }
}
