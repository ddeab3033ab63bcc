/*
 * Gives typed access to this assembly's embedded resources, here the toolbar bitmaps, through one
 * ResourceManager that is created on first use. Each bitmap property asks that manager for an
 * object by name under the shared Culture and casts it to Bitmap, so setting Culture changes every
 * later lookup.
 */
namespace gINTArcGISToolbar
{
    using System.Drawing;
    using System.Reflection;
    using System.Resources;

    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")]
    internal class gINTArcGISToolbarResources {
        
        /// <summary>
        /// The base name given when this is created must match the embedded resource name, or every
        /// lookup fails.
        /// </summary>
        private static global::System.Resources.ResourceManager resourceMan;
        
        /// <summary>
        /// Stays null until set; a null culture makes ResourceManager use the current UI culture.
        /// </summary>
        private static global::System.Globalization.CultureInfo resourceCulture;

        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal gINTArcGISToolbarResources() {
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                // The manager is built only on first access and then reused. No lock is taken, so
                // concurrent first calls may each build one, and the last assignment is kept.
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("gINTArcGISToolbar.gINTArcGISToolbarResources", typeof(gINTArcGISToolbarResources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                // Affects all later bitmap lookups, not just one property.
                resourceCulture = value;
            }
        }

        internal static System.Drawing.Bitmap AboutCmd {
            get {
                object obj = ResourceManager.GetObject("AboutCmd", resourceCulture);
                // A missing name yields null, which the cast passes through. A resource of another
                // type throws InvalidCastException here.
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap gINTSelectionTool {
            get {
                object obj = ResourceManager.GetObject("gINTSelectionTool", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap ImportEntPrjCmd {
            get {
                object obj = ResourceManager.GetObject("ImportEntPrjCmd", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap ImportPrjCmd {
            get {
                object obj = ResourceManager.GetObject("ImportPrjCmd", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
    }
}
