namespace Instrumentation.Importers
{
	/// <summary>
	/// Outcome of loading a whole import file, as opposed to a single record.
	/// </summary>
	public enum LoadImportFileError
	{
		None,             // Success.
		WrongFormat,      // Not plain text file or structurally wrong.
		FormatVersionNotSupported, // Wrong version.
		FileFailure,       // File access or data content error.
	}
}
