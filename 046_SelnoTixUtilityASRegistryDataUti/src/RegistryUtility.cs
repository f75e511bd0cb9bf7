/*
 * Writes registry values through an elevated helper process, then checks them by reading the
 * registry back. WriteRegistryDataAsAdministrator starts WriteRegistryData.exe with the runas verb
 * and waits for it to exit. It then passes the same argument string, split into an array, to
 * ValidateSetRegistryData. That method rebuilds the expected entries with BuildRegistryDataList,
 * which reads arguments in groups of four: key path, value name, value text and type name.
 */
using SelnoTix.Utility.ASStringUtility;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace SelnoTix.Utility.ASRegistryDataUtility
{
    public class RegistryUtility
    {
        /// <summary>
        /// Status is true only when every requested value reads back equal to its expected value;
        /// the helper's exit code is not consulted.
        /// </summary>
        public static RegistryDataResult WriteRegistryDataAsAdministrator(string arguments)
        {
            RegistryDataResult registryDataResult = new RegistryDataResult
            {
                Status = false,
                Message = string.Empty
            };

            ProcessStartInfo processInfo = new ProcessStartInfo
            {
                Arguments = arguments,
                UseShellExecute = true,
                WorkingDirectory = Environment.CurrentDirectory,
                FileName = "WriteRegistryData.exe",
                Verb = "runas"
            };

            try
            {
                // Blocks until the elevated process ends, so the read-back below sees its writes.
                using (Process process = Process.Start(processInfo)) process.WaitForExit();
                registryDataResult.Status = ValidateSetRegistryData(arguments.ToCommandLineArray());
                if (!registryDataResult.Status) registryDataResult.Message = "Error setting RegistryData!";
            }
            catch (Exception e)
            {
                // A cancelled elevation prompt or a missing executable throws here, and its
                // message becomes the result message.
                registryDataResult.Status = false;
                registryDataResult.Message = e.Message;
            }

            return registryDataResult;
        }

        public static List<RegistryData> BuildRegistryDataList(string[] args)
        {
            List<RegistryData> registryDataList = new List<RegistryData>();

            // An argument count not divisible by four yields an empty list, which
            // ValidateSetRegistryData then reports as valid.
            if (args.Count() % 4 == 0)
            {
                for (int i = 0; i < args.Count(); i += 4)
                {
                    // For example, "HKEY_CURRENT_USER\Software\App", "Count", "5", "System.Int32"
                    // converts "5" to the int 5, which gets kind DWord.
                    object convertedValue = ConvertData(args[i + 2], args[i + 3]);

                    // Value text that is null, or a type name that is empty, converts to null, and
                    // the entry is skipped.
                    if (convertedValue != null)
                    {
                        RegistryValueKind kind = GetRegistryValueKind(convertedValue);

                        RegistryData registryData = new RegistryData
                        {
                            KeyName = args[i],
                            Name = args[i + 1],
                            Value = convertedValue,
                            ValueType = args[i + 3],
                            Kind = kind
                        };

                        registryDataList.Add(registryData);
                    }
                }
            }

            return registryDataList;
        }

        public static bool ValidateSetRegistryData(string[] args)
        {
            bool valid = true;

            try
            {
                List<RegistryData> registryDataList = BuildRegistryDataList(args);

                foreach (RegistryData registryData in registryDataList)
                {
                    bool validTest = false;
                    // With null as the default, a missing key or value name gives null, which
                    // leaves validTest false for that entry.
                    object value = Registry.GetValue(registryData.KeyName, registryData.Name, null);

                    if (value != null)
                    {
                        // The read value is converted with the same type name, so a stored DWORD
                        // and an expected Int32 compare by value through Equals.
                        object convertedValue = ConvertData(value, registryData.ValueType);
                        if (convertedValue.Equals(registryData.Value)) validTest = true;
                    }

                    // Once one entry fails, valid stays false for the rest.
                    if (valid) valid = validTest;
                }
            }
            catch (Exception)
            {
                // Conversion errors, such as a FormatException from text that does not parse as
                // the named type, make the result false.
                valid = false;
            }

            return valid;
        }

        private static object ConvertData(object value, string type)
        {
            object convertedValue = null;

            if (value != null && !string.IsNullOrEmpty(type))
            {
                // Only these three type names convert; any other name returns the value unchanged.
                switch (type)
                {
                    case "System.Boolean":
                        convertedValue = Convert.ToBoolean(value);
                        break;
                    case "System.Int32":
                        convertedValue = Convert.ToInt32(value);
                        break;
                    case "System.Int64":
                        convertedValue = Convert.ToInt64(value);
                        break;
                    default:
                        convertedValue = value;
                        break;
                }
            }

            return convertedValue;
        }

        private static RegistryValueKind GetRegistryValueKind(object value)
        {
            RegistryValueKind kind;

            // Integers and booleans map to DWord; every other value maps to String.
            if (value is Int32 || value is Int64 || value is bool)
            {
                kind = RegistryValueKind.DWord;
            }
            else
            {
                kind = RegistryValueKind.String;
            }

            return kind;
        }
    }
}
