/*
 * Declares the contract for a mass-and-balance envelope. Callers read its count and validity, ask
 * for a best CG or envelope width at a given ASMass, and get its outline as an ASPolygon in a
 * chosen mass unit.
 */
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Shapes;
using SelnoTix.Utility.ASUnits.ASMass;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.Aircraft
{
    public interface IEAircraftEnvelope
    {
        long Count { get; }

        bool IsEnvelopeValid { get; }

        double MassAndBalanceIndex { get; set; }

        double MassAndBalanceReferencePosition { get; set; }

        double ConvertToIndexedValue(double cg);

        double GetBestCG(ASMass weight);

        ASPolygon GetEnvelopeShape(IMassUnit weightUnit);

        double GetEnvelopeWidth(ASMass acWeight);

        bool ShouldIndexValue();

        /// <summary>
        /// Despite the Get prefix, these are read-only properties returning ASPoint lists, not
        /// methods.
        /// </summary>
        List<ASPoint> GetMinArmList { get; }
        List<ASPoint> GetMaxArmList { get; }
    }
}
