/*
 * Describes one loaded overflight cost package. It exposes six typed data sets, a generic lookup
 * by CLR type, and the manifest's identity and timestamp. It also gives the file location, the
 * load messages and a validity flag.
 */
using System;
using System.Collections.Generic;
using SelnoTix.OverflightCost.XmlSchema.AirportSchema;
using SelnoTix.OverflightCost.XmlSchema.AuthoritySchema;
using SelnoTix.OverflightCost.XmlSchema.ExchangeRateSchema;
using SelnoTix.OverflightCost.XmlSchema.FirSchema;
using SelnoTix.OverflightCost.XmlSchema.ParameterSchema;
using SelnoTix.OverflightCost.XmlSchema.UnitSchema;

namespace SelnoTix.OverflightCost.Packaging.Core {
    public interface IOverflightCostSourcePackage {
        Guid Id { get; }
        AuthoritySet AuthoritySet { get; }
        ParameterConfiguration ParameterConfiguration { get; }
        FIRMappingSet FIRMapping { get; }
        AirportMappingSet AirportMapping { get; }
        UnitDefinitionSet UnitDefinitionSet { get; }
        ExchangeRateSet ExchangeRateSet { get; }
        /// <summary>
        /// T is resolved to a manifest key through the type registrations in
        /// PackageEntryDefinitionCollection.Default.
        /// </summary>
        T GetAssetEntry<T>();
        bool IsValid { get; }
        string Location { get; }
        Manifest Manifest { get; }
        IReadOnlyList<string> Messages { get; }
        DateTime Timestamp { get; }
    }
}
