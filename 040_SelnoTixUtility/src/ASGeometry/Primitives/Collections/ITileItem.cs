using SelnoTix.Utility.ASGeometry.Shapes;

namespace SelnoTix.Utility.ASGeometry.Primitives.Collections
{
    /// <summary>
    /// Marks the levels of a <see cref="TileCollection{T}"/> (<see cref="Tile{T}"/>, <see cref="CoordinateTile{T}"/>).
    /// </summary>
    public interface ITileItem<T> where T : ASPosition
    {
    }
}
