/*
 * Holds a database-trace switch and a target file name as plain read/write properties, plus a
 * method that accepts a trace message string.
 */
namespace dalnoNex.DAL
{
    public class CDbTrace
    {
        #region Class Member Declarations
        private bool db_trace;
        private string filename;
        #endregion Class Member Declarations

        #region Public Class Properties

        public bool DB_TRACE
        {
            get { return db_trace; }
            set {db_trace = value;}
        }
        public string Filename
        {
            get { return filename; }
            set { filename = value; }
        }

        #endregion Public Class Properties
        #region Constructors

        public CDbTrace()
        {
            db_trace = false;
            filename = "";

        }

        /// <summary>
        /// Only the file name is assigned here; db_trace keeps its field default of false and
        /// nothing checks pvsFileName for null or empty.
        /// </summary>
        public CDbTrace(string pvsFileName)
        {
            this.Filename = pvsFileName;
        }

        #endregion Constructors
        #region Public Methods
        public void DBTRACE(string pvsTrace)
        {
        }
        #endregion Public Methods
    }
}
