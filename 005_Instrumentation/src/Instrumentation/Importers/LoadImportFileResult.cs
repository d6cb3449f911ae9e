/*
 * Operation result for loading a whole import file, carrying a LoadImportFileError code. It counts
 * as succeeded only when the code is None. The parameterless form reports failure with the code
 * left at the enum's default value.
 */
using Bribelio.Core.Operations;

namespace Instrumentation.Importers
{
    public class LoadImportFileResult : OperationResult
    {
        private LoadImportFileError m_iError;

        #region Constructor while parsing the import file
        public LoadImportFileResult()
            : base(false)
        {}

        public LoadImportFileResult(LoadImportFileError iError)
            : this(iError, string.Empty)
        {}

        public LoadImportFileResult(LoadImportFileError iError, string sMessage)
            : base(iError == LoadImportFileError.None, sMessage)
        {
            m_iError = iError;
        }
        #endregion

        #region Properties
        public LoadImportFileError Error
        {
            get { return m_iError; }
        }
        #endregion
    }
}
