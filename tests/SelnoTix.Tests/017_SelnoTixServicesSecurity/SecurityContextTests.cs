using System;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using SelnoTix.Services.Security;
using Xunit;

namespace SelnoTix.Tests.ServicesSecurity
{
    // The test project has no System.ServiceModel reference, so WCF is reached through reflection/dynamic;
    // the channel is a real client channel of a WCF contract that ships with the framework.
    public class SecurityContextTests
    {
        static readonly Assembly Wcf = Assembly.Load("System.ServiceModel, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089");

        static object Channel()
        {
            dynamic factory = Activator.CreateInstance(
                Wcf.GetType("System.ServiceModel.ChannelFactory`1").MakeGenericType(Wcf.GetType("System.ServiceModel.Description.IMetadataExchange")),
                Activator.CreateInstance(Wcf.GetType("System.ServiceModel.BasicHttpBinding")), "http://localhost:9/mex");
            return factory.CreateChannel();
        }

        static IDisposable Open(string factory, params object[] args) =>
            (IDisposable)typeof(SelnoTixSecurityContext).GetMethod(factory).Invoke(null, args);

        static dynamic Current => Wcf.GetType("System.ServiceModel.OperationContext").GetProperty("Current").GetValue(null);

        static SelnoTixCredentials ExternalHeader(string factory)
        {
            using (Open(factory, Channel(), "crew1", "secret", "PPS-A"))
            {
                var headers = Current.OutgoingMessageHeaders;
                int i = headers.FindHeader("SelnoTixCredentials", NS.SECURITY);
                Assert.True(headers[i].MustUnderstand);
                return headers.GetHeader<SelnoTixCredentials>(i);
            }
        }

        [Fact]
        public void UserCallCarriesUserCredentialsHeader()
        {
            var c = ExternalHeader("User");
            Assert.Equal(CredentialType.User, c.Type);
            Assert.Equal("crew1", c.Username);
            Assert.Equal("secret", c.Password);
            Assert.Equal("PPS-A", c.Account);
        }

        [Fact]
        public void PartnerCallCarriesPartnerType()
        {
            Assert.Equal(CredentialType.Partner, ExternalHeader("Partner").Type);
        }

        [Fact]
        public void InternalCallCarriesApplicationKeyAndRelayInfo()
        {
            using (Open("Internal", Channel(), "app-key", "PPS-A", "crew1", null))
            {
                var headers = Current.OutgoingMessageHeaders;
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
            var e = Assert.Throws<TargetInvocationException>(() => Open("Internal", Channel(), "", null, null, null));
            Assert.IsType<ArgumentException>(e.InnerException);
            Assert.Null(Current);
        }

        [Fact]
        public void DisposeRestoresThePreviousContext()
        {
            Assert.Null(Current);
            var outer = Open("User", Channel(), "a", "b", null);
            var outerContext = Current;
            using (Open("Partner", Channel(), "c", "d", null))
                Assert.NotSame(outerContext, Current);
            Assert.Same(outerContext, Current);
            outer.Dispose();
            Assert.Null(Current);
        }

        [Fact]
        public void CredentialsSerializeInContractOrderAndOmitMissingAccount()
        {
            var ms = new MemoryStream();
            new DataContractSerializer(typeof(SelnoTixCredentials)).WriteObject(ms, new SelnoTixCredentials { Type = CredentialType.Partner, Username = "u", Password = "p" });
            var xml = System.Text.Encoding.UTF8.GetString(ms.ToArray());
            Assert.Contains("xmlns=\"http://www.contracts.example/security\"", xml);
            Assert.True(xml.IndexOf("<Type>Partner</Type>") < xml.IndexOf("<Username>u</Username>"));
            Assert.True(xml.IndexOf("<Username>") < xml.IndexOf("<Password>"));
            Assert.DoesNotContain("Account", xml);
        }
    }
}
