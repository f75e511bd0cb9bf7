/*
 * Holds every parameter of a migration under a unique name and expands text that mentions them.
 * The constructor first registers each call argument as a static "#Argument<n>" parameter; later
 * parameters are added directly or by constructing a parameter type from XML.
 * ConvertVariablesToValues resolves parameters lazily through FParameter.GetValue, which may call
 * back into this class to expand the parameter's own text, and CheckReferences walks those values
 * to refuse cycles.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Xml;

using System.Text.RegularExpressions;

namespace SelnoTix.Setup.MigrationTool
{
    /// <summary>
    /// Contains all the paramters for the current migration
    /// </summary>
    public class FParameters
    {
        private Dictionary<string, FParameter> m_parameters;
        private FMigrationHandler m_handler;

        public FParameters(FMigrationHandler handler)
        {
            m_handler = handler;
            m_parameters = new Dictionary<string, FParameter>();
            // Argument x is stored as "#Argument" + x, e.g. the third argument as "#Argument2",
            // the name FCallParameter looks up.
            for (int x = 0; x < handler.Arguments.Args.Length; x++)
            {
                FStaticParameter param = new FStaticParameter(FCallParameter.GetReservedName(x), handler.Arguments.Args[x]);
                Add(param);
            }
        }

        public void Add(string name, string value)
        {
            FStaticParameter param = new FStaticParameter(name, value);
            Add(param);
        }

        public void Add(FParameter parameter)
        {
            // The whole name must match: one '@' or '#' followed by one or more characters that
            // are neither '@', '#' nor whitespace. "@Dir" passes; "@", "Dir" and "@My Dir" are
            // refused. '#' is accepted so the reserved argument names pass.
            Regex allowedName = new Regex(@"[@\#][^@\#\s][^@\#\s]*");
            if (allowedName.Match(parameter.Name).Groups.Count != 1 || allowedName.Match(parameter.Name).Groups[0].Length != parameter.Name.Length)
            {
                throw new Exception(String.Format("Parametername '{0}' is invalid. It must start with an '@', have a length of more than 1 character, and contain no blanks or special characters after @.", parameter.Name));
            }
            foreach (KeyValuePair<string, FParameter> param in m_parameters)
            {
                if (parameter.Name.Equals(param.Key))
                {
                    throw new Exception(String.Format("Parametername '{0}' is used twice and is therefore not unique.", param.Key));
                }
                // No name may be a prefix of another because expansion uses plain substring
                // replacement: with "@Dir" and "@DirOld" both present, replacing "@Dir" would turn
                // "@DirOld" into the value of "@Dir" followed by "Old".
                if (parameter.Name.StartsWith(param.Key) || param.Key.StartsWith(parameter.Name))
                {
                    throw new Exception(String.Format("Parametername '{0}' and parametername '{1}' conflicts, as the leading part of the one is equal to the leading part of the other.", parameter.Name, param.Key));
                }
            }
            try
            {
                m_parameters.Add(parameter.Name, parameter);
            }
            catch (Exception ex)
            {
                throw new Exception(String.Format("Error while adding parameter '{0}' to parameterlist: {1}.", parameter.Name, ex.Message), ex);
            }
        }

        public void Add(Type parameterType, XmlNode xml)
        {
            try
            {
                // The type needs a public constructor taking (FMigrationHandler, XmlNode); an
                // exception thrown inside that constructor is unwrapped so the caller sees the
                // original error.
                FParameter param = (FParameter)Activator.CreateInstance(parameterType, new object[] { m_handler, xml });
                Add(param);
            }
            catch (TargetInvocationException tie)
            {
                throw tie.InnerException;
            }
        }

        /// <summary>
        /// Replaces one parameter name per pass and starts again, so values that contain further
        /// names are expanded too. A value that refers back to its own name, directly or through
        /// other values, is refused before it is replaced.
        /// </summary>
        public string ConvertVariablesToValues(string value)
        {
            if (value == null)
            {
                return null;
            }
            string curValue = value;
            bool replacedOne = true;
            int iMoreParameters;
            do
            {
                replacedOne = false;
                foreach (KeyValuePair<string, FParameter> p in m_parameters)
                {
                    if (curValue.Contains(p.Key))
                    {
                        if (p.Value.GetValue(this) == null)
                        {
                            throw new Exception(String.Format("Parameter {0} has no value", p.Key));
                        }
                        // Runs before the replacement, so a value that refers to itself is
                        // reported by name.
                        CheckReferences(p.Key, new List<string>());
                        curValue = curValue.Replace(p.Key, p.Value.GetValue(this));
                        replacedOne = true;
                        break;
                    }
                }
            }
            while (replacedOne);
            // Example: with only @A = "x" registered, "@A/@B" becomes "x/@B" and throws with
            // position 2.
            iMoreParameters = curValue.IndexOf('@');
            if (iMoreParameters > -1)
            {
                throw new Exception(String.Format("Parameter value '{0}' for action contains variablename starting at position {1}, that could not be converted to an actual value", curValue, iMoreParameters));
            }
            // Environment variables in %NAME% form are expanded only after all parameter names are
            // gone, so a parameter value may contain them.
            curValue = System.Environment.ExpandEnvironmentVariables(curValue);
            return curValue;
        }

        private void CheckReferences(string name, List<string> chain)
        {
            chain.Add(name);
            string value = m_parameters[name].GetValue(this);
            if (value != null)
            {
                foreach (KeyValuePair<string, FParameter> p in m_parameters)
                {
                    if (value.Contains(p.Key))
                    {
                        if (chain.Contains(p.Key))
                        {
                            throw new Exception(String.Format("Parameter {0} refers to itself through its value", p.Key));
                        }
                        CheckReferences(p.Key, chain);
                    }
                }
            }
            chain.RemoveAt(chain.Count - 1);
        }

        /// <summary>
        /// Unknown names give an empty string, so an FCallParameter whose index is past the
        /// supplied arguments resolves to an empty value.
        /// </summary>
        internal string GetValue(string name)
        {
            FParameter param;
            if (m_parameters.TryGetValue(name, out param))
            {
                return param.GetValue(this);
            }
            return ""; //just allow empty arg# parameters
        }
        /// <summary>
        /// Names that are not registered are ignored without error.
        /// </summary>
        internal void SetValue(string name, string value)
        {
            FParameter param;
            if (m_parameters.TryGetValue(name, out param))
            {
                param.SetValue(value);
            }
        }

    }
}
