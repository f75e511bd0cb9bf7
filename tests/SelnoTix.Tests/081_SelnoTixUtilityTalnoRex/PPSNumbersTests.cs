/*
 * Checks that PPSNumbers reads both a comma and a dot as the decimal mark in any thread culture,
 * returns the given default for text it cannot read, and reports failure in TryParsePPSDouble's
 * return value. InCulture runs one action under a chosen culture.
 */
using System.Globalization;
using System.Threading;
using SelnoTix.Utility.TalnoRex;
using Xunit;

namespace SelnoTix.Tests.TalnoRex
{
    public class PPSNumbersTests
    {
        static void InCulture(string name, System.Action act)
        {
            // The culture is restored in finally, so a failed assertion does not leave the thread
            // in the test culture.
            var old = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo(name);
            try { act(); } finally { Thread.CurrentThread.CurrentCulture = old; }
        }

        [Fact]
        public void CommaAndDotBothReadAsDecimalMarkInAnyCulture()
        {
            foreach (var culture in new[] { "de-DE", "en-US" })
                InCulture(culture, () =>
                {
                    Assert.Equal(1.5, PPSNumbers.ParsePPSDouble("1,5"));
                    Assert.Equal(1.5, PPSNumbers.ParsePPSDouble("1.5"));
                    Assert.Equal(-7, PPSNumbers.ParsePPSDouble("n/a", -7));
                });
        }

        [Fact]
        public void TryParseReportsFailure()
        {
            Assert.True(PPSNumbers.TryParsePPSDouble("2,25", out var value));
            Assert.Equal(2.25, value);
            Assert.False(PPSNumbers.TryParsePPSDouble("FL350", out value));
        }
    }
}
