/*
 * Reads the whitespace-separated values stored under one key of an ATC item 18, with a shortcut
 * for the STS key.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

// ReSharper disable once CheckNamespace
namespace SelnoTix.Domain.BorderIntersection.Extensions
{
    public static class EFlightATCItem18Extensions
    {
        public static List<string> GetSTSValues(this IEFlightATCItem18 item18)
        {
            return GetValuesForKey(item18, "STS");
        }

        public static List<string> GetValuesForKey(this IEFlightATCItem18 item18, string key)
        {
            if (item18 != null)
            {
                // Every field with the key is used, and each value is split on single spaces, so
                // fields "HOSP MEDEVAC" and "STATE" give HOSP, MEDEVAC, STATE; a double space
                // gives an empty entry.
                return item18.GetFieldListCopy().Where(x => x.KeyName == key).Select(source => source.Value).SelectMany((stsDelimited => stsDelimited.Split(' '))).ToList();
            }

            // A null item gives an empty list rather than null.
            return new List<string>();
        }
    }
}
