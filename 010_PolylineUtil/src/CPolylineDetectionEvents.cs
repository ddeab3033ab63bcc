using System.Runtime.InteropServices;

namespace PolylineUtil
{
    /// <summary>
    /// The events interface that CPolylineDetection exposes to COM clients; it raises none.
    /// </summary>
    [Guid("0F8B6C52-3A1D-4E57-9C3B-7D2E5A41B6C9")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CPolylineDetectionEvents
    {
    }
}
