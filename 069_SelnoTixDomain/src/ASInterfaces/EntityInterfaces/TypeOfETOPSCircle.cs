namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// The Structual spelling is part of the contract.
    /// </summary>
    public enum TypeOfETOPSCircle
    {
        Custom,
        Structual0,
        Structual1,
        Structual2
    }
}
