/*
 * Checks how the generic transaction base replays its queued operations through the storage hooks
 * that a subclass overrides. A recording subclass writes each hook's name into a list. Each test
 * then compares that list with the expected call order: init, the operations as queued, commit or
 * rollback, then final.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASMediator.Managers;
using SelnoTix.NavigationDatabase.Interfaces;
using Xunit;

namespace SelnoTix.Tests.DomainPlumbing
{
    public class GenericTransactionTests
    {
        // No part of the suite derives from MGenericTransaction yet; a storage subclass is what a
        // caller of this library hands in, so the test writes the smallest one: it records calls.
        class Item : Identifiable<string>, IEquatable<Item>
        {
            /// <summary>
            /// The key is both the identifier and the only thing Equals compares, so two items with
            /// the same key count as equal, and a null other is unequal.
            /// </summary>
            public string Key;
            public string GetIdentifier() => Key;
            public bool Equals(Item other) => other != null && other.Key == Key;
        }

        /// <summary>
        /// Insert, update and delete record their name with the operation's id. Setting FailOn to
        /// one of the recorded strings makes that hook throw instead of recording.
        /// </summary>
        class RecordingTransaction : MGenericTransaction<string, Item>
        {
            public readonly List<string> Calls = new List<string>();
            public string FailOn;
            /// <summary>
            /// The throw comes before the Add, so a failing step never appears in Calls. With
            /// FailOn null nothing matches, because every recorded string is non-null.
            /// </summary>
            void Record(string call) { if (call == FailOn) throw new InvalidOperationException(call); Calls.Add(call); }
            protected override void InitializeExecution() => Record("init");
            protected override void Insert(string id, Item data) => Record("insert " + id);
            protected override void Update(string id, Item data) => Record("update " + id);
            protected override void Delete(string id, Item data) => Record("delete " + id);
            protected override void Commit() => Record("commit");
            protected override void Rollback() => Record("rollback");
            protected override void FinalizeExecution() => Record("final");
        }

        // Queued operations run in order between init and commit.
        [Fact]
        public void ExecuteReplaysOperationsInOrderThenCommits()
        {
            using (var transaction = new RecordingTransaction())
            {
                transaction.Add(TransactionOperation.Insert, "A", new Item { Key = "A" });
                // This overload takes a ready-made operation, and the expected sequence below
                // shows it queued in the same order as the other overload.
                transaction.Add(new MGenericTransactionOperation<string, Item>(TransactionOperation.Delete, "B", new Item { Key = "B" }));
                transaction.Add(TransactionOperation.Update, "A", new Item { Key = "A" });
                transaction.Execute();
                Assert.Equal(new[] { "init", "insert A", "delete B", "update A", "commit", "final" }, transaction.Calls);
            }
        }

        // A failing operation rolls back and is rethrown; an empty queue runs no hook.
        [Fact]
        public void FailureRollsBackAndEmptyQueueDoesNothing()
        {
            using (var transaction = new RecordingTransaction { FailOn = "update A" })
            {
                // Run on an empty queue, Execute calls no hook at all, not even init or final.
                transaction.Execute();
                Assert.Empty(transaction.Calls);
                transaction.Add(TransactionOperation.Update, "A", new Item { Key = "A" });
                Assert.Throws<InvalidOperationException>(() => transaction.Execute());
                // Trace: init records, the update hook throws before recording, rollback runs
                // instead of commit, and final still runs.
                Assert.Equal(new[] { "init", "rollback", "final" }, transaction.Calls);
            }
        }
    }
}
