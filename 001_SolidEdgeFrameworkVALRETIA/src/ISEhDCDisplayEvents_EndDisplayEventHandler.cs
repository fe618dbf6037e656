/*
 * Declares a parameterless callback type that COM type registration does not expose.
 */
namespace SolidEdgeFramework_VALRETIA
{
    using System.Runtime.InteropServices;
    
    
    [ComVisible(false)]
    public delegate void ISEhDCDisplayEvents_EndDisplayEventHandler();
}
