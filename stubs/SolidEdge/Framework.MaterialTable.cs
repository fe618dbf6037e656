// Stand-in declarations (Solid Edge framework type library; Solid Edge is not rebuilt): what the
// ERP export (007) calls on a model document - its global parameters (material, sheet-metal
// thickness) - and the material table with the gauge of a sheet-metal part. The SE stand-in
// implements them.
namespace SolidEdgeFramework_VALRETIA
{
    using System.Runtime.InteropServices;

    /// <summary>Value types of data (as VARIANT type codes).</summary>
    public enum ValueDataTypeConstants
    {
        igValueDataTypeLong = 3,
        igValueDataTypeDouble = 5,
        igValueDataTypeBoolean = 11,
        igValueDataTypeString = 31,
        igValueDataTypeDate = 64
    }

    public partial interface SolidEdgeDocument
    {
        /// <summary>A document setting: Parameter is a PartGlobalConstants or SheetMetalGlobalConstants value.</summary>
        void GetGlobalParameter(object Parameter, ref object Value);
    }

    /// <summary>The material table (Application.GetMaterialTable, called late-bound).</summary>
    [ComImport, Guid("5D9E5A73-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface MatTable
    {
        /// <summary>The gauge (sheet-metal material table entry) that the document uses; "" for none.</summary>
        void GetCurrentGageName(object pDocument, ref string GageName);
    }
}
