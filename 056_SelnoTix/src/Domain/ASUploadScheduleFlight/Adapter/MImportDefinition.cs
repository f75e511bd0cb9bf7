/*
 * Keeps an import definition as a dynamic ExpandoObject, loaded from the given file name during
 * construction, and checks whether a dynamic definition has a member with a given name.
 */
using SelnoTix.Domain.ASUploadScheduleFlight.Entity;
using System;
using System.Collections.Generic;
using System.Dynamic;

namespace SelnoTix.Domain.ASUploadScheduleFlight.Adapter
{
    public partial class MImportDefinition
    {
        private readonly EUploadSettings Settings;
        /// <summary>
        /// Starts as an empty ExpandoObject, and Definitions returns this same instance rather than
        /// a copy.
        /// </summary>
        private dynamic root = new ExpandoObject();

        public MImportDefinition(string fileName, EUploadSettings settings)
        {
            // Settings is assigned before GetImportDefinition runs, so that call can already use
            // it.
            Settings = settings;
            GetImportDefinition(fileName);
        }

        public dynamic Definitions
        {
            get
            {
                return root;
            }
        }

        public bool PropertyExist(dynamic definition, string propertyName)
        {
            // The cast works on ExpandoObject values, and any object that is not an
            // IDictionary<string, object> throws InvalidCastException. Keys are compared ordinally
            // and case-sensitively, so "Name" does not match "name".
            foreach (var property in (IDictionary<string, object>)definition)
            {
                if (property.Key.Equals(propertyName))
                {
                    return true;
                }
            }

            return false;
        }
    }
}
