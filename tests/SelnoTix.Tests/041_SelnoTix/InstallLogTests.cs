using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Runtime.Serialization;
using System.ServiceModel;
using System.ServiceModel.Description;
using SelnoTix.Domain.InstallLogItems.Entity;
using SelnoTix.Domain.InstallLogItems.Mediator;
using SelnoTix.Interfaces;
using Xunit;

namespace SelnoTix.Tests.InstallLog
{
    public class InstallLogTests
    {
        // The install-logger host is not in the repo: this test opens one on this machine that
        // implements the part's own service contract.
        public class RecordingLoggerService : IASInstallLoggerService
        {
            public static readonly List<IEInstallLogItem> Received = new List<IEInstallLogItem>();
            public void LogInstall(IEInstallLogItem logItem) { lock (Received) Received.Add(logItem); }
        }

        static EInstallLogItem Item(string version) => new EInstallLogItem
        {
            PPSVersion = version, WorkstationName = "WS01", InstallType = "Full", WindowsLoginName = "pilot",
            ActivityType = "Install", ICAOCodes = new[] { "EDDF", "LOWW" }, OS = "Windows", OSVersion = "10.0", OSServicePack = ""
        };

        static int FreePort()
        {
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port;
        }

        // Mono's WCF drops operation known types on synchronous calls, so an EInstallLogItem
        // cannot be written as the contract's IEInstallLogItem here (it works on .NET). The
        // transport is therefore checked with a null record, and the record's wire form
        // separately with the known types the contract declares.
        [Fact]
        public void ClientManagerDeliversTheCallToTheLoggerService()
        {
            var address = $"http://127.0.0.1:{FreePort()}/InstallLogger";
            var host = new ServiceHost(typeof(RecordingLoggerService));
            host.AddServiceEndpoint(typeof(IASInstallLoggerService), new BasicHttpBinding(), address);
            host.Open();
            try
            {
                var manager = MInstallLogManager.Instance(AdapterLocation.Client, address);
                manager.WriteLog(null);
                // the first call fixes the adapter: a later server request still goes to the service
                Assert.Same(manager, MInstallLogManager.Instance(AdapterLocation.Server, "Data Source=none"));
                manager.WriteLog(null);
            }
            finally
            {
                host.Close();
            }
            Assert.Equal(2, RecordingLoggerService.Received.Count);
        }

        [Fact]
        public void ContractCarriesTheRecordAsItsKnownType()
        {
            var operation = ContractDescription.GetContract(typeof(IASInstallLoggerServiceChannel)).Operations[0];
            Assert.Equal("LogInstall", operation.Name);

            var serializer = new DataContractSerializer(typeof(IEInstallLogItem), operation.KnownTypes);
            var stream = new MemoryStream();
            serializer.WriteObject(stream, Item("8.1"));
            stream.Position = 0;
            var received = Assert.IsType<EInstallLogItem>(serializer.ReadObject(stream));
            Assert.Equal("8.1", received.PPSVersion);
            Assert.Equal(new[] { "EDDF", "LOWW" }, received.ICAOCodes);
            Assert.Equal("pilot", received.WindowsLoginName);
        }

        [Fact]
        public void ClientReportsAnUnreachableService()
        {
            var client = new MInstallLogAdapterClient($"http://127.0.0.1:{FreePort()}/InstallLogger");
            Assert.Throws<EndpointNotFoundException>(() => client.LogInstall(null));
        }

        [Fact]
        public void ServerAdapterPassesDatabaseFailuresToTheCaller()
        {
            var server = new MInstallLogAdapterServer($"Data Source=127.0.0.1,{FreePort()};Initial Catalog=installlog;Connect Timeout=2");
            Assert.Throws<SqlException>(() => server.LogInstall(Item("8.1")));
        }
    }
}
