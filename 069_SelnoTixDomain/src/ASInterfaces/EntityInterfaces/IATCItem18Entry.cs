using System;
using SelnoTix.Domain.ASInterfaces.Enums;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Describes an ATC Item18 entry
    /// </summary>
    public interface IATCItem18Entry
    {
        /// <summary>
        /// The field key (e.g. 'NAV')
        /// </summary>
        Item18Fields Key { get; }

        /// <summary>
        /// The name of the field key.
        /// Known in ICAO as 'Indicator'.
        /// </summary>
        String KeyName { get; }
        
        /// <summary>
        /// Gets the value entered by the user.
        /// </summary>
        String Value { get; }

        /// <summary>
        /// Outcome of validating Value; settable so a validator can record it on the entry.
        /// </summary>
        EATCItem18EntryValidationResult ValidationResult { get; set; }

        /// <summary>
        /// Text explaining ValidationResult, set together with it.
        /// </summary>
        String ValidationMessage { get; set; } 
    }
}
