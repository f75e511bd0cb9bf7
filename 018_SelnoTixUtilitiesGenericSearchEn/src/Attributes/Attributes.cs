/*
 * Defines two marker attributes that carry no data. The search helpers look for Searchable and
 * Editable by reflection to choose which properties a search may read or a replace may write.
 */
using System;
using System.Linq;

namespace SelnoTix.Utilities.GenericSearchEngine.Attributes
{
    [AttributeUsage(AttributeTargets.All, Inherited = false, AllowMultiple = true)]
    public sealed class Searchable : Attribute
    {
        public Searchable()
        {

        }
    }

    [AttributeUsage(AttributeTargets.All, Inherited = false, AllowMultiple = true)]
    public sealed class Editable : Attribute
    {
        public Editable()
        {

        }
    }

}
