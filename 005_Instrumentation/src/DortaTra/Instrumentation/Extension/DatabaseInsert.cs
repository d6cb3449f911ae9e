namespace DortaTra.Instrumentation.Extension
{
	/// <summary>
	/// Result of inserting one record; Duplicated is a separate outcome from Failed.
	/// </summary>
	public enum DatabaseInsert
	{
		/// <summary> Successfully saved to the database. </summary>
		Saved,

		/// <summary> Duplicate record found in the database. </summary>
		Duplicated,

		/// <summary> Record failed to save. </summary>
		Failed
	}
}
