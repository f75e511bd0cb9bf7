/*
 * Wraps a configuration scope name as a value, offering three fixed scopes that Json.NET can
 * serialize and rebuild from Value.
 */
using Newtonsoft.Json;
namespace SelnoTix.Configuration.Contracts {

    public class ConfigurationSpecificity 
    {
        /// <summary>
        /// Each access builds a new instance, and Equals is not overridden, so compare Value rather
        /// than references.
        /// </summary>
        public static ConfigurationSpecificity User { get => new ConfigurationSpecificity("User"); }
        public static ConfigurationSpecificity Customer { get => new ConfigurationSpecificity("Customer"); }
        public static ConfigurationSpecificity Global { get => new ConfigurationSpecificity("Global"); }

        /// <summary>
        /// Lets Json.NET call the private constructor, filling Value from the serialized value; any
        /// string is accepted.
        /// </summary>
        [JsonConstructor]
        private ConfigurationSpecificity(string value)
        {
            Value=value;
        }

        public override string ToString()
        {
            return Value;
        }

        public string Value { get; }

    }
}
