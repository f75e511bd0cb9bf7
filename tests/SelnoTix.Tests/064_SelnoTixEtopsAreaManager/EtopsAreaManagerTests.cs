/*
 * Runs one edit cycle of an ETOPS area. A nameless new area is invalid. Naming it and adding
 * airports, also on a clone, leaves it changed and not yet in the database. InsertSorted places it
 * by name, and SetSaved clears the change flags and records the name as original.
 */
using System.Linq;
using SelnoTix.Domain.EtopsAreas.Entity;
using SelnoTix.EtopsAreaManager;
using Xunit;

namespace SelnoTix.Tests.EtopsAreaManager
{
    public class EtopsAreaManagerTests
    {
        // The names listed in order, a new area edited on a clone, its name checked, then saved into the sorted list.
        [Fact]
        public void AnEditedAreaIsCheckedAndSavedIntoTheSortedList()
        {
            var areas = new EtopsAreas(new[] { "Atlantic", "Pacific" });
            var area = new EtopsArea("", true);
            Assert.False(area.NameIsValid);
            // The padding is dropped: the list and OriginalName both read Indian.
            area.Name = " Indian ";
            area.Airports.Add(new EEtopsAirport { ICAO = "FIMP" });
            var edit = area.Clone();
            edit.Airports.Add(new EEtopsAirport { ICAO = "VCBI" });

            Assert.True(edit.NameIsValid && edit.IsChanged && edit.NameChanged && edit.AirportsChanged && !edit.ExistsInDb);
            // The clone keeps FIMP, added before cloning, ahead of VCBI.
            Assert.Equal(new[] { "FIMP", "VCBI" }, edit.AirportIcaoCodes);
            Assert.True(edit.Contains("VCBI"));
            // Contains compares ICAO codes case-sensitively.
            Assert.False(edit.Contains("vcbi"));

            areas.InsertSorted(edit);
            edit.SetSaved();
            Assert.Equal(new[] { "Atlantic", "Indian", "Pacific" }, areas.Select(a => a.Name));
            Assert.False(edit.IsChanged);
            Assert.True(edit.ExistsInDb);
            Assert.Equal("Indian", edit.OriginalName);
        }
    }
}
