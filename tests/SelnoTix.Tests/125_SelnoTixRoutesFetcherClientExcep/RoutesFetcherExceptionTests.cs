/*
 * Checks that a RoutesFetcherException keeps the message and the inner exception it was built
 * with.
 */
using System;
using SelnoTix.RoutesFetcher.Client.Exceptions;
using Xunit;

namespace SelnoTix.Tests.RoutesFetcherClientExceptions
{
    public class RoutesFetcherExceptionTests
    {
        // A routes-fetcher failure keeps the underlying error for its callers.
        [Fact]
        public void FailureKeepsTheUnderlyingError()
        {
            var cause = new TimeoutException("no answer");
            // Wrapping the lambda in new Action makes the call take the void-delegate overload of
            // Assert.Throws.
            var error = Assert.Throws<RoutesFetcherException>(new Action(() => { throw new RoutesFetcherException("Routes could not be fetched", cause); }));
            Assert.Equal("Routes could not be fetched", error.Message);
            Assert.Same(cause, error.InnerException);
        }
    }
}
