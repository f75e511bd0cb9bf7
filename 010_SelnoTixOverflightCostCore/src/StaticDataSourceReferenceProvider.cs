using System;
using System.Collections.Generic;

namespace SelnoTix.OverflightCost.Core
{
    /// <summary>
    /// Provides a fixed set of data source references.
    /// </summary>
    public class StaticDataSourceReferenceProvider : IDataSourceReferenceProvider
    {
        /// <summary>
        /// The dictionary is stored as passed, so later changes made by the caller show through.
        /// </summary>
        private readonly IReadOnlyDictionary<string, Guid> dataSourceReferences;

        /// <summary>
        /// Provider without any data source references.
        /// </summary>
        public static readonly StaticDataSourceReferenceProvider Empty =
            new StaticDataSourceReferenceProvider(new Dictionary<string, Guid>(0));

        /// <summary>
        /// No null check is made here, so a null dictionary is handed back unchanged by
        /// GetDataSourceReferences.
        /// </summary>
        public StaticDataSourceReferenceProvider(IReadOnlyDictionary<string, Guid> dataSourceReferences)
        {
            this.dataSourceReferences = dataSourceReferences;
        }

        /// <inheritdoc />
        public IReadOnlyDictionary<string, Guid> GetDataSourceReferences() => dataSourceReferences;

        /// <summary>
        /// Start building a new provider.
        /// </summary>
        /// <returns></returns>
        public static Builder Build() => new Builder();

        /// <summary>
        /// Builder collecting data source references.
        /// </summary>
        public class Builder
        {
            /// <summary>
            /// Create passes this same dictionary instance, so WithReference calls made after
            /// Create also change the created provider.
            /// </summary>
            private readonly Dictionary<string, Guid> references = new Dictionary<string, Guid>();

            /// <summary>
            /// Add a named data source reference.
            /// </summary>
            /// <param name="name"></param>
            /// <param name="key"></param>
            /// <returns>Self reference</returns>
            public Builder WithReference(string name, Guid key)
            {
                // Dictionary.Add throws ArgumentException on a duplicate name and
                // ArgumentNullException on a null name.
                references.Add(name, key);
                return this;
            }

            /// <summary>
            /// Create the provider from the collected references.
            /// </summary>
            /// <returns></returns>
            public StaticDataSourceReferenceProvider Create() => new StaticDataSourceReferenceProvider(references);
        }
    }
}
