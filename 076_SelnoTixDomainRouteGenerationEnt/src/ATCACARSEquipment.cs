/*
 * Carries three separate ACARS-related equipment flags, each false until set.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class ATCACARSEquipment : EntityBase
    {
        public bool DFIS { get; set; }
        public bool FMCWPRACARS { get; set; }
        public bool PDC { get; set; }
    }
}
