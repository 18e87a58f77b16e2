/*
 * Declares the COM contract of a CD database control: a URL manager takes a disc and returns URL
 * lists by type, a list gives single URLs or builds a tree of per-category lists, a URL reports
 * certified properties, and a track collection gives tracks. Each I-prefixed interface is dual and
 * dispatchable, and its unprefixed twin adds CoClass so that C# code can write `new` on it and get
 * the matching class.
 */
namespace CDDBCONTROLLib
{
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;

    // The interfaces and enums of the control's type library that the coclasses in
    // Interop.CDDBCONTROLLib.cs implement and take. Each coclass interface shares the Guid of the
    // interface it derives from.

    [ComImport, Guid("21f14183-2de5-42a4-a16c-6ae20f650529"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
public interface ICddbTracks : IEnumerable
{
        /// <summary>
        /// The index base is left to the server; the in-memory implementation counts from 1, so 2
        /// gives the second track.
        /// </summary>
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ICddbTrack GetTrack([In] int TrackIndex);
        /// <summary>
        /// DispId -4 is the standard COM new-enum member. The custom marshaler turns the
        /// IEnumVARIANT that the server returns into a .NET IEnumerator, so foreach works. `new`
        /// hides IEnumerable.GetEnumerator so that calls go through this COM slot.
        /// </summary>
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [DispId(-4)]
        new IEnumerator GetEnumerator();
}

    /// <summary>
    /// Because of CoClass, `new CddbTracks()` creates CddbTracksClass and casts it to this
    /// interface.
    /// </summary>
    [ComImport, Guid("21f14183-2de5-42a4-a16c-6ae20f650529"), CoClass(typeof(CddbTracksClass))]
public interface CddbTracks : ICddbTracks
{
}

    [ComImport, Guid("c7d53df9-0d11-49ab-8d36-a2a56973135d"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
public interface ICddbTrack
{
}

    [ComImport, Guid("bb6c7a84-7178-4a3f-93b2-61031ed115e8"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
public interface ICddbUIOptions
{
        /// <summary>
        /// Flags is passed by value, so GetCurrent cannot hand the current flags back; only
        /// SetCurrent has an effect a caller can observe.
        /// </summary>
        [DispId(1)]
        void GetCurrent(CDDBUIFlags Flags);
        [DispId(2)]
        void SetCurrent(CDDBUIFlags Flags);
}

    [ComImport, Guid("bb6c7a84-7178-4a3f-93b2-61031ed115e8"), CoClass(typeof(CddbUIOptionsClass))]
public interface CddbUIOptions : ICddbUIOptions
{
}

/// <summary>
/// No named values, so callers cast integers, as in (CDDBUIFlags)5.
/// </summary>
public enum CDDBUIFlags
{
}

    [ComImport, Guid("e54040db-c9d1-4555-a6f8-9ccbea37b69b"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
public interface ICddbURL
{
        /// <summary>
        /// Answers with an int; the in-memory implementation gives 1 for a certified property, else
        /// 0.
        /// </summary>
        [DispId(9)]
        int IsPropertyCertified([In] CDDBProperty Property);
}

    [ComImport, Guid("e54040db-c9d1-4555-a6f8-9ccbea37b69b"), CoClass(typeof(CddbURLClass))]
public interface CddbURL : ICddbURL
{
}

public enum CDDBProperty
{
}

    [ComImport, Guid("28870bcf-4d20-4f92-92d7-7c96c97f6de2"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
public interface ICddbURLList : IEnumerable
{
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CddbURL GetURL([In] int URLIndex);
        /// <summary>
        /// Builds the tree from this list's own URLs, not from every known URL.
        /// </summary>
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CddbURLTree CreateURLTree();
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [DispId(-4)]
        new IEnumerator GetEnumerator();
}

    [ComImport, Guid("28870bcf-4d20-4f92-92d7-7c96c97f6de2"), CoClass(typeof(CddbURLListClass))]
public interface CddbURLList : ICddbURLList
{
}

    [ComImport, Guid("9f75fc30-708f-40dd-b302-854cf0f5cf92"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
public interface ICddbURLTree : IEnumerable
{
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [DispId(-4)]
        new IEnumerator GetEnumerator();
        /// <summary>
        /// In the in-memory implementation, an unmatched category gives an empty list, not null.
        /// </summary>
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CddbURLList CategoryList([In, MarshalAs(UnmanagedType.BStr)] string Category);
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CddbURLList GetURLList([In] int ListIndex);
}

    [ComImport, Guid("9f75fc30-708f-40dd-b302-854cf0f5cf92"), CoClass(typeof(CddbURLTreeClass))]
public interface CddbURLTree : ICddbURLTree
{
}

    /// <summary>
    /// Members must stay in vtable order, which early-bound calls use, even though their DispIds
    /// run out of sequence; sorting them by DispId would send calls to the wrong slots.
    /// </summary>
    [ComImport, Guid("32ac8ba4-4c68-4ce0-8f3e-4f6b01d87f23"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
public interface ICddbURLManager
{
        /// <summary>
        /// The six Get*URLs methods differ only in the type they select. The in-memory
        /// implementation matches the disc by reference and the type ignoring case.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(6)]
        CddbURLList GetPluginURLs([In, MarshalAs(UnmanagedType.Interface)] ICddbDisc Disc);
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CddbURLList GetCoverURLs([In, MarshalAs(UnmanagedType.Interface)] ICddbDisc Disc);
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CddbURLList GetInfoURLs([In, MarshalAs(UnmanagedType.Interface)] ICddbDisc Disc);
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CddbURLList GetAdURLs([In, MarshalAs(UnmanagedType.Interface)] ICddbDisc Disc);
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(4)]
        CddbURLList GetMenuURLs([In, MarshalAs(UnmanagedType.Interface)] ICddbDisc Disc);
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(5)]
        CddbURLList GetSkinURLs([In, MarshalAs(UnmanagedType.Interface)] ICddbDisc Disc);
        /// <summary>
        /// Takes a URL object or a raw address; the in-memory implementation opens RawURL only when
        /// URL is null.
        /// </summary>
        [DispId(13)]
        void GotoURL([In, MarshalAs(UnmanagedType.Interface)] CddbURL URL, [In, MarshalAs(UnmanagedType.BStr)] string RawURL);
        [DispId(9)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CddbURLList GetURLAssociations();
        [DispId(7)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CddbURLList GetTypedURLs([In, MarshalAs(UnmanagedType.Interface)] ICddbDisc Disc, [In, MarshalAs(UnmanagedType.BStr)] string Type);
        /// <summary>
        /// Keeps the disc's URLs of Type whose Property entry equals Value; URLs lacking the
        /// property are left out.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(8)]
        CddbURLList GetAssociatedURLs([In, MarshalAs(UnmanagedType.Interface)] ICddbDisc Disc, [In, MarshalAs(UnmanagedType.BStr)] string Type, [In, MarshalAs(UnmanagedType.BStr)] string Property, [In, MarshalAs(UnmanagedType.BStr)] string Value);
        [DispId(10)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetCurrentURL([In, MarshalAs(UnmanagedType.Interface)] ICddbDisc Disc, [In, MarshalAs(UnmanagedType.BStr)] string URL);
        /// <summary>
        /// In the in-memory implementation this ties the URL to the disc before storing it, which
        /// lets later Get*URLs calls for that disc find it.
        /// </summary>
        [DispId(11)]
        void SubmitURL([In, MarshalAs(UnmanagedType.Interface)] ICddbDisc Disc, [In, MarshalAs(UnmanagedType.Interface)] CddbURL URL);
        [DispId(12)]
        void DeleteURL([In, MarshalAs(UnmanagedType.Interface)] CddbURL URL);
}

    [ComImport, Guid("32ac8ba4-4c68-4ce0-8f3e-4f6b01d87f23"), CoClass(typeof(CddbURLManagerClass))]
public interface CddbURLManager : ICddbURLManager
{
}

    [ComImport, Guid("1e6b7a6e-6fc2-48b5-9a0d-ec4f0647d8e5"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
public interface ICddbDisc
{
}
}
