/*
 * Tests of the ASServices command layer. A JalreVo subclass is started in-process and reached
 * through ASServiceCommunication for health checks and commands. A named-pipe client is checked
 * for its address, security mode, and the resolver that lets FCommand subclasses serialize.
 * Service names containing a space are refused up front.
 */
using System;
using System.IO;
using System.Runtime.Serialization;
using System.ServiceModel;
using System.ServiceModel.Description;
using SelnoTix.Foundation.ASServices;
using Xunit;

namespace SelnoTix.Tests.ASServices
{
    // Mono's WCF has no client channel for named pipes (IDuplexSessionChannel), so the pipe itself
    // is not crossed here: the service side is called as WCF calls it, and the client is checked
    // for the endpoint and serializer it would use.
    public class ASServicesTests
    {
        /// <summary>
        /// Adds a data member to FCommand. Round-tripping it checks that the subclass and its extra
        /// member survive serialization.
        /// </summary>
        [DataContract]
        public class ReloadCommand : FCommand
        {
            [DataMember]
            public string Table { get; set; }
        }

        private class ReloadingService : JalreVo
        {
            /// <summary>
            /// Records the last command handled, so the fact can check which instance arrived.
            /// </summary>
            public FCommand Received;
            protected override void OnStart() { }
            protected override void OnStop() { }
            public override void HandleIncommingCommand(FCommand command) { Received = command; }
        }

        [Fact]
        public void StartedServiceAnswersHealthChecksAndCommandsThroughItsPipeContract()
        {
            // A unique name per run keeps facts from colliding with another started service.
            var service = new ReloadingService { ServiceName = "Reload" + Guid.NewGuid().ToString("N") };
            service.StartService();
            try
            {
                var communication = new ASServiceCommunication();
                Assert.True(communication.IsHealthy());
                var command = new ReloadCommand { ContentType = "NavData", Table = "Airports" };
                communication.SendCommand(command);
                // Same instance: the command reaches the handler without being serialized.
                Assert.Same(command, service.Received);
            }
            finally
            {
                // Stopped in finally, so a failed assertion still shuts the service down before
                // the health check below.
                service.StopService();
            }
            Assert.False(service.IsHealthy());
        }

        [Fact]
        public void ClientReachesTheNamedServiceAndSendsCommandSubclassesWithoutKnownTypes()
        {
            var client = ASServiceCommunicationClient.CreateNamedPipeClient("NavReload");
            Assert.Equal("net.pipe://localhost/asservices/NavReload", client.Endpoint.Address.Uri.ToString());
            Assert.Equal(NetNamedPipeSecurityMode.None, ((NetNamedPipeBinding)client.Endpoint.Binding).Security.Mode);

            // The resolver comes from the SendCommand operation's serializer behavior, the one the
            // client would use on the wire.
            var resolver = client.Endpoint.Contract.Operations.Find("SendCommand").Behaviors.Find<DataContractSerializerOperationBehavior>().DataContractResolver;
            var serializer = new DataContractSerializer(typeof(FCommand), new DataContractSerializerSettings { DataContractResolver = resolver });
            var stream = new MemoryStream();
            serializer.WriteObject(stream, new ReloadCommand { ContentType = "NavData", Table = "Airports" });
            stream.Position = 0;

            // Written and read as FCommand, yet it comes back as ReloadCommand with both members
            // intact.
            var received = Assert.IsType<ReloadCommand>(serializer.ReadObject(stream));
            Assert.Equal("NavData/Airports", received.ContentType + "/" + received.Table);
        }

        [Fact]
        public void ServiceNameWithASpaceIsRefusedBeforeTheHostRuns()
        {
            // The service name is checked before any host starts; the exception message is just
            // "ServiceName".
            var refused = Assert.Throws<ArgumentException>(() => ASServiceStarter.StartService<ReloadingService>("Nav Reload", "Nav reload", "Reloads"));
            Assert.Equal("ServiceName", refused.Message);
        }
    }
}
