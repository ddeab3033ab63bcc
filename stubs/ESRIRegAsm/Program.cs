// Stand-in for the GIS program's registration tool ESRIRegAsm.exe: ESRIRegAsm "<assembly>" /p:<product> [/s] [/u].
// It records what it was asked to do in %TEMP%/ESRIRegAsm.txt and on the console, and registers (or unregisters)
// each COM-visible class of the assembly as a COM registrar does, in Mono's own registry: the CLSID key with the
// class name and ProgId, and the class's own [ComRegisterFunction] (which adds its component categories).
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace ESRIRegAsm
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            string file = args.FirstOrDefault(File.Exists) ?? args.FirstOrDefault(a => !a.StartsWith("/"));
            bool unregister = args.Contains("/u", StringComparer.OrdinalIgnoreCase);
            string product = args.Where(a => a.StartsWith("/p:", StringComparison.OrdinalIgnoreCase)).Select(a => a.Substring(3)).FirstOrDefault() ?? "";
            using (StreamWriter log = File.AppendText(Path.Combine(Path.GetTempPath(), "ESRIRegAsm.txt")))
            {
                Action<string> say = s => { Console.WriteLine(s); log.WriteLine(s); };
                say((unregister ? "unregister " : "register ") + file + " product=" + product + " args=" + string.Join(" ", args));
                if (file == null || !File.Exists(file)) { say("error: assembly not found"); return 1; }
                Assembly asm = Assembly.LoadFrom(file);
                int classes = 0;
                foreach (Type t in asm.GetTypes().Where(t => t.IsClass && t.IsPublic && t.IsDefined(typeof(GuidAttribute), false) && ComVisible(t)))
                {
                    string key = "CLSID\\{" + t.GUID.ToString().ToUpperInvariant() + "}";
                    Type attr = unregister ? typeof(ComUnregisterFunctionAttribute) : typeof(ComRegisterFunctionAttribute);
                    MethodInfo fn = t.GetMethods(BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly)
                        .FirstOrDefault(m => m.IsDefined(attr, false));
                    if (unregister)
                    {
                        if (fn != null) fn.Invoke(null, new object[] { t });
                        Registry.ClassesRoot.DeleteSubKeyTree(key, false);
                    }
                    else
                    {
                        Registry.SetValue("HKEY_CLASSES_ROOT\\" + key, "", t.FullName);
                        Registry.SetValue("HKEY_CLASSES_ROOT\\" + key + "\\ProgId", "", ProgId(t));
                        if (fn != null) fn.Invoke(null, new object[] { t });
                    }
                    say("  " + key + " " + t.FullName);
                    classes++;
                }
                say((unregister ? "unregistered " : "registered ") + classes + " classes");
            }
            return 0;
        }

        private static bool ComVisible(Type t)
        {
            ComVisibleAttribute a = (ComVisibleAttribute)Attribute.GetCustomAttribute(t, typeof(ComVisibleAttribute), false)
                ?? (ComVisibleAttribute)Attribute.GetCustomAttribute(t.Assembly, typeof(ComVisibleAttribute));
            return a == null || a.Value;
        }

        private static string ProgId(Type t)
        {
            ProgIdAttribute a = (ProgIdAttribute)Attribute.GetCustomAttribute(t, typeof(ProgIdAttribute), false);
            return a != null ? a.Value : t.FullName;
        }
    }
}
