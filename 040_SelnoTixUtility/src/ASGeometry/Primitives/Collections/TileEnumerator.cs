using System;
using System.Collections;
using System.Collections.Generic;
using SelnoTix.Utility.ASGeometry.Shapes;

namespace SelnoTix.Utility.ASGeometry.Primitives.Collections
{
    /// <summary>
    /// Enumerates all positions of a tile collection.
    /// </summary>
    /// <typeparam name="T"></typeparam>
    [Serializable()]
    public class TileEnumerator<T> : IEnumerator<T>
        where T : ASPosition // Here we can use any type (Polygon, Point or Polyline)
    {
        /// <summary>
        /// The enumerator only reads this collection; it never adds to it or removes from it.
        /// </summary>
        private readonly TileCollection<T> m_Tiles = null;
        /// <summary>
        /// This enumerator walks the outer level, the Tile&lt;T&gt; entries of the collection keyed
        /// by tile index.
        /// </summary>
        private IEnumerator<KeyValuePair<long, Tile<T>>> m_TileEnumerator =
            null; //inner tile enumerator
        /// <summary>
        /// This enumerator walks the CoordinateTile&lt;T&gt; entries inside the current tile, keyed
        /// by index.
        /// </summary>
        private IEnumerator<KeyValuePair<long, CoordinateTile<T>>>
            m_CoordinateTileEnumerator = null; // coordinate Tile enumerator
        /// <summary>
        /// This enumerator walks the positions of the current coordinate tile; Current reads from
        /// it.
        /// </summary>
        private IEnumerator<T> m_CoordinateEnumerator = null; // Coordinate enumerator

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="collection">TileCollection<T>: TileCollection</param>
        public TileEnumerator(TileCollection<T> collection)
        {
            m_Tiles = collection;
            // After a reset all three enumerators are null, so the next MoveNext starts over
            // through First().
            Reset();
        }

        /// <summary>
        /// Disposed isn't needed in this case
        /// </summary>
        void IDisposable.Dispose()
        {
        }

        /// <summary>
        /// Resets all enumerators to null
        /// </summary>
        public void Reset()
        {
            // Setting this to null makes the next MoveNext call First() again, so Reset restarts
            // the walk instead of moving the inner enumerators.
            m_TileEnumerator = null;
            m_CoordinateTileEnumerator = null;
            m_CoordinateEnumerator = null;
        }

        /// <summary>
        /// Sets enumerator on next item.
        /// </summary>
        /// <returns>True if next item is available else if idx is out of bounds false</returns>
        public bool MoveNext()
        {
            // Leerer Kartensaetze?
            if (m_Tiles == null || m_Tiles.Count == 0)
            {
                return false; //No tiles available
            }

            // Start der Iteration
            if (m_CoordinateEnumerator == null)
            {
                // A null coordinate enumerator means the walk has not started yet (or was reset),
                // so the first position is found from the first tile.
                return
                    First(); //arbeite die Kachel durch und gehe zur naechsten Kachel
            }

            // Next im Polygonzug?
            if (m_CoordinateEnumerator.MoveNext())
            {
                // Inside one coordinate tile, positions are returned in that tile's own order.
                return
                    true; //true, wenn im CoordinateEnumerator ein naechstes Element verfuegbar ist
            }

            //Sonst weiter suchen
            if (findValidCoordinateTile())
            {
                // If the current coordinate tile is used up, the walk moves on to the next
                // coordinate tile in the same tile before leaving that tile.
                return
                    true; //true, wenn ein naechster valider CoordinateEnumerator gefunden wurde
            }

            //Weiter in der Tile Boundary suchen
            if (findValidTile())
            {
                // Only when every coordinate tile of the current tile is used up does the walk
                // move on to the next outer tile.
                return true;
            }

            return false;
        }

        /// <summary>
        /// Returns the current item.
        /// Throws an exception, if no current item available.
        /// </summary>
        public T Current => m_CoordinateEnumerator.Current;

        /// <summary>
        /// Returns the current item as object
        /// </summary>
        object IEnumerator.Current => Current;

        /// <summary>
        /// Sets the enumerator of the coordinate tile to the next;
        /// returns true, if a tile available.
        /// Returns false if no valid tile exist
        /// </summary>
        /// <returns>boolean</returns>
        protected bool findValidCoordinateTile()
        {
            // If the enumerator is null, there is no current tile, so there is nothing to move on
            // to.
            if (m_CoordinateTileEnumerator == null ||
                !m_CoordinateTileEnumerator.MoveNext())
            {
                return false;
            }

            // The loop ends on a null Value, which is what Current gives for a KeyValuePair once a
            // dictionary enumerator has moved past its end.
            while (m_CoordinateTileEnumerator.Current.Value != null)
            {
                if (m_CoordinateTileEnumerator.Current.Value.Count > 0)
                {
                    // The cast needs the coordinate tile's GetEnumerator to return an
                    // IEnumerator<T>; otherwise it throws InvalidCastException.
                    m_CoordinateEnumerator =
                        (IEnumerator<T>)m_CoordinateTileEnumerator.Current.Value
                            .GetEnumerator();
                    m_CoordinateEnumerator.Reset();
                    // The new enumerator is moved onto its first position here, so Current is
                    // valid as soon as true is returned.
                    return m_CoordinateEnumerator.MoveNext();
                }

                // empty coordinate tile -> next tile
                m_CoordinateTileEnumerator.MoveNext();
            }

            return false;
        }

        /// <summary>
        /// Sets the enumerator of the tile to the next;
        /// returns true, if a tile available.
        /// Returns false if no valid tile exist.
        /// </summary>
        /// <returns>bool</returns>
        protected bool findValidTile()
        {
            // A single MoveNext both moves off the starting position after First's Reset and steps
            // past the tile that was just finished.
            if (m_TileEnumerator == null || !m_TileEnumerator.MoveNext())
            {
                return false;
            }

            // A null Value means the dictionary enumerator has passed the last tile.
            while (
                m_TileEnumerator.Current.Value !=
                null) //repeat until Tileenumerator.current.value = null (last tile)
            {
                //selects tile and sets coordinatenenumerator on first item of the coordinate enumerator from the current tile
                if (m_TileEnumerator.Current.Value.Count > 0)
                {
                    // Empty tiles are skipped without creating an enumerator for them.
                    m_CoordinateTileEnumerator =
                        m_TileEnumerator.Current.Value
                            .GetEnumerator();
                    m_CoordinateTileEnumerator.Reset();
                    // A tile that holds only empty coordinate tiles makes this return false, and
                    // the loop moves on to the next tile.
                    if (findValidCoordinateTile()) //true if not null
                    {
                        return
                            true; //true, wenn ein naechster valider CoordinateTileEnumerator gefunden wurde
                    }
                }

                //if the tile is empty
                m_TileEnumerator.MoveNext();
            }

            return false;
        }

        /// <summary>
        /// Resets the iteration and selects the first item of the tile structure
        /// </summary>
        /// <returns>True if first item is available else if idx is out of bounds false</returns>
        public bool First()
        {
            // A null collection leaves the enumerator fields unchanged, while an empty one clears
            // them as well.
            if (m_Tiles == null)
            {
                return false;
            }
            else if (m_Tiles.Count == 0)
            {
                m_TileEnumerator = null;
                m_CoordinateTileEnumerator = null;
                m_CoordinateEnumerator = null;
                return false;
            }

            //Get Enumerator
            //Tile Enumerator is the enumerator of the underlying Dictionary<long, Tile<T>>
            m_TileEnumerator = ((Dictionary<long, Tile<T>>)m_Tiles).GetEnumerator();
            // Reset puts the dictionary enumerator before its first entry, so findValidTile's
            // first MoveNext lands on the first tile.
            m_TileEnumerator.Reset(); // select first tile
            return findValidTile();
        }
    }
}
