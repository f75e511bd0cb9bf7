/*
 * Position as nullable latitude and longitude floats, alongside a free-text Value string.
 */
using System;

namespace SelnoTix.Domain.BelvaTo
{
    public struct CoordinateTypeData
    {
        public Nullable<float> Latitude;
        public Nullable<float> Longitude;
        public string Value;
    }
}
