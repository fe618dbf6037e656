// Stand-in declarations for a draft's links to its models (Solid Edge's draft type library; not
// rebuilt). The SE stand-in (stubs/SEStandIn/Draft.ModelLinks.cs) implements them.
namespace SolidEdgeDraft_VALRETIA
{
    using System.Collections;
    using System.Runtime.InteropServices;

    public partial interface DraftDocument
    {
        ModelLinks ModelLinks { get; }
    }

    public partial interface DrawingView
    {
        /// <summary>The model the view shows (Nothing for a view without model).</summary>
        ModelLink ModelLink { get; }
    }

    /// <summary>The models a draft links to (1-based, For Each).</summary>
    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8011000007"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface ModelLinks : IEnumerable
    {
        int Count { get; }
        ModelLink Item(object Index);
    }

    /// <summary>A draft's link to one model file.</summary>
    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8011000008"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface ModelLink
    {
        string FileName { get; }
        object ModelDocument { get; }
    }
}
