/*
 * Covers the data sets used in package creation. The XML serializer wraps a typed set as a draft
 * XmlDataSet and unwraps it with its references. The serializer's service registration is checked,
 * and an approval service is driven against an in-memory store. That store counts its writes, so
 * the test can show that approving an already approved set changes nothing.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using Microsoft.Extensions.DependencyInjection;
using SelnoTix.OverflightCost.PackageCreation.DataSet.Core;
using SelnoTix.OverflightCost.XmlSchema.FirSchema;
using Xunit;

namespace SelnoTix.Tests.OverflightCost
{
    public class DataSetSerializerTests
    {
        [Fact]
        public void DataSetsTravelAsXmlDraftsAndBack()
        {
            var serializer = new DefaultXmlDataSetSerializer();
            var firs = OfcTestData.Firs();
            var reference = Guid.NewGuid();
            // Serialize takes the set's own Key and starts the set as Draft, and the references
            // given here come back from Deserialize.
            var xml = serializer.Serialize(DataSetTypes.FIRMapping, firs, new[] { reference });
            Assert.Equal(DataSetApprovalStates.Draft, xml.ApprovalState);
            Assert.Equal(firs.Key, xml.Key);
            // Data holds the XML text, whose root element for a FIR mapping is firMapping.
            Assert.Contains("<firMapping", xml.Data);

            var typed = serializer.Deserialize<FIRMappingSet>(xml);
            Assert.Equal("LFOO", typed.Data.Entries[2].Code);
            // IsOceanic and the order of entries both survive the round trip.
            Assert.True(typed.Data.Entries[2].IsOceanic);
            Assert.Equal(new[] { reference }, typed.References);
        }

        [Fact]
        public void SerializerIsRegisteredAsOneSingleton()
        {
            var services = new ServiceCollection();
            // A null argument is accepted here, and resolving twice yields the same instance.
            services.AddDataSetSerializer(null);
            var provider = services.BuildServiceProvider();
            var serializer = provider.GetRequiredService<IXmlDataSetSerializer>();
            Assert.IsType<DefaultXmlDataSetSerializer>(serializer);
            Assert.Same(serializer, provider.GetRequiredService<IXmlDataSetSerializer>());
        }

        /// <summary>The storage a package-creation host hands in.</summary>
        class Storage : IXmlDataSetRepository
        {
            /// <summary>
            /// Keyed by data set key; GetDataSet returns null for an unknown key, which the
            /// approval test's error case depends on.
            /// </summary>
            public readonly Dictionary<Guid, XmlDataSet> Sets = new Dictionary<Guid, XmlDataSet>();
            public int Writes;
            public Task<XmlDataSet> GetDataSet(Guid key, bool includeData = true) =>
                Task.FromResult(Sets.TryGetValue(key, out var s) ? s : null);
            /// <summary>
            /// These two methods throw, so the approval test only passes if approval uses
            /// GetDataSet and SetDataSetApprovalState alone.
            /// </summary>
            public Task<XmlDataSet> GetLatestApprovedDataSet(string type, bool includeData = false) => throw new NotSupportedException();
            public Task SaveDataSet(XmlDataSet dataSet) => throw new NotSupportedException();
            public Task SetDataSetApprovalState(Guid id, DataSetApprovalStates state)
            {
                // The stored set is replaced by a copy carrying the new state, not changed in
                // place. An unknown id throws KeyNotFoundException from the dictionary indexer.
                var s = Sets[id];
                Writes++;
                Sets[id] = new XmlDataSet(s.Key, s.CreatedAt, s.CreatedBy, s.Data, s.Type, s.References, state, s.IsDataLoaded);
                return Task.CompletedTask;
            }
        }

        /// <summary>
        /// The subclass exists only to construct the base class's approval logic over the test
        /// storage.
        /// </summary>
        class ApprovalService : DataSetApprovalServiceBase
        {
            public ApprovalService(IXmlDataSetRepository repository) : base(repository) { }
        }

        [Fact]
        public async Task ApprovingADraftSetsItApprovedOnce()
        {
            var storage = new Storage();
            // Null references are accepted when serializing.
            var xml = new DefaultXmlDataSetSerializer().Serialize(DataSetTypes.FIRMapping, OfcTestData.Firs(), null);
            storage.Sets.Add(xml.Key, xml);
            var service = new ApprovalService(storage);

            await service.ApproveDataSet(xml.Key);
            // The second call finds the set already Approved and does not write again, which
            // Writes == 1 confirms. An unknown key raises ApplicationException.
            await service.ApproveDataSet(xml.Key);
            Assert.Equal(DataSetApprovalStates.Approved, storage.Sets[xml.Key].ApprovalState);
            Assert.Equal(1, storage.Writes);
            await Assert.ThrowsAsync<ApplicationException>(() => service.ApproveDataSet(Guid.NewGuid()));
        }
    }
}
