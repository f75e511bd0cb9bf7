/*
 * Holds one flight level limit record: an annex, departure and destination strings, a flight level
 * and free text, all unchecked.
 */
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using System;

namespace SelnoTix.NavigationDatabase.Entity
{
    public class ERADFLLimit
    {
        public int Id { get; set; }
        public String Annex { get; set; }
        public String Dep { get; set; }
        public String Dest { get; set; }
        public String FL { get; set; }
        public String Text { get; set; }
    }
}
