/*
 * Builds filter delegates that compare one named property of a record with a search string, and
 * runs those delegates over a list of records. SearchPredicateBuilder finds the property among
 * those marked Searchable and hands off by its exact type (string, bool or DateTime) to a typed
 * builder, which picks the comparison from SearchComparer. Each returned delegate looks the
 * property up again by reflection on every call, and the bool and date delegates also parse the
 * search value on every call, so bad input only shows up once records are tested. SearchEngine
 * applies a delegate to the whole list or steps through matches in Id order, remembering the last
 * match between calls, and it rewrites text in Editable string properties. SearchFieldHelper holds
 * the reflection lookups for both attributes.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using SelnoTix.Utilities.GenericSearchEngine.Interfaces;
using SelnoTix.Utilities.GenericSearchEngine.Attributes;
using System.Reflection;

namespace SelnoTix.Utilities.GenericSearchEngine
{
    /// <summary>
    /// String search predicate builder
    /// </summary>
    /// <typeparam name="T">The element type</typeparam>
    public class StringSearchPredicateBuilder<T> where T : ISearchable
    {
        /// <summary>
        /// Gets the search predicate for the requested comparer.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        /// <param name="value">The value.</param>
        /// <param name="comparer">The comparer.</param>
        /// <param name="isSearchCaseInsensitive">if set to <c>true</c> make the search case insensitive.</param>
        /// <exception cref="System.InvalidOperationException"></exception>
        public static Func<T, bool> GetSearchPredicate(string propertyName, string value, SearchComparer comparer, bool isSearchCaseInsensitive = true)
        {
            // Only the six text comparers are handled here, and SmallerThan and GreaterThan fall
            // to the throw. EqualTo and ContainsMatch share the values of Equals and Contains, so
            // they take the same branches.
            switch (comparer)
            {
                case SearchComparer.Equals:
                    return StringEquals(propertyName, value, isSearchCaseInsensitive);
                case SearchComparer.NotEquals:
                    return StringNotEquals(propertyName, value, isSearchCaseInsensitive);
                case SearchComparer.StartsWith:
                    return StringStartsWith(propertyName, value, isSearchCaseInsensitive);
                case SearchComparer.EndsWith:
                    return StringEndsWith(propertyName, value, isSearchCaseInsensitive);
                case SearchComparer.Contains:
                    return StringContains(propertyName, value, isSearchCaseInsensitive);
                case SearchComparer.DoesNotContain:
                    return StringDoesNotContain(propertyName, value, isSearchCaseInsensitive);
                default:
                    throw new InvalidOperationException("String search predicate does not handle the requested search comparer: " + comparer);
            }
        }

        /// <summary>
        /// Gets the string search predicate with searched string equal to the search string.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        /// <param name="value">The value.</param>
        private static Func<T, bool> StringEquals(string propertyName, string value, bool isSearchCaseInsensitive)
        {
            // The returned closure runs the reflection lookup each time it is applied to a record.
            // A name with no Searchable property of that name gives false for every record.
            return obj =>
            {
#region ExtendedProperties
                var properties = SearchFieldHelper.GetSearchableProperties<T>(propertyName);
                if (properties.Any() == false) {
                    return false;
                }

                // Case-sensitive string == is an ordinal comparison, so a null field matches a
                // null search value here.
                if (isSearchCaseInsensitive == false) {
                    return properties
                        .Any(p => (string)p.GetValue(obj) == value);
                }

                // Both sides are lower-cased with the invariant culture, so "ABC" and "abc" match;
                // a null field does not match, and a null search value throws here.
                return properties
                    .Any(p => ((string)p.GetValue(obj))?.ToLowerInvariant() == value.ToLowerInvariant());
#endregion
            };
        }

        /// <summary>
        /// An unknown or unmarked property name yields false here too, so NotEquals matches nothing
        /// rather than everything.
        /// </summary>
        private static Func<T, bool> StringNotEquals(string propertyName, string value, bool isSearchCaseInsensitive)
        {
            return obj =>
            {
                #region ExtendedProperties
                var properties = SearchFieldHelper.GetSearchableProperties<T>(propertyName);
                if (properties.Any() == false) {
                    return false;
                }

                // In the case-sensitive mode a null field compared with a non-null search value
                // counts as different, so the record matches.
                if (isSearchCaseInsensitive == false) {
                    return properties
                        .Any(p => (string)p.GetValue(obj) != value);
                }

                // The same lower-casing as in StringEquals is used, so a null field differs and a
                // null search value throws.
                return properties
                    .Any(p => ((string)p.GetValue(obj))?.ToLowerInvariant() != value.ToLowerInvariant());
                #endregion
            };
        }

        /// <summary>
        /// Gets the string search predicate with searched string contains the search string.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        /// <param name="value">The value.</param>
        private static Func<T, bool> StringContains(string propertyName, string value, bool isSearchCaseInsensitive)
        {
            // A null field value throws when Contains is called on it in the case-sensitive mode;
            // in the case-insensitive mode it does not match.
            return obj =>
            {
            #region ExtendedProperties
                var properties = SearchFieldHelper.GetSearchableProperties<T>(propertyName);
                if (properties.Any() == false)
                {
                    return false;
                }

                if (isSearchCaseInsensitive == false)
                {
                    // An empty search value is contained in every non-null field, so all such
                    // records match.
                    return properties
                        .Any(p => ((string)p.GetValue(obj)).Contains(value));
                }

                // The == true turns the null from ?. into false. Example: field "Rotterdam" and
                // value "DAM" become "rotterdam" and "dam", so Contains is true.
                return properties
                    .Any(p => ((string)p.GetValue(obj))?.ToLowerInvariant().Contains(value.ToLowerInvariant()) == true);
            #endregion
            };
        }

        /// <summary>
        /// Gets the string search predicate with searched string not containing the search string.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        /// <param name="value">The value.</param>
        private static Func<T, bool> StringDoesNotContain(string propertyName, string value, bool isSearchCaseInsensitive)
        {
            // This is the negation of StringContains. The case-sensitive branch throws on a null
            // field because Contains is called on it.
            return obj =>
            {
            #region ExtendedProperties
                var properties = SearchFieldHelper.GetSearchableProperties<T>(propertyName);
                if (properties.Any() == false)
                {
                    return false;
                }

                if (isSearchCaseInsensitive == false)
                {
                    return properties
                        .Any(p => ((string)p.GetValue(obj)).Contains(value) == false);
                }

                // Because the test is != true, a null field counts as not containing the value, so
                // that record matches.
                return properties
                    .Any(p => ((string)p.GetValue(obj))?.ToLowerInvariant().Contains(value.ToLowerInvariant()) != true);
            #endregion
            };
        }




        /// <summary>
        /// In both modes a null search value throws once a record with a matching property is
        /// tested.
        /// </summary>
        private static Func<T, bool> StringStartsWith(string propertyName, string value, bool isSearchCaseInsensitive)
        {
            return obj =>
            {
            #region ExtendedProperties
                var properties = SearchFieldHelper.GetSearchableProperties<T>(propertyName);
                if (properties.Any() == false)
                {
                    return false;
                }

                if (isSearchCaseInsensitive == false)
                {
                    // The one-argument StartsWith compares with the current culture, and a null
                    // field throws here.
                    return properties
                        .Any(p => ((string)p.GetValue(obj)).StartsWith(value));
                }

                // Example: "Amsterdam" with value "AMS" lowers to "amsterdam" and "ams", so the
                // result is true. With an empty value, every non-null field matches.
                return properties
                    .Any(p => ((string)p.GetValue(obj))?.ToLowerInvariant().StartsWith(value.ToLowerInvariant()) == true);
            #endregion
            };
        }

        private static Func<T, bool> StringEndsWith(string propertyName, string value, bool isSearchCaseInsensitive)
        {
            return obj =>
            {
            #region ExtendedProperties
                var properties = SearchFieldHelper.GetSearchableProperties<T>(propertyName);
                if (properties.Any() == false)
                {
                    return false;
                }

                if (isSearchCaseInsensitive == false)
                {
                    // As with StartsWith, this uses a current-culture comparison and throws on a
                    // null field.
                    return properties
                        .Any(p => ((string)p.GetValue(obj)).EndsWith(value));
                }

                // Example: "Haarlem" with value "LEM" becomes "haarlem" ending with "lem", which
                // is true. A null field gives false.
                return properties
                    .Any(p => ((string)p.GetValue(obj))?.ToLowerInvariant().EndsWith(value.ToLowerInvariant()) == true);
            #endregion
            };
        }
    }

    public class BoolSearchPredicateBuilder<T> where T : ISearchable
    {

        /// <summary>
        /// Only Equals and NotEquals apply to booleans, and any other comparer throws when the
        /// predicate is built.
        /// </summary>
        public static Func<T, bool> GetSearchPredicate(string propertyName, string value, SearchComparer comparer)
        {
            switch (comparer)
            {
                case SearchComparer.Equals:
                    return BoolEquals(propertyName, value);
                case SearchComparer.NotEquals:
                    return BoolNotEquals(propertyName, value);
                default:
                    throw new InvalidOperationException("Bool search predicate does not handle the requested search comparer: " + comparer);
            }
        }

        private static Func<T, bool> BoolEquals(string propertyName, string value)
        {
            return obj =>
            {
#region ExtendedProperties
                var properties = SearchFieldHelper.GetSearchableProperties<T>(propertyName);
                if (properties.Any() == false)
                {
                    return false;
                }

                // The value is parsed inside the closure, so it is parsed again for each record. A
                // value bool.TryParse rejects, such as "yes", throws while records are being
                // filtered, not when the predicate is created. When the property is missing, false
                // is returned before any parsing.
                bool boolValue = false;
                if (bool.TryParse(value, out boolValue) == false)
                {
                    throw new InvalidOperationException("The search value: " + value +  " could not be parsed to a bool");
                }
                // The unboxing cast needs the property value to be a boxed bool.
                return properties.Any(p => (bool)p.GetValue(obj) == boolValue);
#endregion
            };

        }

        private static Func<T, bool> BoolNotEquals(string propertyName, string value)
        {
            return obj =>
            {
#region ExtendedProperties
                var properties = SearchFieldHelper.GetSearchableProperties<T>(propertyName);
                if (properties.Any() == false)
                {
                    return false;
                }

                bool boolValue = false;
                if (bool.TryParse(value, out boolValue) == false)
                {
                    throw new InvalidOperationException("The search value: " + value + " could not be parsed to a bool");
                }
                // For one property this is plain inequality. With the value "false", only records
                // whose field is true match.
                return properties.Any(p => (bool)p.GetValue(obj) != boolValue);
#endregion
            };

        }



    }

    public class DateSearchPredicateBuilder<T> where T : ISearchable
    {

        /// <summary>
        /// Dates support equality and the two strict orderings, and Contains, StartsWith and
        /// EndsWith throw here.
        /// </summary>
        public static Func<T, bool> GetSearchPredicate(string propertyName, string value, SearchComparer comparer)
        {
            switch (comparer)
            {
                case SearchComparer.Equals:
                    return DateEquals(propertyName, value);
                case SearchComparer.NotEquals:
                    return DateNotEquals(propertyName, value);
                case SearchComparer.SmallerThan:
                    return DateSmallerThan(propertyName, value);
                case SearchComparer.GreaterThan:
                    return DateGreaterThan(propertyName, value);
                default:
                    throw new InvalidOperationException("Date search predicate does not handle the requested search comparer: " + comparer);
            }
        }

        private static Func<T, bool> DateEquals(string propertyName, string value)
        {
            return obj =>
            {
#region ExtendedProperties
                var properties = SearchFieldHelper.GetSearchableProperties<T>(propertyName);
                if (properties.Any() == false)
                {
                    return false;
                }

                // DateTime.TryParse reads the value with the current culture's formats, so the
                // same text can parse differently on machines with different settings.
                var dateValue = DateTime.MinValue;
                if (DateTime.TryParse(value, out dateValue) == false)
                {
                    throw new InvalidOperationException("The search value: " + value + " could not be parsed to a date");
                }
                // DateTime equality compares ticks and ignores Kind. A date-only string parses to
                // midnight, so Equals matches only fields at exactly that instant.
                return properties.Any(p => (DateTime)p.GetValue(obj) == dateValue);
#endregion
            };

        }

        private static Func<T, bool> DateNotEquals(string propertyName, string value)
        {
            return obj =>
            {
#region ExtendedProperties
                var properties = SearchFieldHelper.GetSearchableProperties<T>(propertyName);
                if (properties.Any() == false)
                {
                    return false;
                }

                var dateValue = DateTime.MinValue;
                if (DateTime.TryParse(value, out dateValue) == false)
                {
                    throw new InvalidOperationException("The search value: " + value + " could not be parsed to a date");
                }
                return properties.Any(p => (DateTime)p.GetValue(obj) != dateValue);
#endregion
            };

        }

        private static Func<T, bool> DateSmallerThan(string propertyName, string value)
        {
            return obj =>
            {
#region ExtendedProperties
                var properties = SearchFieldHelper.GetSearchableProperties<T>(propertyName);
                if (properties.Any() == false)
                {
                    return false;
                }

                var dateValue = DateTime.MinValue;
                if (DateTime.TryParse(value, out dateValue) == false)
                {
                    throw new InvalidOperationException("The search value: " + value + " could not be parsed to a date");
                }
                // The comparison is strict, so a field equal to the parsed value does not match.
                return properties.Any(p => (DateTime)p.GetValue(obj) < dateValue);
#endregion
            };

        }

        private static Func<T, bool> DateGreaterThan(string propertyName, string value)
        {
            return obj =>
            {
#region ExtendedProperties
                var properties = SearchFieldHelper.GetSearchableProperties<T>(propertyName);
                if (properties.Any() == false)
                {
                    return false;
                }

                var dateValue = DateTime.MinValue;
                if (DateTime.TryParse(value, out dateValue) == false)
                {
                    throw new InvalidOperationException("The search value: " + value + " could not be parsed to a date");
                }
                // This is also strict: a field equal to the parsed value does not count as
                // greater.
                return properties.Any(p => (DateTime)p.GetValue(obj) > dateValue);
#endregion
            };

        }



    }

    /// <summary>
    /// Search predicate builder
    /// </summary>
    /// <typeparam name="T">The element type</typeparam>
    public class SearchPredicateBuilder<T> where T : ISearchable  
    {
        /// <summary>
        /// This is the entry point that turns a property name, search text and comparer into a
        /// delegate for SearchEngine.FindAll or FindNext.
        /// </summary>
        public static Func<T, bool> GetSearchPredicate(
            string propertyName,
            string value,
            SearchComparer comparer,
            bool isSearchCaseInsensitive = true)
        {
            var propertyInfo = SearchFieldHelper.GetSearchField<T>(propertyName);
            // A null result means no public property of that name carries Searchable. The caller
            // must check for it before passing the predicate on.
            if (propertyInfo == null) return null;
            try
            {
                var propType = propertyInfo.PropertyType;
                // Types are matched exactly, so nullable bool or nullable DateTime properties,
                // like any other type, reach the throw.
                if (propType == typeof(string))
                    return StringSearchPredicateBuilder<T>.GetSearchPredicate(propertyName, value, comparer, isSearchCaseInsensitive);
                if (propType == typeof(bool))
                    return BoolSearchPredicateBuilder<T>.GetSearchPredicate(propertyName, value, comparer);
                if (propType == typeof(DateTime))
                    return DateSearchPredicateBuilder<T>.GetSearchPredicate(propertyName, value, comparer);

                throw new InvalidOperationException("The property type: " + propType + " is not supported");


            }
            catch (Exception ex)
            {
                // Only exceptions raised while choosing a builder are caught here, such as an
                // unsupported type or comparer. They are written to the console and rethrown with
                // their stack intact. Failures inside the returned delegate happen later, outside
                // this block.
                Console.WriteLine(ex);
                throw;
            }
        }
    }

    /// <summary>
    /// Search engine
    /// </summary>
    public class SearchEngine<T> where T : ISearchable
    {
        #region Properties

        /// <summary>
        /// This holds the Id of the last record FindNext returned, or 0 after a miss, a match on Id
        /// 0, or Reset.
        /// </summary>
        public int CurrentId { get; private set; }

        /// <summary>
        /// This separates "the last call matched" from "no match yet", which CurrentId alone cannot
        /// show when a record has Id 0.
        /// </summary>
        private bool hasCurrent;

        /// <summary>
        /// Gets the search list.
        /// </summary>
        /// <value>
        /// The search list.
        /// </value>
        private IEnumerable<T> SearchList { get; }

        #endregion

        #region Constructors

        /// <summary>
        /// The sequence is kept as given and enumerated again on every search, so later changes to
        /// it are seen. A null list is accepted and treated as empty.
        /// </summary>
        public SearchEngine(IEnumerable<T> searchList)
        {
            SearchList = searchList;
        }

        #endregion

        public IEnumerable<T> FindAll(Func<T, bool> searchPredicate)
        {
            // Where is lazy, so the predicate and any exception it throws, such as a failed date
            // parse, run only when the caller enumerates the result.
            return SearchList?.Where(searchPredicate) ?? new List<T>();
        }

        public T FindNext(Func<T, bool> searchPredicate)
        {
            if (SearchList == null)
            {
                return default(T);
            }

            // After a match the search starts just past it: with CurrentId 5 it starts at 6; with
            // no previous match it starts at 0 so a record with Id 0 can still be found.
            var startId = hasCurrent ? CurrentId + 1 : CurrentId;

            // Example: Ids 1, 3 and 7 where 3 and 7 match. The first call starts at 0 and returns
            // 3. The next starts at 4 and returns 7. The next starts at 8, finds nothing and
            // resets. The call after that returns 3 again. Records that share the current match's
            // Id are skipped once it is found.
            var u = SearchList
                .OrderBy(i => i.Id)
                .Where(i => i.Id >= startId).FirstOrDefault(searchPredicate);

            // No match resets to 0, so the next call wraps to the start; a match on a record with
            // Id 0 also leaves CurrentId at 0.
            CurrentId = u?.Id ?? 0;
            hasCurrent = u != null;
            return u;
        }

        /// <summary>
        /// Every occurrence of findWhat in the named Editable property of obj is replaced,
        /// case-sensitively. A property without Editable is left alone, and the cast makes a
        /// non-string property throw.
        /// </summary>
        public void Replace(T obj, string propertyName, string findWhat, string replaceWith)
        {
            var propertyInfos = SearchFieldHelper.GetEditableProperties<T>(propertyName).Where(p => p.Name == propertyName);
            foreach (var info in propertyInfos)
            {
                var s = (string)info.GetValue(obj);
                // A null field, a null findWhat or an empty findWhat throws here. A null
                // replaceWith removes the occurrences.
                s = s.Replace(findWhat, replaceWith);
                info.SetValue(obj, s);
            }
        }

        /// <summary>
        /// After this the next FindNext starts again at Id 0.
        /// </summary>
        public void Reset()
        {
            CurrentId = 0;
            hasCurrent = false;
        }

    }

    /// <summary>
    /// These are reflection lookups over the public properties of T that decide which properties
    /// the attributes expose. Names are matched with case-sensitive equality.
    /// </summary>
    public class SearchFieldHelper
    {
        /// <summary>
        /// The dictionary is used as a set of names.
        /// </summary>
        public static List<string> GetSearchFieldNames<T>() where T : ISearchable
        {
            var fieldDictionary = new Dictionary<string, string>();
            var props = typeof(T).GetProperties();
            foreach (PropertyInfo prop in props)
            {
                var attrs = prop.GetCustomAttributes(true);
                foreach (var attr in attrs)
                {
                    // A property may carry Searchable more than once, since AllowMultiple is set.
                    // The ContainsKey check keeps Add from throwing on the second one.
                    if (attr is Searchable && fieldDictionary.ContainsKey(prop.Name) == false)
                    {
                        fieldDictionary.Add(prop.Name, prop.Name);
                    }
                }



            }

            return fieldDictionary.Keys.ToList();
        }

        /// <summary>
        /// This returns the first public property with exactly this name that has a Searchable
        /// attribute, or null if there is none.
        /// </summary>
        public static PropertyInfo GetSearchField<T>(string searchFieldName) where T : ISearchable
        {
            var props = typeof(T).GetProperties().Where(p => p.Name == searchFieldName);
            foreach (PropertyInfo prop in props)
            {
                var attrs = prop.GetCustomAttributes(true);
                foreach (var attr in attrs)
                {
                    if (attr is Searchable)
                    {
                        return prop;
                    }
                }
            }

            return null;
        }

        public static IEnumerable<PropertyInfo> GetSearchableProperties<T>(string propertyName)
        {
            return GetSearchableProperties<T>().Where(p => p.Name == propertyName);
        }
                
        /// <summary>
        /// Unlike the methods above, this has no ISearchable constraint. It returns the marked
        /// properties in the order GetProperties reports them.
        /// </summary>
        public static IEnumerable<PropertyInfo> GetSearchableProperties<T>()
        {
            var props = new List<PropertyInfo>();
            var objProperties = typeof(T).GetProperties();

            foreach (var prop in objProperties)
            {
                // If reflection reports several properties with one name, only the first is
                // considered.
                if (props.Any(p => p.Name == prop.Name)) continue;
                var attrs = prop.GetCustomAttributes(true).OfType<Searchable>();
                if (attrs.Any())
                {
                    props.Add(prop);
                }
            }
            return props;
        }
        public static IEnumerable<PropertyInfo> GetEditableProperties<T>(string propertyName)
        {
            return GetEditableProperties<T>().Where(p => p.Name == propertyName);
        }

        /// <summary>
        /// This mirrors GetSearchableProperties but looks for Editable, which is what limits the
        /// properties Replace may write.
        /// </summary>
        public static IEnumerable<PropertyInfo> GetEditableProperties<T>()
        {
            var props = new List<PropertyInfo>();
            var objProperties = typeof(T).GetProperties();

            foreach (var prop in objProperties)
            {
                if (props.Any(p => p.Name == prop.Name)) continue;
                var attrs = prop.GetCustomAttributes(true).OfType<Editable>();
                if (attrs.Any())
                {
                    props.Add(prop);
                }
            }
            return props;
        }
    }
}
