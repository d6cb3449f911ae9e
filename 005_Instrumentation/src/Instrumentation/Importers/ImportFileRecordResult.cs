/*
 * Operation result for one record of an import file, carrying an ImportFileRecordError code. It
 * counts as succeeded only when the code is None. The parameterless form reports failure with the
 * code left at the enum's default value.
 */
using Bribelio.Core.Operations;

namespace Instrumentation.Importers
{
    public class ImportFileRecordResult : OperationResult
    {
        private ImportFileRecordError m_iError;

        #region Constructor while parsing the import file
        public ImportFileRecordResult()
            : base(false)
        {}

        public ImportFileRecordResult(ImportFileRecordError iError)
            : this(iError, string.Empty)
        {}

        public ImportFileRecordResult(ImportFileRecordError iError, string sMessage)
            : base(iError == ImportFileRecordError.None, sMessage)
        {
            m_iError = iError;
        }
        #endregion

        #region Properties
        public ImportFileRecordError Error
        {
            get { return m_iError; }
        }
        #endregion
    }
}
