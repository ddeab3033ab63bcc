// Stand-in for the host program's automation class gINT8.clsGintActiveX: the members the GIS toolbar calls.
// The host runs once, so its state is shared by every instance: the current library, each call received with its
// parameters (dialog ids named after 007's IGintActiveX.gINTDialogID where it names them), and what the user
// answers in the host's dialogs, which the caller sets beforehand; a dialog nobody answers returns nothing.
// IntegrateProjectsGeoDataFnS reads the boreholes of each project file (a text file holding the POINT table:
// a header line of field names, then one borehole a line, comma separated) and writes them as the table gINT_GIS
// of a SQLite file in the temp folder, whose path it returns.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Mono.Data.Sqlite;
using dalnoNex.Interfaces;

namespace gINT8
{
    public class RecordedCall
    {
        public string Member { get; internal set; }
        public int DialogID { get; internal set; }
        public string DialogName { get; internal set; }
        public string Parameters { get; internal set; }
        public override string ToString() { return Member + (DialogID != 0 ? " " + DialogID + " " + DialogName : "") + " " + Parameters; }
    }

    public class clsGintActiveX
    {
        public const string GisTable = "gINT_GIS";

        /// <summary>Every call the host received, in order.</summary>
        public static readonly List<RecordedCall> Calls = new List<RecordedCall>();
        /// <summary>What the user enters in the dialog with this id (returned through the parameter string).</summary>
        public static readonly Dictionary<int, string> DialogAnswers = new Dictionary<int, string>();
        /// <summary>The user's choice in the project selection dialog: GPJ list, coordinate table, east and north field; null cancels.</summary>
        public static string[] ProjectSelection;
        /// <summary>The user's entries in the enterprise database dialog: server, database, authentication type,
        /// user name, password, provider type, connection string; null cancels.</summary>
        public static string[] EnterpriseLogin;
        public static string CurrentLibrary = "";
        public static bool SpatialQueryActive { get; private set; }

        private static void Record(string member, string parameters, int dialogId = 0)
        {
            string name = Enum.IsDefined(typeof(IGintActiveX.gINTDialogID), dialogId) ? ((IGintActiveX.gINTDialogID)dialogId).ToString() : "";
            Calls.Add(new RecordedCall { Member = member, DialogID = dialogId, DialogName = name, Parameters = parameters });
        }

        public void ExecuteDialog(short DialogID, ref string psParameters)
        {
            Record("ExecuteDialog", psParameters, DialogID);
            string answer;
            psParameters = DialogAnswers.TryGetValue(DialogID, out answer) ? answer : "";
            if (DialogID == (short)IGintActiveX.gINTDialogID.gd_ChangeLibrary && psParameters != "") CurrentLibrary = psParameters;
        }

        public string Library
        {
            get { return CurrentLibrary; }
            set { CurrentLibrary = value; }
        }

        public bool SpatialQueryActivate
        {
            set { SpatialQueryActive = value; Record("SpatialQueryActivate", value.ToString()); }
        }

        public void AboutArcGISToolbar(string psAppPath, string psAppVersion, string psProgramInfo, string psCopyright)
        {
            Record("AboutArcGISToolbar", string.Join("|", psAppPath, psAppVersion, psProgramInfo, psCopyright));
        }

        public bool SelectProjectsFnB(ref string psGPJList, ref string psCoordTable, ref string psEastField, ref string psNorthField)
        {
            Record("SelectProjectsFnB", psGPJList);
            if (ProjectSelection == null) return false;
            psGPJList = ProjectSelection[0]; psCoordTable = ProjectSelection[1]; psEastField = ProjectSelection[2]; psNorthField = ProjectSelection[3];
            return true;
        }

        public bool PromptUserForEnterpriseDBFnB(int plHwndParent, ref string psEntServer, ref string psEntDatabase, ref string psEntAuthenticationType,
            ref string psEntUserName, ref string psEntPassword, ref string psEntProviderType, ref string psEntConnStr)
        {
            Record("PromptUserForEnterpriseDBFnB", psEntServer + "|" + psEntDatabase);
            if (EnterpriseLogin == null) return false;
            string[] a = EnterpriseLogin;
            psEntServer = a[0]; psEntDatabase = a[1]; psEntAuthenticationType = a[2]; psEntUserName = a[3];
            psEntPassword = a[4]; psEntProviderType = a[5]; psEntConnStr = a[6];
            return true;
        }

        /// <summary>Writes the boreholes of the listed projects, as X/Y from the named fields, to gINT_GIS.</summary>
        public string IntegrateProjectsGeoDataFnS(ref string psGPJList, string psCoordTable, string psEastField, string psNorthField)
        {
            Record("IntegrateProjectsGeoDataFnS", string.Join("|", psGPJList, psCoordTable, psEastField, psNorthField));
            string[] projects = psGPJList.Split(new[] { "\r\n" }, StringSplitOptions.RemoveEmptyEntries);
            if (projects.Length == 0) return "";
            string path = Path.Combine(Path.GetTempPath(), "gINT_GIS.db");
            File.Delete(path);
            using (SqliteConnection c = new SqliteConnection("Data Source=" + path + ";Version=3"))
            {
                c.Open();
                new SqliteCommand("CREATE TABLE " + GisTable + " (X REAL, Y REAL, PointID TEXT, gINTUniqueID TEXT, gINTProjectId INTEGER, " +
                                  "ObjectID INTEGER PRIMARY KEY, gINTCoordSystemType INTEGER)", c).ExecuteNonQuery();
                int oid = 0;
                for (int p = 0; p < projects.Length; p++)
                {
                    if (!string.Equals(psCoordTable, "POINT", StringComparison.OrdinalIgnoreCase)) continue;
                    string[] lines = File.ReadAllLines(projects[p]).Where(l => l.Trim() != "").ToArray();
                    string[] header = lines[0].Split(',').Select(h => h.Trim()).ToArray();
                    int id = Array.FindIndex(header, h => h.Equals("PointID", StringComparison.OrdinalIgnoreCase));
                    int east = Array.FindIndex(header, h => h.Equals(psEastField, StringComparison.OrdinalIgnoreCase));
                    int north = Array.FindIndex(header, h => h.Equals(psNorthField, StringComparison.OrdinalIgnoreCase));
                    foreach (string line in lines.Skip(1))
                    {
                        string[] v = line.Split(',').Select(s => s.Trim()).ToArray();
                        SqliteCommand ins = new SqliteCommand("INSERT INTO " + GisTable + " VALUES (@x, @y, @id, @unique, @prj, @oid, 1)", c);
                        ins.Parameters.AddWithValue("@x", double.Parse(v[east], CultureInfo.InvariantCulture));
                        ins.Parameters.AddWithValue("@y", double.Parse(v[north], CultureInfo.InvariantCulture));
                        ins.Parameters.AddWithValue("@id", v[id]);
                        ins.Parameters.AddWithValue("@unique", Path.GetFileName(projects[p]));
                        ins.Parameters.AddWithValue("@prj", p + 1);
                        ins.Parameters.AddWithValue("@oid", ++oid);
                        ins.ExecuteNonQuery();
                    }
                }
            }
            return path;
        }
    }
}
