/*
 * Holds one route profile entry: a node name with its distance, flight level and time.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public class ProfileItem
    {
        public string Node { get; set; }
        public int Distance { get; set; }
        public int Flightlevel { get; set; }
        public DateTime Time { get; set; }
    }
}
