using System;
using System.Linq;
using System.Collections.Generic;
using System.Linq.Expressions;
using System.Reflection;
using SelnoTix.Foundation.PelroVo.Exceptions;
using System.Globalization;

namespace SelnoTix.Foundation.PelroVo
{

    /// <summary>
    /// This class is used to control how CSV & DataReader Data is converted into domain objects, it it our where the user of the data can
    /// control how the Data is converted and map back to domain objects.  For a given CSV or DataReader Data, one CSVMapper or DataReaderMapper instance is constructed,
    /// control parameters are set, and the instance is passed along to the mapping objects
    /// </summary>
    /// <typeparam name="T">Should be the Type of the object that you want to create for the given mapper, e.g. Properties Entity</typeparam>
    public class CsvMapper<T> where T : class, new()
    {
        /// <summary>
        /// This Class maps a CSV column Index Position (Key) with a Target Type T Property mapped through a lambda expression
        /// Optionally you can map it using the set methods, however the Delegate/lambda expression->DataPositionIndex model is currently
        /// used in the library
        /// </summary>
        public class CSVColumnInfo
        {
            /// <summary>
            /// Set by SetMapping; a column created only through SetHeaderName leaves this null, so
            /// the getter, setter and header lookups below throw on it.
            /// </summary>
            public PropertyInfo PropertyDelegate { get; set; }
            public string Header { get; set; }  // The corresponding header from the CSV with this Column 
            /// <summary>
            /// Null means the raw string is assigned directly, so string properties never get one.
            /// </summary>
            public IMStringConverter Converter { get; set; }   // If the Property is not a string, we need to convert it to it, and from it
        }
        /// <summary>
        /// Defaults to true in the constructor.
        /// </summary>
        public bool AllowOverwriteWithNullValues { get; set; }
        /// <summary>
        /// Normally ordered delegates Dictionary used by the mapper, the Key is the position, and for the value it is a MappedColumnInfo class
        /// holding the property delegate and the originating CSV Headername
        ///</summary>
        protected Dictionary<int, CSVColumnInfo> delegates;
        /// <summary>
        /// Scans all delegate keys and returns the highest value
        /// </summary>
        /// <returns>int</returns>
        public int getMaxDefinedIndex()
        {
            // Returns 0 when nothing is mapped, the same as when only column 0 is mapped.
            var largestKey =
     delegates.Keys.OrderByDescending(i => i)
   .FirstOrDefault();
            return largestKey;
        }
        public CsvMapper()
        {
            delegates = new Dictionary<int, CSVColumnInfo>();
            AllowOverwriteWithNullValues = true;
        }
        public string getHeader(int index)
        {
            if (delegates.ContainsKey(index))
            {
                return delegates[index].Header;
            }
            return null;
        }

