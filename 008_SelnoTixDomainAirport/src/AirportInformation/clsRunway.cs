namespace SelnoTix.Domain.Airport.AirportInformation
{
    /// <summary>
    /// A runway of an airport's information, its name and length as given.
    /// </summary>
    public class clsRunway
    {
        public clsRunway()
        {
        }

        public clsRunway(string name, string length)
        {
            Name = name;
            Length = length;
        }

        public string Name { get; set; }
        public string Length { get; set; }
    }
}
