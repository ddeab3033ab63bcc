/*
 * Reads borehole points from an XYZ file, triangulates them into a terrain model and writes that
 * model to a LandXML file for a COM caller, returning true only when all three steps succeed. The
 * form is used only to show a wait cursor during the work.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;

using Bentley.Civil;
using Bentley.Civil.LandXml;
using Bentley.Civil.DTM;

namespace DTMGenerator
{
    /// <summary>
    /// Dispatch-only interface, so COM clients call PublishDTM late-bound by name or by dispatch id
    /// 50.
    /// </summary>
    [Guid("C13B215E-6436-414c-BDB9-D899690E7FE0")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [ComVisible(true)]
    public interface IDTMBuilder
    {
        [DispId(50)]
        bool PublishDTM(string BoreholeFilePath, string LandXmlFilePath, string ProjectName, bool IsMetric);
    }

    [Guid("68059291-0329-4ef2-B45F-B657212A4A42")]
    public class DTMBuilder : System.Windows.Forms.Form, IDTMBuilder
    {
        public bool PublishDTM(string BoreholeFilePath, string LandXmlFilePath, string ProjectName, bool IsMetric)
        {
            this.Cursor = Cursors.WaitCursor;
            bool rlt = false;
            LandXml landXml = null;
            DTM dtm = null;
            try
            {
                landXml = LandXml.GetInstance();
                dtm = DTM.ImportFromXyzFile(BoreholeFilePath);
                // The imported points are triangulated before the model is handed to the LandXML
                // export.
                dtm.Triangulate();
                landXml.ExportDTM(dtm, LandXmlFilePath, ProjectName, string.Empty, "1.0", IsMetric);
                rlt = true;
            }
            catch(Exception Er)
            {
                // Failures in import, triangulation or export all land here; only the stack trace
                // goes to the console, and the caller just gets false.
                Console.WriteLine(Er.StackTrace);
                rlt = false;
            }
            // This line is reached on both paths because the catch handles every exception.
            this.Cursor = Cursors.Default;
            return rlt;
        }
    }
}
