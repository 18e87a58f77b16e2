// Stand-in for the CD database control, a Windows COM server that can't be had here. Install()
// registers its class factory with the ole32 stand-in (stubs/native), so that `new` on a coclass
// of Interop.CDDBCONTROLLib creates one of these objects. They work over in-memory data that the
// caller hands to Control: the disc's tracks and the URL database. Lists count from 1.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using CDDBCONTROLLib;

namespace CddbControl
{
    public static class Control
    {
        /// <summary>The tracks of the disc in the drive.</summary>
        public static readonly List<ICddbTrack> Tracks = new List<ICddbTrack>();
        /// <summary>Every URL the control knows of.</summary>
        public static readonly List<URL> URLs = new List<URL>();
        /// <summary>Each URL that GotoURL opened, in order.</summary>
        public static readonly List<string> Opened = new List<string>();

        delegate int ClassFactory(ref Guid clsid, out IntPtr instance);

        // Held here so that the delegate the native side calls is never collected.
        static readonly ClassFactory Factory = Create;

        static readonly Dictionary<Guid, Func<object>> Coclasses = new Dictionary<Guid, Func<object>>
        {
            { typeof(CddbTracksClass).GUID, () => new Tracks() },
            { typeof(CddbUIOptionsClass).GUID, () => new UIOptions() },
            { typeof(CddbURLClass).GUID, () => new URL() },
            { typeof(CddbURLListClass).GUID, () => new URLList(URLs) },
            { typeof(CddbURLTreeClass).GUID, () => new URLTree(URLs) },
            { typeof(CddbURLManagerClass).GUID, () => new URLManager() },
        };

        [DllImport("ole32.dll")]
        static extern void SetClassFactory(ClassFactory create);

        public static void Install()
        {
            SetClassFactory(Factory);
        }

        static int Create(ref Guid clsid, out IntPtr instance)
        {
            instance = IntPtr.Zero;
            if (!Coclasses.TryGetValue(clsid, out Func<object> create))
                return unchecked((int)0x80040154); // REGDB_E_CLASSNOTREG
            instance = Marshal.GetIUnknownForObject(create());
            return 0;
        }
    }

    [ComVisible(true)]
    public class Disc : ICddbDisc
    {
    }

    [ComVisible(true)]
    public class Track : ICddbTrack
    {
    }

    [ComVisible(true)]
    public class Tracks : CddbTracks
    {
        public ICddbTrack GetTrack(int TrackIndex) => Control.Tracks[TrackIndex - 1];

        public IEnumerator GetEnumerator() => Control.Tracks.GetEnumerator();
    }

    [ComVisible(true)]
    public class UIOptions : CddbUIOptions
    {
        public CDDBUIFlags Current;

        /// <summary>Flags comes by value, so nothing can be handed back through it.</summary>
        public void GetCurrent(CDDBUIFlags Flags)
        {
        }

        public void SetCurrent(CDDBUIFlags Flags) => Current = Flags;
    }

    [ComVisible(true)]
    public class URL : CddbURL
    {
        public string Href = "";
        public string Type = "";
        public string Category = "";
        public ICddbDisc Disc;
        public readonly Dictionary<string, string> Properties = new Dictionary<string, string>();
        public readonly HashSet<CDDBProperty> Certified = new HashSet<CDDBProperty>();

        public int IsPropertyCertified(CDDBProperty Property) => Certified.Contains(Property) ? 1 : 0;
    }

    [ComVisible(true)]
    public class URLList : CddbURLList
    {
        public readonly List<URL> URLs;

        public URLList(IEnumerable<URL> urls)
        {
            URLs = urls.ToList();
        }

        public CddbURL GetURL(int URLIndex) => URLs[URLIndex - 1];

        public CddbURLTree CreateURLTree() => new URLTree(URLs);

        public IEnumerator GetEnumerator() => URLs.GetEnumerator();
    }

    /// <summary>The URLs grouped by category, one list a category.</summary>
    [ComVisible(true)]
    public class URLTree : CddbURLTree
    {
        readonly List<URLList> lists;

        public URLTree(IEnumerable<URL> urls)
        {
            lists = urls.GroupBy(url => url.Category).Select(category => new URLList(category)).ToList();
        }

        public CddbURLList CategoryList(string Category) =>
            lists.FirstOrDefault(list => list.URLs[0].Category == Category) ?? new URLList(new URL[0]);

        public CddbURLList GetURLList(int ListIndex) => lists[ListIndex - 1];

        public IEnumerator GetEnumerator() => lists.GetEnumerator();
    }

    [ComVisible(true)]
    public class URLManager : CddbURLManager
    {
        static IEnumerable<URL> Of(ICddbDisc disc, string type) =>
            Control.URLs.Where(url => url.Disc == disc && string.Equals(url.Type, type, StringComparison.OrdinalIgnoreCase));

        public CddbURLList GetPluginURLs(ICddbDisc Disc) => new URLList(Of(Disc, "Plugin"));

        public CddbURLList GetCoverURLs(ICddbDisc Disc) => new URLList(Of(Disc, "Cover"));

        public CddbURLList GetInfoURLs(ICddbDisc Disc) => new URLList(Of(Disc, "Info"));

        public CddbURLList GetAdURLs(ICddbDisc Disc) => new URLList(Of(Disc, "Ad"));

        public CddbURLList GetMenuURLs(ICddbDisc Disc) => new URLList(Of(Disc, "Menu"));

        public CddbURLList GetSkinURLs(ICddbDisc Disc) => new URLList(Of(Disc, "Skin"));

        /// <summary>Opens the URL object's address, or RawURL when no object is given.</summary>
        public void GotoURL(CddbURL URL, string RawURL) => Control.Opened.Add(URL == null ? RawURL : ((URL)URL).Href);

        public CddbURLList GetURLAssociations() => new URLList(Control.URLs);

        public CddbURLList GetTypedURLs(ICddbDisc Disc, string Type) => new URLList(Of(Disc, Type));

        public CddbURLList GetAssociatedURLs(ICddbDisc Disc, string Type, string Property, string Value) =>
            new URLList(Of(Disc, Type).Where(url => url.Properties.TryGetValue(Property, out string value) && value == Value));

        public string GetCurrentURL(ICddbDisc Disc, string URL) => URL;

        public void SubmitURL(ICddbDisc Disc, CddbURL URL)
        {
            ((URL)URL).Disc = Disc;
            Control.URLs.Add((URL)URL);
        }

        public void DeleteURL(CddbURL URL) => Control.URLs.Remove((URL)URL);
    }
}