        public void SetHeaderName(int index, string headerName)
        {
            checkColumnKeyExistsAndCreateIfNot(index);
            delegates[index].Header = headerName;
        }
        public void setConverter(int column, IMStringConverter converter)
        {
            if (!delegates.ContainsKey(column)) throw new PelroVoException(string.Format("No mapping for column: {0}", column));
            // Throws if the mapped property has no public setter, because GetSetMethod here
            // ignores non-public ones.
            var type = delegates[column].PropertyDelegate.GetSetMethod().GetParameters().First().ParameterType;
            delegates[column].Converter = converter;
        }
        /// <summary>
        /// This hands off of the creation of the Mapping delegate to the CSV utility.  It is up to the client constructing the mapper to accuratly map the delegate to the csv encoding index.
        /// This delegate/Lambda expression will be used to construct a set method (i.e. getter and setter) to map the information to the domain object during the reading and writing events.
        /// </summary>
        /// <typeparam name="E"></typeparam>
        /// <param name="column">CSV Column Index</param>
        /// <param name="propertyExpresssion">A Lamda expression to describe how the information will be mapped</param>
        public void SetMapping<E>(int column, Expression<Func<T, E>> propertyExpresssion, string header = null)
        {
            // Can't have two methods mapped to the same index
            if (delegates.ContainsKey(column))   // Can't have two methods mapped to the same index
            {
                // Rejects remapping even a column made earlier by SetHeaderName, since that call
                // already adds the key.
                throw new ArgumentException();
            }

            if (propertyExpresssion == null)
                throw new ArgumentNullException("propertyExpression");

            MemberExpression body = null;

            // A value-type property such as int shows up boxed as Convert(member) when E is
            // object, so the operand holds the member access.
            if (propertyExpresssion.Body.NodeType == ExpressionType.Convert)
                body = ((UnaryExpression)propertyExpresssion.Body).Operand as MemberExpression;
            else
                body = propertyExpresssion.Body as MemberExpression;

            if (body == null)
                throw new ArgumentException("The expression is not a member access expression.", "propertyExpression");

            PropertyInfo propInfo = body.Member as PropertyInfo;

            if (propInfo == null)
                throw new ArgumentException("The member access expression does not access a property.", "propertyExpression");

            // Allows properties declared on a base type of T.
            if (!propInfo.DeclaringType.IsAssignableFrom(typeof(T)))
                throw new ArgumentException("The referenced property belongs to a different type.", "propertyExpression");

            // Non-public accessors are accepted here, but GetSetterMethod and GetGetterMethod look
            // up public ones only.
            var getMethod = propInfo.GetGetMethod(true);
            if (getMethod == null)
                throw new ArgumentException("The referenced property does not have a get method.", "propertyExpression");
            if (getMethod.IsStatic)
                throw new ArgumentException("The referenced property is a static property.", "propertyExpression");

            var setMethod = propInfo.GetSetMethod(true);
            if (setMethod == null)
                throw new ArgumentException("The referenced property does not have a set method.", "propertyExpression");
            if (setMethod.IsStatic)
                throw new ArgumentException("The referenced property is a static property.", "propertyExpression");

            // The entry is created only after every check passes, so a rejected expression leaves
            // no partial column.
            checkColumnKeyExistsAndCreateIfNot(column);
            if (propInfo.PropertyType != typeof(string))
                if (propInfo.PropertyType == typeof(int))
                {
                    IMStringConverter converter = new MGenericConverter<int>(
                    str =>
                    {
                        // Blank cells become 0, so an empty field and a literal "0" read the same.
                        if (string.IsNullOrWhiteSpace(str))
                            return 0;
                        var result = 0;
                        // Uses the current culture, unlike the double converter below.
                        if (int.TryParse(str, out result))
                            return result;
                        throw new ASCSVParsingException(str);

                    },
                    i => i.ToString()
                    );
                    delegates[column].Converter = converter;
                }
            if (propInfo.PropertyType != typeof(string))
                if (propInfo.PropertyType == typeof(double))
                {
                    IMStringConverter converter = new MGenericConverter<double>(
                    str =>
                    {
                        if (string.IsNullOrWhiteSpace(str))
                            return 0.0;
                        var result = 0.0d;
                        // Invariant culture means "1.5" always parses and "1,5" never does as one
                        // and a half, whatever the machine locale; the write-back ToString uses
                        // the invariant culture too.
                        if (double.TryParse(str, NumberStyles.Float, CultureInfo.InvariantCulture, out result))
                            return result;
                        throw new ASCSVParsingException(str);


                    },
                    i => i.ToString(CultureInfo.InvariantCulture)
                    );
                    delegates[column].Converter = converter;
                }
            // Any converter set before for this column stays unless the property is int or double.
            delegates[column].PropertyDelegate = propInfo;
            delegates[column].Header = header;
        }

        public void Clean()
        {
            delegates.Clear();
        }
        private void checkColumnKeyExistsAndCreateIfNot(int column)
        {
            if (!delegates.ContainsKey(column))
            {
                delegates.Add(column, new CSVColumnInfo());
            }
        }

        public int[] GetMappedIndexes()
        {
            var keys = delegates.Keys.ToArray();
            Array.Sort(keys);
            return keys;
        }
        /// <summary>
        /// Throws KeyNotFoundException for an unmapped index, and a NullReferenceException if the
        /// property has no public setter.
        /// </summary>
        public MethodInfo GetSetterMethod(int index)
        {
            if (delegates.ContainsKey(index))
                return delegates[index].PropertyDelegate.GetSetMethod();
            else
                throw new KeyNotFoundException();
        }
    
        public MethodInfo GetGetterMethod(int index)
        {
            if (delegates.ContainsKey(index))
                return delegates[index].PropertyDelegate.GetGetMethod();
            else
                throw new KeyNotFoundException();
        }
        /// <summary>
        /// Indexes the dictionary directly, so an unmapped index throws KeyNotFoundException.
        /// </summary>
        public bool shouldUseConverter(int index)
        {
            return delegates[index].Converter != null;
        }
        public IMStringConverter GetConverter(int index)
        {
            return delegates[index].Converter;
        }
        /// <summary>
        /// Reads keys 0 to Count-1, so mappings must be contiguous from 0; mapping columns 0 and 2
        /// throws on key 1. Returns property names, not the Header values.
        /// </summary>
        public string[] GetHeaders()
        {
            var returnArr = new List<string>();
            for (int i = 0; i < delegates.Count; i++)
                returnArr.Add(delegates[i].PropertyDelegate.Name);
            return returnArr.ToArray();
        }

        internal PropertyInfo GetProropertyInfo(int index)
        {
            return delegates[index].PropertyDelegate;
        }


    }
}
