/*
 * Checks the registration tool against the real registry. Each test saves both InstallDir values,
 * deletes both keys and ESRIRegAsm's log beforehand, and restores only the saved values afterward.
 * Run calls the tool's Main by reflection and returns its log. WaitForRegAsm polls ESRIRegAsm's
 * log until a finished run is written.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using Microsoft.Win32;
using NUnit.Framework;

[TestFixture]
public class RegistrationTests
{
    private const string Desktop = @"HKEY_LOCAL_MACHINE\SOFTWARE\ESRI\Desktop10.2";
    private const string ArcGIS = @"HKEY_LOCAL_MACHINE\SOFTWARE\ESRI\ArcGIS";
    private static readonly string Log = Path.Combine(Path.GetTempPath(), "ArcGISRegistrationTool.txt");
    private static readonly string RegAsmLog = Path.Combine(Path.GetTempPath(), "ESRIRegAsm.txt");
    /// <summary>
    /// Null when the value was absent before the test, so TearDown writes back only values that
    /// existed.
    /// </summary>
    private object desktopBefore, arcgisBefore;

    [SetUp]
    public void SaveKeys()
    {
        desktopBefore = Registry.GetValue(Desktop, "InstallDir", null);
        arcgisBefore = Registry.GetValue(ArcGIS, "InstallDir", null);
        // Each test starts with neither key present, whatever is installed on the machine.
        RemoveKeys();
        File.Delete(RegAsmLog);
    }

    [TearDown]
    public void RestoreKeys()
    {
        RemoveKeys();
        if (desktopBefore != null) Registry.SetValue(Desktop, "InstallDir", desktopBefore);
        if (arcgisBefore != null) Registry.SetValue(ArcGIS, "InstallDir", arcgisBefore);
    }

    private static void RemoveKeys()
    {
        // With false, deleting a key that is already absent raises no error.
        Registry.LocalMachine.DeleteSubKey(@"SOFTWARE\ESRI\Desktop10.2", false);
        Registry.LocalMachine.DeleteSubKey(@"SOFTWARE\ESRI\ArcGIS", false);
    }

    // Runs the tool's Main as "ArcGISRegistrationTool.exe args" and closes the log it opened.
    private static string Run(params string[] args)
    {
        var before = Trace.Listeners.Cast<TraceListener>().ToList();
        Type.GetType("ArcGISRegistrationTool.Program, ArcGISRegistrationTool").GetMethod("Main").Invoke(null, new object[] { args });
        // Removing and closing only the listeners Main added releases the log file, so it can be
        // read now and reopened by the next Run.
        foreach (TraceListener l in Trace.Listeners.Cast<TraceListener>().Except(before).ToList()) { Trace.Listeners.Remove(l); l.Close(); }
        return File.ReadAllText(Log);
    }

    private static string WaitForRegAsm(string line)
    {
        // 600 tries of 100 ms each wait up to about a minute, because ESRIRegAsm finishes on its
        // own schedule.
        for (int i = 0; i < 600; i++)
        {
            string text = File.Exists(RegAsmLog) ? File.ReadAllText(RegAsmLog) : "";
            // For "register" this looks for "registered " and a last line ending in " classes", so
            // a half-written log is not taken as done.
            if (text.Contains(line + "ed ") && text.TrimEnd().EndsWith(" classes")) return text;
            Thread.Sleep(100);
        }
        Assert.Fail("ESRIRegAsm did not " + line);
        return null;
    }

    [Test]
    public void RegistersAndUnregistersTheToolbarWithESRIRegAsm()
    {
        string install = Path.GetFullPath(Path.Combine(TestContext.CurrentContext.TestDirectory, "../../../../../stubs/ESRIRegAsm")) + "/";
        Registry.SetValue(Desktop, "InstallDir", install);
        Registry.SetValue(ArcGIS, "InstallDir", install);
        string dll = Path.Combine(TestContext.CurrentContext.TestDirectory, "gINTArcGISToolbar.dll");
        const string extension = @"CLSID\{5B5B5487-B1B0-4BE0-AB45-7F07B6257CD6}";

        Run("/gis10", "/f");
        StringAssert.Contains("register " + dll + " product=Desktop args=" + dll + " /p:Desktop /s /f", WaitForRegAsm("register"));
        Assert.IsNotNull(Registry.ClassesRoot.OpenSubKey(extension + @"\Implemented Categories\{B56A7C4A-83D4-11D2-A2E9-080009B6F22B}"));

        // The log is deleted so the wait below cannot match the lines from the register run.
        File.Delete(RegAsmLog);
        Run("/gis10", "/u");
        StringAssert.Contains("unregister " + dll, WaitForRegAsm("unregister"));
        Assert.IsNull(Registry.ClassesRoot.OpenSubKey(extension));
    }

    [Test]
    public void WithoutTheGISProgram_GIS10StopsAndOtherCallsGoToRegAsm()
    {
        string log = Run("/gis10", "/f");
        // With no keys set, /gis10 writes one log line and never starts ESRIRegAsm.
        Assert.AreEqual(1, log.Split('\n').Length);
        StringAssert.Contains("End Run", log);

        log = Run("/x", "/u");
        StringAssert.Contains("RegAsm.exe", log);
        StringAssert.Contains("gINTArcGISToolbar.dll\" /unregister", log);
        // The /x call goes to RegAsm.exe, so ESRIRegAsm's log is never created.
        Assert.IsFalse(File.Exists(RegAsmLog));
    }
}
