/*
 * Per-record import outcome: None, or the stage where processing failed.
 */
namespace Instrumentation.Importers
{
	public enum ImportFileRecordError
	{
		None,
		CorruptedRecord,
		UnknownLocation,
		FileReadFailure,
		DatabaseFailure
	}
}
