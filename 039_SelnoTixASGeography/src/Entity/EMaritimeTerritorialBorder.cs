/*
 * Holds a maritime border's curve in a settable property; BorderType has Normal as its only value.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.Utility.ASGeometry.Shapes;

namespace SelnoTix.ASGeography.Entity
{
    public class EMaritimeTerritorialBorder
    {
        public enum BorderType
        {
            Normal
        };


        public EMaritimeTerritorialBorder(ECountry country, BorderType type, ASCurveShape borderShape) 
        {

        }

        public ASCurveShape BorderShape { get; set; }
    }
}
