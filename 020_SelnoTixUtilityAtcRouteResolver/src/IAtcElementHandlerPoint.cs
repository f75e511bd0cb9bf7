/*
 * An internal marker interface that adds no members to IAtcElementHandlerCommon.
 */
namespace SelnoTix.Utility.AtcRouteResolver
{
    interface IAtcElementHandlerPoint : IAtcElementHandlerCommon
    {
    }
}
