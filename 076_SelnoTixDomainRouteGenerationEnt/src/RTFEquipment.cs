/*
 * Three satellite RTF flags, one for each provider named in a property, all false unless set.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class RTFEquipment : EntityBase
    {
        public bool RTFSATCOMINMARSAT { get; set; }
        public bool RTFSATCOMIRDIUM { get; set; }
        public bool RTFSATCOMMTSAT { get; set; }
    }
}
