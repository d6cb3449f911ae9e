/*
 * Describes one sensor for reports; most fields are display strings, and only LastDownload is a
 * DateTime.
 */
using System;

namespace DortaTra.Reports.Models
{
    public class Sensor
    {
        #region Properties

        public string CalDueDate { get; set; }
        public string Firmware { get; set; }
        public string FlowRate { get; set; }
        public DateTime LastDownload { get; set; }
        public string Model { get; set; }
        public string Name { get; set; }
        public string SerialNumber { get; set; }
        #endregion
    }
}
