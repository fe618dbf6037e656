/*
 * Declares a non-COM-visible callback taking an int handle and two by-reference values.
 */
namespace SolidEdgeFramework_VALRETIA
{
    using System.Runtime.InteropServices;
    
    
    [ComVisible(false)]
    public delegate void ISEhDCDisplayEvents_EndhDCMainDisplayEventHandler([In()] int hDC, [In()] ref double ModelToDC, [In()] ref int Rect);
}
