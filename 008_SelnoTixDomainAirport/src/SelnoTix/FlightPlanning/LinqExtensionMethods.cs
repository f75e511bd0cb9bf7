/*
 * Predicate combinators, plus a ranking of how well an airport matches search text, where a lower
 * weight is a better match and 999 means no match.
 */
using System;
using SelnoTix.NavigationDatabase.Interfaces;
using ASInterfaces.UserInterfaces;
namespace SelnoTix.FlightPlanning
{
	public static class LinqExtensionMethods
	{
		/// <summary>
		/// Both combinators short-circuit, so the right predicate runs only when the left one does
		/// not already decide the result.
		/// </summary>
		public static Func<T, bool> And<T>(this Func<T, bool> left, Func<T, bool> right)
		{
			return a => left(a) && right(a);
		}

		public static Func<T, bool> Or<T>(this Func<T, bool> left, Func<T, bool> right)
		{
			return a => left(a) || right(a);
		}

		/// <summary>
		/// Rules depend on the length of the search text, using case-sensitive StartsWith or exact
		/// equality. For "AB", an identifier prefix gives 0, otherwise a name prefix gives 1,
		/// otherwise an IATA prefix gives 2. Three characters favour an exact IATA match, four an
		/// exact identifier, and longer text matches only a name prefix. Empty text gets 999.
		/// </summary>
		public static int SearchStringMatchWeight(this IAirport airport, string searchCriteria)
		{
			int weight = 999;
            if(searchCriteria.Length == 1 || searchCriteria.Length == 2)
			{
				if (airport.Identifier.StartsWith(searchCriteria))
				{
					if(searchCriteria.Length == 1)
					{
						weight = airport.Name.StartsWith(searchCriteria) ? 0 : 1;
					}
				   else
				   {
					    weight = 0;
				   }
				}
				else if(airport.Name.StartsWith(searchCriteria))
				{
					if(searchCriteria.Length == 1)
					{
						weight = 0;
					}
                    else
                    {
						weight = 1;
                    }
                }
				else if(airport.IATA != null && airport.IATA.StartsWith(searchCriteria))
				{
					weight = 2;
                }
            }
            else if(searchCriteria.Length == 3)
			{
				if((airport.IATA != null) && airport.IATA == searchCriteria)
				{
					weight = 0;
				}
                else if (airport.Identifier.StartsWith(searchCriteria))
				{
					weight = 1;
				}
				else if (airport.Name.StartsWith(searchCriteria))
				{
					weight = 2;
				}
			}
			else if (searchCriteria.Length == 4)
			{
				if(airport.Identifier == searchCriteria)
				{
					weight = 0;
				}
				else if (airport.Name.StartsWith(searchCriteria))
				{
					weight = 1;
				}
			}
			else if(searchCriteria.Length > 4)
			{
				if (airport.Name.StartsWith(searchCriteria))
				{
					weight = 0;
				}
			}
			return weight;
		}
	}
}
