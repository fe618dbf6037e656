/*
 * Declares managed views of COM automation types: three integer enums and six dispatch-only
 * interfaces through which managed code calls a COM server. Every interface member carries a
 * DispId, and because each interface is marked InterfaceIsIDispatch, calls go through
 * IDispatch::Invoke with that id rather than through vtable slots, so declaration order does not
 * have to match the server. Collections hand out elements through an Item default member that
 * takes a VARIANT index, and Layers also wraps the server's enumerator so it works with foreach.
 * Strings cross as BSTR, object results as IDispatch, and file lists as SAFEARRAYs of BSTR.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace SolidEdgeFramework_VALRETIA
{
    #region Enumerations

    /// <summary>
    /// Each member is a single distinct bit, so values can be combined with |, for example
    /// seViewListItems | seAddListItems gives 0x00000003, and tested with (value &amp; member) !=
    /// 0. Bits 0x10 through 0x80, 0x1000 through 0x8000 and 0x80000000 are not assigned. The enum
    /// has no [Flags] attribute, so ToString on a combined value prints the number rather than
    /// member names.
    /// </summary>
    public enum InsightSPUserRights
    {
        seAddAndCustomizePages = 0x00040000,
        seAddDelPrivateWebParts = 0x10000000,
        seAddListItems = 0x00000002,
        seApplyStyleSheets = 0x00100000,
        seApplyThemeAndBorder = 0x00080000,
        seBrowseDirectories = 0x04000000,
        seBrowseUserInfo = 0x08000000,
        seCancelCheckout = 0x00000100,
        seCreatePersonalGroups = 0x01000000,
        seCreateSSCSite = 0x00400000,
        seDeleteListItems = 0x00000008,
        seEditListItems = 0x00000004,
        seManageListPermissions = 0x00000400,
        seManageLists = 0x00000800,
        seManagePersonalViews = 0x00000200,
        seManageRoles = 0x02000000,
        seManageSubwebs = 0x00800000,
        seManageWeb = 0x40000000,
        seOpenWeb = 0x00010000,
        seUpdatePersonalWebParts = 0x20000000,
        seViewListItems = 0x00000001,
        seViewPages = 0x00020000,
        seViewUsageData = 0x00200000
    }

    /// <summary>
    /// Two plain alternatives (0 and 1), passed by value as the UpdateMode argument of
    /// InterDocumentUpdate.Update rather than combined.
    /// </summary>
    public enum InterDocumentUpdateMode
    {
        seActiveLevel = 0,
        seAllOpenDocuments = 1
    }

    /// <summary>
    /// Values 1 through 1024 are consecutive powers of two, and 16384 and 32768 follow after a gap
    /// (2048, 4096 and 8192 are unused), so members can be OR-ed into a mask. For example,
    /// igKeyPointStart | igKeyPointEnd is 3, and adding igKeyPointCenter makes 7.
    /// </summary>
    public enum KeyPointType
    {
        igKeyPointStart = 1,
        igKeyPointEnd = 2,
        igKeyPointCenter = 4,
        igKeyPointMajorAxis = 8,
        igKeyPointMinorAxis = 16,
        igKeyPointMiddle = 32,
        igKeyPointPointOnly = 64,
        igKeyPointHorizontalSilhouette = 128,
        igKeyPointVerticalSilhouette = 256,
        igKeyPointInteriorNode = 512,
        igKeyPointInteriorPole = 1024,
        igKeyPointNonDefining = 16384,
        igKeyPointCallback = 32768
    }

    #endregion

    #region Interfaces

    /// <summary>
    /// Dispatch interface whose methods return results only through out parameters. Each method
    /// ends with an optional FutureUse argument that is marshalled as a VARIANT
    /// (UnmanagedType.Struct), so callers may omit it.
    /// </summary>
    [ComImport]
    [Guid("98430D5E-AB9B-4B9C-BFCB-540B28FF9A55")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface InterDocumentUpdate
    {
        /// <summary>
        /// FilesToUpdate comes back as a SAFEARRAY of BSTR, which surfaces as a System.Array; cast
        /// its elements to string, or cast the whole array to string[] when it is one-dimensional
        /// and zero-based.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        void GetFilesToUpdate([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_BSTR)] out Array FilesToUpdate, [In, Optional, MarshalAs(UnmanagedType.Struct)] object FutureUse);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        void LoadFilesToUpdate([In, Optional, MarshalAs(UnmanagedType.Struct)] object FutureUse);
        
        /// <summary>
        /// UpdateMode is sent as the enum's integer value, 0 or 1.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        void Update([In] InterDocumentUpdateMode UpdateMode, [In, Optional, MarshalAs(UnmanagedType.Struct)] object FutureUse);
        
        /// <summary>
        /// Same marshalling as GetFilesToUpdate: a SAFEARRAY of BSTR surfaced as System.Array
        /// through the out parameter.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        void GetFilesToSave([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_BSTR)] out Array FilesToSave, [In, Optional, MarshalAs(UnmanagedType.Struct)] object FutureUse);
        
        /// <summary>
        /// FilesNotSaved is marked Optional as well as out; in C# an argument still has to be
        /// supplied for it, and the list comes back in the same SAFEARRAY-of-BSTR form.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        void SaveChangedFiles([Optional, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_BSTR)] out Array FilesNotSaved, [In, Optional, MarshalAs(UnmanagedType.Struct)] object FutureUse);
    }

    /// <summary>
    /// Single-link dispatch interface; the elements returned by InterpartLinks.Item arrive as plain
    /// IDispatch objects and have to be cast to this type before these members can be used.
    /// </summary>
    [ComImport]
    [Guid("A192D85B-81FC-490B-9ACE-8F7CD5BD960D")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface InterpartLink
    {
        /// <summary>
        /// The frozen state comes back through the out bool rather than as a return value.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        void IsFrozen(out bool bFrozen);
        
        /// <summary>
        /// Both names are returned as BSTRs through out parameters; the second parameter's name is
        /// declared as spelled, and C# callers using named arguments must match that spelling.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        void GetInfo([MarshalAs(UnmanagedType.BStr)] out string SourceFeatureName, [MarshalAs(UnmanagedType.BStr)] out string SourceDocumenetName);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        void Freeze();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        void Thaw();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        void BreakLink();
    }

    /// <summary>
    /// The collection is not IEnumerable, unlike Layers, so it cannot be used with foreach
    /// directly; walk it with Count and Item. DefaultMember("Item") makes Item the default member
    /// for late-bound callers.
    /// </summary>
    [ComImport]
    [Guid("35157FFC-3DEC-4BA7-9D6F-C511416A1D5F")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [DefaultMember("Item")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface InterpartLinks
    {
        /// <summary>
        /// Index is marshalled as a VARIANT, so a number or a string can be passed; which forms the
        /// server accepts is decided on the COM side. The result is typed only as an IDispatch
        /// object.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(0)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object Item([In, MarshalAs(UnmanagedType.Struct)] object Index);

        [DispId(1)]
        int Count { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)][DispId(1)] get; }

        /// <summary>
        /// Application and Parent are returned as untyped IDispatch objects, so callers must cast
        /// or use late binding on them.
        /// </summary>
        [DispId(2)]
        object Application
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(2)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }

        [DispId(3)]
        object Parent
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(3)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }
    }

    /// <summary>
    /// Read-only dispatch interface: every property has only a getter, with DispIds 10 through 14.
    /// </summary>
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [Guid("7524FAC6-48F8-4D07-A048-48E49DA21713")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface KeyBinding
    {
        [DispId(10)]
        object Parent
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(10)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }

        [DispId(11)]
        int CommandID { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)][DispId(11)] get; }

        /// <summary>
        /// CommandString and KeyString are returned as BSTRs; CommandID and KeyCode are plain
        /// 32-bit integers.
        /// </summary>
        [DispId(12)]
        string CommandString
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(12)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        [DispId(13)]
        string KeyString
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(13)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        [DispId(14)]
        int KeyCode { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)][DispId(14)] get; }
    }

    /// <summary>
    /// DispIds here are not in declaration order (Locatable is 14 and sits between Show at 8 and
    /// ShowInContext at 9). Because binding is by DispId, a member's id must be kept when it is
    /// moved, and a new member must not reuse an existing id.
    /// </summary>
    [ComImport]
    [Guid("296B0542-E53B-11CE-9DFA-08003601E012")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface Layer
    {
        [DispId(0)]
        Application Application
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(0)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [DispId(1)]
        object Parent
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(1)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        void Delete();

        [DispId(3)]
        bool IsEmpty { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)][DispId(3)] get; }

        [DispId(4)]
        string Key
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(4)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        /// <summary>
        /// Name and Description each have a getter and a setter on the same DispId, which IDispatch
        /// tells apart as a property get or a property put.
        /// </summary>
        [DispId(5)]
        string Name
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(5)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;

            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(5)]
            [param: In, MarshalAs(UnmanagedType.BStr)]
            set;
        }

        [DispId(6)]
        string Description
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(6)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;

            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(6)]
            [param: In, MarshalAs(UnmanagedType.BStr)]
            set;
        }

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(7)]
        void Activate();

        [DispId(8)]
        bool Show
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(8)]
            get;

            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(8)]
            [param: In]
            set;
        }

        [DispId(14)]
        bool Locatable
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(14)]
            get;

            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(14)]
            [param: In]
            set;
        }

        /// <summary>
        /// The ...InContext methods take Context as an IDispatch object, so any COM object with a
        /// dispatch interface can be passed, and the managed compiler does not check its kind.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(9)]
        void ShowInContext([In, MarshalAs(UnmanagedType.IDispatch)] object Context);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(10)]
        void HideInContext([In, MarshalAs(UnmanagedType.IDispatch)] object Context);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(11)]
        void MakeLocatableInContext([In, MarshalAs(UnmanagedType.IDispatch)] object Context);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(12)]
        void MakeNonLocatableInContext([In, MarshalAs(UnmanagedType.IDispatch)] object Context);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(13)]
        void ActivateInContext([In, MarshalAs(UnmanagedType.IDispatch)] object Context);
        
        /// <summary>
        /// IsShownInContext and IsLocatableInContext return bool directly, unlike
        /// InterpartLink.IsFrozen, which uses an out parameter.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(15)]
        bool IsShownInContext([In, MarshalAs(UnmanagedType.IDispatch)] object Context);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(16)]
        bool IsLocatableInContext([In, MarshalAs(UnmanagedType.IDispatch)] object Context);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(17)]
        void ShowOnly();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(18)]
        void ShowOnlyInContext([In, MarshalAs(UnmanagedType.IDispatch)] object Context);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(19)]
        void DeleteLayerAndObjects();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(20)]
        void ShowEverywhere();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(21)]
        void HideEverywhere();

        /// <summary>
        /// AttributeSets is returned as an untyped IDispatch object and must be cast or used
        /// late-bound.
        /// </summary>
        [DispId(65529)]
        object AttributeSets
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(65529)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }

        /// <summary>
        /// In C# this indexer is used as layer["SetName"] and yields a bool; IndexerName gives it
        /// the name IsAttributeSetPresent for languages that call it as a named property. It has
        /// only a getter.
        /// </summary>
        [IndexerName("IsAttributeSetPresent")]
        [DispId(65532)]
        bool this[[In, MarshalAs(UnmanagedType.BStr)] string Name]
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(65532)]
            get;
        }
    }

    /// <summary>
    /// Inherits IEnumerable so that foreach works over the layers. Item, Add and ActiveLayer return
    /// typed Layer interfaces marshalled as COM interfaces, so no cast is needed.
    /// </summary>
    [ComImport]
    [Guid("FD092650-DBEF-11CE-9DF3-08003601E012")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [DefaultMember("Item")]
    public interface Layers : IEnumerable
    {
        /// <summary>
        /// Item is the default member; Index travels as a VARIANT, so it can be a number or a
        /// string.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(0)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Layer Item([In, MarshalAs(UnmanagedType.Struct)] object Index);

        [DispId(1)]
        Application Application
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(1)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [DispId(2)]
        object Parent
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(2)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }

        [DispId(3)]
        int Count { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)][DispId(3)] get; }

        /// <summary>
        /// Add sends Name as a BSTR and returns the new Layer as a typed interface.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        SolidEdgeFramework_VALRETIA.Layer Add([In, MarshalAs(UnmanagedType.BStr)] string Name);

        [DispId(5)]
        SolidEdgeFramework_VALRETIA.Layer ActiveLayer
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(5)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// DispId -4 is the standard DISPID_NEWENUM. The custom marshaler wraps the server's
        /// IEnumVARIANT as an IEnumerator, which is what lets foreach walk the collection, and new
        /// hides the inherited IEnumerable.GetEnumerator. The restricted and hidden flags keep the
        /// member out of type-library browsers.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
    }

    #endregion
}
