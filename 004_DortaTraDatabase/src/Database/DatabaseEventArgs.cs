/*
 * Event argument types for database notifications. There is a message payload that stores a null
 * message as an empty string, an error variant with a ThrowExceptionEnabled flag that starts true
 * and that handlers may change, and a migration progress pair of current and maximum values.
 */
namespace DortaTra.Database.Database
{

public class EventArgsDatabaseMessage : System.EventArgs {

   private string m_sMessage;
   public EventArgsDatabaseMessage(string sMessage) {
      if (sMessage == null) { sMessage = string.Empty; }
      m_sMessage = sMessage;
   }

   public string Message { get { return m_sMessage; }}

}//class


public class EventArgsDatabaseError : EventArgsDatabaseMessage {

   private bool m_bThrowExceptionEnabled;
   public EventArgsDatabaseError(string sMessage) : base(sMessage) {
      m_bThrowExceptionEnabled = true;
   }

   public bool ThrowExceptionEnabled { get {return m_bThrowExceptionEnabled;} set {m_bThrowExceptionEnabled = value;}}

}//class


public class EventArgsDatabaseMigration : System.EventArgs
{
   public double MaxValue { get; set; }
   public double CurrentValue { get; set; }

   public EventArgsDatabaseMigration()
   {
   }
}//class
}//namespace
