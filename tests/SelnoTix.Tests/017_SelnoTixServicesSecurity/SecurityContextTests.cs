/*
 * Checks that the SelnoTixSecurityContext factories (User, Internal, Partner) push a new
 * OperationContext whose outgoing headers carry a credentials header, and that disposing the
 * returned scope brings back whichever context was current before. The channels are created on a
 * basic HTTP binding and are never opened here, so each test looks only at headers and context
 * state. The last test serializes SelnoTixCredentials directly to check the element order and
 * namespace, and that an unset Account is left out.
 */
using System;
using System.IO;
using System.Runtime.Serialization;
using System.ServiceModel;
using System.ServiceModel.Description;
using SelnoTix.Services.Security;
using Xunit;

namespace SelnoTix.Tests.ServicesSecurity
{
    public class SecurityContextTests
    {
        /// <summary>
        /// Creating a channel from a ChannelFactory does not open it, so these tests make no
        /// connection to the endpoint; the factories just get an IClientChannel to build the
        /// context on.
        /// </summary>
        static IClientChannel Channel() =>
            (IClientChannel)new ChannelFactory<IMetadataExchange>(new BasicHttpBinding(), "http://localhost:9/mex").CreateChannel();

        /// <summary>
        /// Runs a factory with fixed crew credentials and returns the SelnoTixCredentials header
        /// that the factory put on the current context, asserting that the header is marked
        /// MustUnderstand. The header is read inside the using block because disposing the scope
        /// replaces OperationContext.Current.
        /// </summary>
        static SelnoTixCredentials ExternalHeader(Func<IClientChannel, string, string, string, SelnoTixSecurityContext> factory)
        {
            using (factory(Channel(), "crew1", "secret", "PPS-A"))
            {
                var headers = OperationContext.Current.OutgoingMessageHeaders;
                // FindHeader returns -1 when no header with that name and namespace exists, and
                // the indexer on the next line then fails the test.
                int i = headers.FindHeader("SelnoTixCredentials", NS.SECURITY);
                Assert.True(headers[i].MustUnderstand);
                return headers.GetHeader<SelnoTixCredentials>(i);
            }
        }

        [Fact]
        public void UserCallCarriesUserCredentialsHeader()
        {
            // User is passed as a method group, matching the factory signature ExternalHeader
            // expects: channel, username, password, account.
            var c = ExternalHeader(SelnoTixSecurityContext.User);
            Assert.Equal(CredentialType.User, c.Type);
            Assert.Equal("crew1", c.Username);
            Assert.Equal("secret", c.Password);
            Assert.Equal("PPS-A", c.Account);
        }

        [Fact]
        public void InternalCallCarriesApplicationKeyAndRelayInfo()
        {
            // The relay user is passed and the last argument is null, and PartnerUsername comes
            // back null in the relay info.
            using (SelnoTixSecurityContext.Internal(Channel(), "app-key", "PPS-A", "crew1", null))
            {
                var headers = OperationContext.Current.OutgoingMessageHeaders;
                int i = headers.FindHeader("SelnoTixApplicationCredentials", NS.SECURITY);
                SelnoTixApplicationCredentials c = headers.GetHeader<SelnoTixApplicationCredentials>(i);
                Assert.Equal("app-key", c.ApplicationKey);
                Assert.Equal("crew1", c.RelayInfo.Username);
                Assert.Null(c.RelayInfo.PartnerUsername);
            }
        }

        [Fact]
        public void InternalCallWithoutKeyIsRefusedBeforeAnyScope()
        {
            // An empty application key throws ArgumentException before any context is pushed, so
            // OperationContext.Current is still null afterwards.
            Assert.Throws<ArgumentException>(() => SelnoTixSecurityContext.Internal(Channel(), "", null, null, null));
            Assert.Null(OperationContext.Current);
        }

        [Fact]
        public void DisposeRestoresThePreviousContext()
        {
            // The scopes nest like a stack: the inner Partner scope restores the outer User
            // context, and disposing the outer one by hand brings back null.
            Assert.Null(OperationContext.Current);
            var outer = SelnoTixSecurityContext.User(Channel(), "a", "b", null);
            var outerContext = OperationContext.Current;
            using (SelnoTixSecurityContext.Partner(Channel(), "c", "d", null))
                Assert.NotSame(outerContext, OperationContext.Current);
            Assert.Same(outerContext, OperationContext.Current);
            outer.Dispose();
            Assert.Null(OperationContext.Current);
        }

        [Fact]
        public void CredentialsSerializeInContractOrderAndOmitMissingAccount()
        {
            var ms = new MemoryStream();
            // Account is left unset, so the serialized XML must not mention it at all, and Type
            // must come before Username, which must come before Password.
            new DataContractSerializer(typeof(SelnoTixCredentials)).WriteObject(ms, new SelnoTixCredentials { Type = CredentialType.Partner, Username = "u", Password = "p" });
            var xml = System.Text.Encoding.UTF8.GetString(ms.ToArray());
            Assert.Contains("xmlns=\"http://www.contracts.example/security\"", xml);
            Assert.True(xml.IndexOf("<Type>Partner</Type>") < xml.IndexOf("<Username>u</Username>"));
            Assert.True(xml.IndexOf("<Username>") < xml.IndexOf("<Password>"));
            Assert.DoesNotContain("Account", xml);
        }
    }
}
