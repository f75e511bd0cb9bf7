/*
 * Supplies fixed, already-loaded XML models for parameters, authorities, FIR mappings, airport
 * mappings and unit definitions. The instances passed to the constructor are kept as given, and
 * each getter returns the same reference on every call. Any of them may therefore be null when the
 * provider is built that way. FromFiles deserializes each of the five files and wraps the results
 * in one provider. The data-source reference provider is always the shared empty one.
 */
using SelnoTix.OverflightCost.Core;
using SelnoTix.OverflightCost.XmlSchema.AirportSchema;
using SelnoTix.OverflightCost.XmlSchema.AuthoritySchema;
using SelnoTix.OverflightCost.XmlSchema.FirSchema;
using SelnoTix.OverflightCost.XmlSchema.ParameterSchema;
using SelnoTix.OverflightCost.XmlSchema.UnitSchema;

namespace SelnoTix.OverflightCost.XmlSource
{
    public class StaticXmlSourceProvider : ICompositeXmlSourceProvider
    {
        private readonly ParameterConfiguration parameterConfiguration;
        private readonly FIRMappingSet firMappingSet;
        private readonly AirportMappingSet airportMappingSet;
        private readonly AuthoritySet authoritySet;
        private readonly UnitDefinitionSet unitDefinitionSet;

        /// <summary>
        /// Arguments are stored without null checks or copies, so later changes to these objects
        /// are visible through the getters.
        /// </summary>
        public StaticXmlSourceProvider(ParameterConfiguration parameterConfiguration, AuthoritySet authoritySet, FIRMappingSet firMappingSet, AirportMappingSet airportMappingSet, UnitDefinitionSet unitDefinitionSet)
        {
            this.parameterConfiguration = parameterConfiguration;
            this.authoritySet = authoritySet;
            this.firMappingSet = firMappingSet;
            this.airportMappingSet = airportMappingSet;
            this.unitDefinitionSet = unitDefinitionSet;
        }

        /// <summary>
        /// Provider of the parameter configuration alone, as XmlParameterRepository.Create uses it.
        /// </summary>
        public StaticXmlSourceProvider(ParameterConfiguration parameterConfiguration)
            : this(parameterConfiguration, null, null, null, null)
        {
        }

        public AuthoritySet GetAuthoritySet()
        {
            return authoritySet;
        }

        public FIRMappingSet GetFIRMapping()
        {
            return firMappingSet;
        }

        public AirportMappingSet GetAirportMapping()
        {
            return airportMappingSet;
        }

        public ParameterConfiguration GetParameterConfiguration()
        {
            return parameterConfiguration;
        }

        public UnitDefinitionSet GetUnitDefinitionSet()
        {
            return unitDefinitionSet;
        }

        /// <summary>
        /// Files load in argument order, and the first failure to open or deserialize one throws,
        /// so no provider is returned with partial data. readmodelFilePath names the authority set
        /// file.
        /// </summary>
        public static ICompositeXmlSourceProvider FromFiles(string configurationFilePath,
                                                            string readmodelFilePath,
                                                            string firMappingFilePath,
                                                            string airportMappingFilePath,
                                                            string unitDefintionSetFilePath)
        {
            var parameterConfig = OverflightCostXmlSerializer.Load<ParameterConfiguration>(configurationFilePath);
            var authorityReadModel = OverflightCostXmlSerializer.Load<AuthoritySet>(readmodelFilePath);
            var firMapping = OverflightCostXmlSerializer.Load<FIRMappingSet>(firMappingFilePath);
            var airportMapping = OverflightCostXmlSerializer.Load<AirportMappingSet>(airportMappingFilePath);
            var unitDefinitionSet = OverflightCostXmlSerializer.Load<UnitDefinitionSet>(unitDefintionSetFilePath);

            return new StaticXmlSourceProvider(parameterConfig, authorityReadModel, firMapping, airportMapping, unitDefinitionSet);
        }

        public IDataSourceReferenceProvider GetDataSourceReferenceProvider()
        {
            // Returns the shared empty reference provider regardless of which sets were loaded.
            return StaticDataSourceReferenceProvider.Empty;
        }
    }
}
