/*
 * Checks that the grid persistence helper reads a saved layout, from a file or from a string, into
 * column and sort settings. A layout without a sort section gives null.
 */
using System.ComponentModel;
using System.IO;
using SelnoTix.UIUtilities.TelerikExtensions;
using Xunit;

namespace SelnoTix.Tests.UIUtilities
{
    public class GridLayoutTests
    {
        /// <summary>
        /// Two columns in file order (Callsign first with ColumnIndex 1, a fractional width, one
        /// hidden column) and one descending sort.
        /// </summary>
        const string Layout =
            "<GridSettings><GridIdentity>FlightList</GridIdentity><GridSettingsVersion>3</GridSettingsVersion>" +
            "<ColumnSettings><ColumnSetting><UniqueName>Callsign</UniqueName><ColumnIndex>1</ColumnIndex><Width>120.5</Width><IsVisible>true</IsVisible></ColumnSetting>" +
            "<ColumnSetting><UniqueName>Eta</UniqueName><ColumnIndex>0</ColumnIndex><Width>80</Width><IsVisible>false</IsVisible></ColumnSetting></ColumnSettings>" +
            "<SortSettings><SortSetting><UniqueName>Eta</UniqueName><SortDirection>Descending</SortDirection><SortingIndex>0</SortingIndex></SortSetting></SortSettings>" +
            "</GridSettings>";

        [Fact]
        public void SavedGridLayoutIsReadBack()
        {
            string path = Path.GetTempFileName();
            File.WriteAllText(path, Layout);
            var settings = new RadGridViewPersistenceHelper().LoadXMLFromFile(path);
            // The file is deleted before the assertions, so a failing assertion leaves no file
            // behind.
            File.Delete(path);

            Assert.Equal("3", settings.GridSettingsVersion);
            Assert.Equal(2, settings.ColumnSettings.Count);
            Assert.Equal("Callsign", settings.ColumnSettings[0].UniqueName);
            // ColumnIndex from the file ends up in DisplayIndex, and the columns keep the file
            // order instead of being sorted by it.
            Assert.Equal(1, settings.ColumnSettings[0].DisplayIndex);
            Assert.Equal(120.5, settings.ColumnSettings[0].Width);
            Assert.False(settings.ColumnSettings[1].IsVisible);
            var sort = Assert.Single(settings.SortSettings);
            Assert.Equal("Eta", sort.UniqueName);
            // The text Descending becomes the matching ListSortDirection member.
            Assert.Equal(ListSortDirection.Descending, sort.SortDirection);
        }

        [Fact]
        public void LayoutWithoutSortSectionIsRejected()
        {
            // A missing SortSettings element yields null rather than an exception.
            Assert.Null(new RadGridViewPersistenceHelper().LoadXMLFromContent(
                "<GridSettings><ColumnSettings /></GridSettings>"));
        }
    }
}
