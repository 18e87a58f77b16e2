/*
 * Each test creates the control's classes with `new` on the CDDBCONTROLLib coclasses and checks
 * the in-memory objects behind them. The constructor runs before every test: it registers the
 * class factory and resets the shared static URL list to three known URLs. Control.Tracks and
 * Control.Opened are static too and carry over between tests, so tests either clear them or read
 * only their newest entries.
 */
using System.Runtime.InteropServices;
using CddbControl;
using CDDBCONTROLLib;
using Xunit;

namespace CsTests
{
    public class CddbControlTests
    {
        /// <summary>
        /// Order matters: by index, infoFacts is second, and grouping by Category puts Art
        /// (coverArt, then coverArt2) before Facts.
        /// </summary>
        readonly URL coverArt = new URL { Href = "http://covers/1", Type = "Cover", Category = "Art" };
        readonly URL infoFacts = new URL { Href = "http://info/1", Type = "Info", Category = "Facts" };
        readonly URL coverArt2 = new URL { Href = "http://covers/2", Type = "Cover", Category = "Art" };

        public CddbControlTests()
        {
            Control.Install();
            Control.URLs.Clear();
            Control.URLs.AddRange(new[] { coverArt, infoFacts, coverArt2 });
        }

        // The stand-in object behind a coclass that `new` created.
        static T Behind<T>(object coclass) => (T)Marshal.GetObjectForIUnknown(Marshal.GetIUnknownForObject(coclass));

        /// <summary>
        /// The cast needs the returned list to be the managed URLList, whose URLs field is then
        /// read.
        /// </summary>
        static URL[] URLs(CddbURLList list) => ((URLList)list).URLs.ToArray();

        [Fact]
        public void TracksGivesTheTrackAtAnIndex()
        {
            var second = new Track();
            Control.Tracks.Clear();
            Control.Tracks.AddRange(new[] { new Track(), second });
            Assert.Same(second, new CddbTracksClass().GetTrack(2));
        }

        [Fact]
        public void UIOptionsKeepsTheFlagsSet()
        {
            var options = new CddbUIOptionsClass();
            options.SetCurrent((CDDBUIFlags)5);
            // Passing 0 to GetCurrent must leave Current at 5, since the flags go in by value.
            options.GetCurrent((CDDBUIFlags)0);
            Assert.Equal((CDDBUIFlags)5, Behind<UIOptions>(options).Current);
        }

        [Fact]
        public void URLTellsWhetherAPropertyIsCertified()
        {
            var url = new CddbURLClass();
            Behind<URL>(url).Certified.Add((CDDBProperty)3);
            Assert.Equal(1, url.IsPropertyCertified((CDDBProperty)3));
            Assert.Equal(0, url.IsPropertyCertified((CDDBProperty)4));
        }

        [Fact]
        public void URLListGivesAURLByIndexAndItsCategoryTree()
        {
            var list = new CddbURLListClass();
            Assert.Same(infoFacts, list.GetURL(2));
            Assert.Equal(new[] { coverArt, coverArt2 }, URLs(list.CreateURLTree().CategoryList("Art")));
        }

        [Fact]
        public void URLTreeListsEachCategoryAndNothingForAnother()
        {
            var tree = new CddbURLTreeClass();
            // GroupBy keeps first-appearance order, so list 1 is Art and list 2 is Facts.
            Assert.Equal(new[] { infoFacts }, URLs(tree.GetURLList(2)));
            // An unknown category yields an empty list, not null.
            Assert.Empty(URLs(tree.CategoryList("Lyrics")));
        }

        [Fact]
        public void URLManagerFindsADiscsURLsOfEachType()
        {
            var manager = new CddbURLManagerClass();
            var disc = new Disc();
            Control.URLs.Clear();
            foreach (string type in new[] { "Plugin", "Cover", "Info", "Ad", "Menu", "Skin" })
                manager.SubmitURL(disc, new URL { Href = type, Type = type });
            // A cover for another Disc must not show up in disc's cover list, because discs are
            // matched by reference.
            manager.SubmitURL(new Disc(), new URL { Href = "other", Type = "Cover" });
            var large = new URL { Href = "large", Type = "Cover" };
            large.Properties["Size"] = "Large";
            manager.SubmitURL(disc, large);

            Assert.Equal("Plugin", URLs(manager.GetPluginURLs(disc))[0].Href);
            // Both covers of disc come back in submission order: the plain one, then large.
            Assert.Equal(new[] { "Cover", "large" }, System.Array.ConvertAll(URLs(manager.GetCoverURLs(disc)), url => url.Href));
            Assert.Equal("Info", URLs(manager.GetInfoURLs(disc))[0].Href);
            Assert.Equal("Ad", URLs(manager.GetAdURLs(disc))[0].Href);
            Assert.Equal("Menu", URLs(manager.GetMenuURLs(disc))[0].Href);
            Assert.Equal("Skin", URLs(manager.GetSkinURLs(disc))[0].Href);
            Assert.Equal("Skin", URLs(manager.GetTypedURLs(disc, "Skin"))[0].Href);
            Assert.Empty(URLs(manager.GetTypedURLs(disc, "Lyrics")));
            Assert.Equal(new[] { large }, URLs(manager.GetAssociatedURLs(disc, "Cover", "Size", "Large")));
            Assert.Empty(URLs(manager.GetAssociatedURLs(disc, "Cover", "Size", "Small")));
            // 8 = six typed URLs + the other disc's cover + large, since GetURLAssociations
            // ignores the disc.
            Assert.Equal(8, URLs(manager.GetURLAssociations()).Length);
        }

        [Fact]
        public void URLManagerOpensAndDeletesURLs()
        {
            var manager = new CddbURLManagerClass();
            var disc = new Disc();
            var cover = new URL { Href = "http://covers/3", Type = "Cover" };
            manager.SubmitURL(disc, cover);
            Assert.Equal("http://covers/3", manager.GetCurrentURL(disc, "http://covers/3"));
            manager.GotoURL(cover, null);
            manager.GotoURL(null, "http://raw");
            // Opened keeps entries from other tests, so only the last two are compared.
            Assert.Equal(new[] { "http://covers/3", "http://raw" }, Control.Opened.GetRange(Control.Opened.Count - 2, 2));

            manager.DeleteURL(cover);
            Assert.Empty(URLs(manager.GetCoverURLs(disc)));
            // DeleteURL removes the URL from the shared list itself, so every later query misses
            // it.
            Assert.DoesNotContain(cover, URLs(manager.GetURLAssociations()));
        }
    }
}
