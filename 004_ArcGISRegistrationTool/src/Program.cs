/*
 * Registers or unregisters a COM-visible assembly that sits beside this executable, choosing the
 * registration tool by what the registry shows is installed. Main asks FindArcGIS10Path for a
 * Desktop 10.x install. If one is found, it runs ESRIRegAsm from the folder that
 * FindESRIRegasmPath returns; otherwise it runs RegAsm from the current .NET runtime. Each
 * registration runs in a child process that is started but not awaited, and any exception is
 * logged with a UTC timestamp to a text file in the temp folder.
 */
using System;
using System.Diagnostics;
using System.IO;
using Microsoft.Win32;
using System.Runtime.InteropServices;
using System.Reflection;

namespace ArcGISRegistrationTool
{
    class Program
    {
        /// <summary>
        /// Utility to register or unregister control assembly for use by ArcGIS 10.x.
        /// </summary>
        /// <param name="args">
        /// /gis10 - register assembly with ESRIRegAsm for use with ArcGIS 10.x.
        /// /u to unregister
        /// </param>
        public static void Main(string[] args)
        {
            // File.CreateText overwrites any earlier log, so the file holds only the latest run.
            // The Trace calls below reach this listener because Debug and Trace share one listener
            // collection.
            TextWriterTraceListener myWriter = new TextWriterTraceListener(System.IO.File.CreateText(Path.Combine(Path.GetTempPath(), "ArcGISRegistrationTool.txt")));
            Debug.Listeners.Add(myWriter);
            try
            {
                //Assemblies that are assumed to be decorated with ComRegisterFunction and ComUnregisterFunction attributes.
                String[] COMInterfaces = {"gINTArcGISToolbar.dll"};
                bool gis10Options = true;
                // An empty result means no Desktop 10.0 to 10.2 InstallDir was found, which sends
                // every assembly down the plain RegAsm path.
                string arcGISLocation = FindArcGIS10Path();
                if (arcGISLocation == string.Empty)
                {
                    gis10Options = false;
                }

                foreach (string comInterface in COMInterfaces)
                {
                    // Assemblies are looked up in the executable's own folder rather than the
                    // working directory, and a missing file is skipped without any log entry.
                    string inputFileName = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), comInterface);

                    if (File.Exists(inputFileName))
                    {
                        if (gis10Options)
                        {
                            // The result always ends in bin\, so it is never empty. When the
                            // ArcGIS InstallDir is missing, it is just bin\, which resolves
                            // against the working directory.
                            string coreInstallLocation = FindESRIRegasmPath();
                            if (coreInstallLocation != string.Empty)
                            {
                                ProcessStartInfo registrationOptions = new ProcessStartInfo();
                                registrationOptions.UseShellExecute = false;
                                registrationOptions.FileName = Path.Combine(coreInstallLocation, @"ESRIRegAsm.exe");
                                // args[1] is passed through unchanged, so /u unregisters here.
                                // With fewer than two arguments the index throws, and the catch
                                // below only logs it.
                                registrationOptions.Arguments = "\"" + inputFileName + "\"" + " /p:Desktop /s " + args[1]; ;
                                // The process is not awaited, so the tool exits without knowing
                                // whether registration succeeded.
                                Process.Start(registrationOptions);
                            }
                        }
                        else
                        {
                            //If this is for a call from ArcMap, go no further
                            if (args[0] == "/gis10")
                                return;

                            ProcessStartInfo registrationOptions = new ProcessStartInfo();
                            registrationOptions.UseShellExecute = false;
                            registrationOptions.FileName = Path.Combine(RuntimeEnvironment.GetRuntimeDirectory(), @"RegAsm.exe");
                            // Without ArcGIS 10, /u as the second argument selects /unregister and
                            // anything else selects /codebase, which records the DLL's file path
                            // so it loads from this folder.
                            registrationOptions.Arguments = "\"" + inputFileName + "\"" + (args[1] == "/u" ? " /unregister" : " /codebase");
                            Process.Start(registrationOptions);
                        }
                    }
                }
            }
            catch (Exception registerError)
            {
                System.DateTime currentDate = System.DateTime.Now;
                Trace.Write(currentDate.ToUniversalTime() + ": ");
                Trace.WriteLine(registerError.ToString());
            }
            finally
            {
                Trace.Write(System.DateTime.Now.ToUniversalTime() + ": " + "End Run");
                // Flushing is needed because the listener's writer buffers output and is never
                // closed; without it the log could stay empty.
                Trace.Flush();
            }
        }

        /// <summary>
        /// Determines the folder that holds ESRIRegAsm.
        /// </summary>
        /// <returns>The bin folder under the ArcGIS install location.</returns>
        static string FindESRIRegasmPath()
        {
            string esriPath = string.Empty;
            try
            {
                // Registry.GetValue returns null when the key is absent, so CompareTo then throws
                // and the empty catch leaves esriPath empty.
                string key = (string)Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\ESRI\\ArcGIS\\", "InstallDir", string.Empty);
                if (key.CompareTo(string.Empty) != 0)
                {
                    esriPath = key;
                }
            }
            catch { ; }
            // InstallDir is joined without adding a separator, so C:\Apps\GIS\ becomes
            // C:\Apps\GIS\bin\.
            return esriPath + @"bin\";
        }

        /// <summary>
        /// Determines whether ArcGIS 10 is installed.
        /// </summary>
        /// <returns>ArcGIS install location or empty string if ArcGIS 10 is not installed.</returns>
        static string FindArcGIS10Path()
        {
            // Versions are tried newest first: 10.2, then 10.1, then 10.0, and the first non-empty
            // InstallDir wins. Each lookup has its own try, so a missing key, which yields null
            // and throws on Length, only skips that version.
            string esriPath10 = string.Empty;
            try
            {
                if (esriPath10 == string.Empty)
                {
                    string key = (string)Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\ESRI\\Desktop10.2\\", "InstallDir", string.Empty);
                    if (key.Length > 0)
                    {
                        esriPath10 = key;
                    }
                }
            }
            catch { ; }
            try
            {
                if (esriPath10 == string.Empty)
                {
                    string key = (string)Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\ESRI\\Desktop10.1\\", "InstallDir", string.Empty);
                    if (key.Length > 0)
                    {
                        esriPath10 = key;
                    }
                }
            }
            catch { ; }
            try
            {
                if (esriPath10 == string.Empty)
                {
                    string key = (string)Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\ESRI\\Desktop10.0\\", "InstallDir", string.Empty);
                    if (key.Length > 0)
                    {
                        esriPath10 = key;
                    }
                }
            }
            catch { ; }
            return esriPath10;
        }
    }
}
