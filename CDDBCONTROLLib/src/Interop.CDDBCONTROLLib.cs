/*
 * Declares managed wrappers for COM classes, so .NET code can create and call track lists, UI
 * options, URLs, URL lists, a URL manager and URL trees from a COM type library. Each class is
 * marked ComImport with a Guid, so constructing one asks COM to create the object with that class
 * id. Each extern method marked InternalCall is routed by the runtime to the matching COM member.
 * The URL manager hands out URL lists for a disc, a list can build a URL tree, and the tree in
 * turn yields lists by category or by index. Interface results come back wrapped as runtime
 * callable objects, and strings cross as BSTRs.
 */
namespace CDDBCONTROLLib
{
    using System;
    using System.Collections;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ClassInterfaceType.None means no class interface is generated, so callers reach these
    /// members through the implemented interfaces. FCanCreate lets the class be instantiated
    /// directly with new.
    /// </summary>
    [ComImport, Guid("8b67bd61-1238-11d3-8f9d-00c04f4c3b9f"), ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate)]
public class CddbTracksClass : ICddbTracks, CddbTracks, IEnumerable
{
        /// <summary>
        /// The DispId values must match the dispatch ids in the type library, because late-bound
        /// callers invoke members by these numbers rather than by name.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual ICddbTrack GetTrack([In] int TrackIndex);
        /// <summary>
        /// Dispatch id -4 is the standard new-enum id. The custom marshaler turns the COM
        /// IEnumVARIANT into an IEnumerator, so foreach over the object works.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [DispId(-4)]
        public extern virtual IEnumerator GetEnumerator();
}

    [ComImport, Guid("3836a5bf-51b3-4b37-8e96-9d429c22183c"), TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None)]
public class CddbUIOptionsClass : ICddbUIOptions, CddbUIOptions
{
        /// <summary>
        /// The CDDBUIFlags enum argument is marshaled as its underlying integer value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public extern virtual void GetCurrent(CDDBUIFlags Flags);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public extern virtual void SetCurrent(CDDBUIFlags Flags);
}

    [ComImport, TypeLibType(TypeLibTypeFlags.FCanCreate), Guid("bbf37ba0-2f4f-11d3-b02f-00c04f4c0826"), ClassInterface(ClassInterfaceType.None)]
public class CddbURLClass : ICddbURL, CddbURL
{
        /// <summary>
        /// The result is the raw int from the COM member and is not converted to bool, so callers
        /// compare it themselves.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(9)]
        public extern virtual int IsPropertyCertified([In] CDDBProperty Property);
}

    [Guid("f5f6a23a-301b-11d3-b030-00c04f4c0826"), TypeLibType(TypeLibTypeFlags.FCanCreate), ComImport, ClassInterface(ClassInterfaceType.None)]
public class CddbURLListClass : ICddbURLList, CddbURLList, IEnumerable
{
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual CddbURL GetURL([In] int URLIndex);
        /// <summary>
        /// The tree built here leads back to lists through CategoryList and GetURLList, so callers
        /// can move between the two shapes.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual CddbURLTree CreateURLTree();
        /// <summary>
        /// Enumeration follows the same new-enum and custom-marshaler pattern as the track list.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [DispId(-4)]
        public extern virtual IEnumerator GetEnumerator();
}

    [Guid("af1a9404-6ca9-11d3-b053-00c04f4c0826"), TypeLibType(TypeLibTypeFlags.FCanCreate), ComImport, ClassInterface(ClassInterfaceType.None)]
public class CddbURLManagerClass : ICddbURLManager, CddbURLManager
{
        /// <summary>
        /// Every Get...URLs method takes a disc and returns a list wrapper. Interface marshaling
        /// passes a null disc as a null pointer, and the COM side decides what that means.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(6)]
        public extern virtual CddbURLList GetPluginURLs([In, MarshalAs(UnmanagedType.Interface)] ICddbDisc Disc);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual CddbURLList GetCoverURLs([In, MarshalAs(UnmanagedType.Interface)] ICddbDisc Disc);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual CddbURLList GetInfoURLs([In, MarshalAs(UnmanagedType.Interface)] ICddbDisc Disc);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual CddbURLList GetAdURLs([In, MarshalAs(UnmanagedType.Interface)] ICddbDisc Disc);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(4)]
        public extern virtual CddbURLList GetMenuURLs([In, MarshalAs(UnmanagedType.Interface)] ICddbDisc Disc);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(5)]
        public extern virtual CddbURLList GetSkinURLs([In, MarshalAs(UnmanagedType.Interface)] ICddbDisc Disc);
        /// <summary>
        /// Both the URL object and the raw string are passed across unchanged. Nothing is checked
        /// on the managed side.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        public extern virtual void GotoURL([In, MarshalAs(UnmanagedType.Interface)] CddbURL URL, [In, MarshalAs(UnmanagedType.BStr)] string RawURL);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual CddbURLList GetURLAssociations();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual CddbURLList GetTypedURLs([In, MarshalAs(UnmanagedType.Interface)] ICddbDisc Disc, [In, MarshalAs(UnmanagedType.BStr)] string Type);
        /// <summary>
        /// The three strings are marshaled as BSTRs, and a null string goes across as a null BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(8)]
        public extern virtual CddbURLList GetAssociatedURLs([In, MarshalAs(UnmanagedType.Interface)] ICddbDisc Disc, [In, MarshalAs(UnmanagedType.BStr)] string Type, [In, MarshalAs(UnmanagedType.BStr)] string Property, [In, MarshalAs(UnmanagedType.BStr)] string Value);
        /// <summary>
        /// The marshaler converts the returned BSTR into a managed string and frees the native
        /// copy.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(10)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public extern virtual string GetCurrentURL([In, MarshalAs(UnmanagedType.Interface)] ICddbDisc Disc, [In, MarshalAs(UnmanagedType.BStr)] string URL);
        /// <summary>
        /// PreserveSig is not set here, so a failing HRESULT from this void call surfaces as an
        /// exception rather than a return value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]
        public extern virtual void SubmitURL([In, MarshalAs(UnmanagedType.Interface)] ICddbDisc Disc, [In, MarshalAs(UnmanagedType.Interface)] CddbURL URL);
        /// <summary>
        /// As with SubmitURL, a failure HRESULT from COM is raised as an exception.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        public extern virtual void DeleteURL([In, MarshalAs(UnmanagedType.Interface)] CddbURL URL);
}

    [Guid("f5f6a23c-301b-11d3-b030-00c04f4c0826"), ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate), ComImport]
public class CddbURLTreeClass : ICddbURLTree, CddbURLTree, IEnumerable
{
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [DispId(-4)]
        public extern virtual IEnumerator GetEnumerator();
        /// <summary>
        /// The category name goes across as a BSTR, and the list found by the COM object comes back
        /// as an interface wrapper.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual CddbURLList CategoryList([In, MarshalAs(UnmanagedType.BStr)] string Category);
        /// <summary>
        /// ListIndex is passed as a plain int. Any range checks happen on the COM side.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual CddbURLList GetURLList([In] int ListIndex);
}
}
