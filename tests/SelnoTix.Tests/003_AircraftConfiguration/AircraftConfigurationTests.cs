/*
 * Tests the aircraft list module. One test writes a synthetic .ac6 file with a name, tail and type
 * at fixed byte offsets, builds the view model through its data access manager and checks each
 * parsed field. Another checks that a missing aircraft folder gives an empty list and an error
 * message sent under the scope set on the banner locator. A small observer collects the error
 * controller's messages so that message can be picked out by its sender id.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using AircraftConfiguration.BannerHandling;
using AircraftConfiguration.DataAccess;
using AircraftConfiguration.ViewModels;
using CErrorController;
using CErrorController.Events;
using System.Collections.Generic;
using SelnoTix.Tests.ErrorController;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.AircraftConfiguration
{
    [Collection(Installation.Collection)]
    public class AircraftConfigurationTests
    {
        /// <summary>
        /// Writes a 2000-byte file made of two zero-filled 1000-byte blocks: the name at offset 99
        /// and the tail at offset 212 of the first block, and the type at offset 9 of the second.
        /// The list shows the text at offset 99 as Ver.
        /// </summary>
        private static void WriteAC6(string folder, string fileName, string name, string tail, string type)
        {
            var first = new byte[1000];
            var second = new byte[1000];
            Encoding.ASCII.GetBytes(name).CopyTo(first, 99);
            Encoding.ASCII.GetBytes(tail).CopyTo(first, 212);
            Encoding.ASCII.GetBytes(type).CopyTo(second, 9);
            // The file name without its extension becomes the listed AircraftName.
            File.WriteAllBytes(Path.Combine(folder, fileName + ".ac6"), first.Concat(second).ToArray());
        }

        // The module's list (and the name the shell registers the module under) holds the user's aircraft files with their directory, version, type and tail.
        [Fact]
        public void ListsTheUsersAircraft()
        {
            using (var installation = new Installation())
            {
                string assets = Path.Combine(installation.AccountPath, "Assets");
                Directory.CreateDirectory(assets);
                WriteAC6(assets, "B737", "Boeing 737-800", "OY-KAA", "B738");

                var viewModel = new AircraftConfigurationViewModel(new DataAccessManager(new DataProvider(installation.User)));
                // BuildUpViewModel fills DataItems from the Assets folder under the user's account
                // path.
                viewModel.BuildUpViewModel();

                var item = Assert.Single(viewModel.DataItems);
                Assert.Equal("B737", item.AircraftName);
                Assert.Equal(assets, item.AircraftDirectory);
                Assert.Equal("Boeing 737-800", item.Ver);
                Assert.Equal("B738", item.Type);
                Assert.Equal("OY-KAA", item.Tail);
                Assert.Same(installation.User, item.User);
                Assert.Equal("File Manager", global::AircraftConfiguration.Resources.TextResources.ModuleName);
            }
        }

        // Without the aircraft folder the list is empty and the error goes to this module's banner.
        [Fact]
        public void MissingFolderGoesToTheBanner()
        {
            new BannerHubStart();
            using (var installation = new Installation())
            {
                var scope = Guid.NewGuid();
                // A fresh Guid scope lets this test pick its own message out of any others the
                // singleton error controller holds.
                BannerLocator.BannerMessenger = new BannerMessenger(scope);
                var viewModel = new AircraftConfigurationViewModel(new DataAccessManager(new DataProvider(installation.User)));
                // With no Assets folder the load fails without throwing; the error is routed
                // through the locator's messenger, as the empty list and the later message show.
                viewModel.GetAircraftInfoData(true);
                Assert.Empty(viewModel.DataItems);

                var banner = new Banner();
                // Subscribing and at once unsubscribing is enough, because the asserts depend on
                // the controller handing its current notifications to the new subscriber during
                // Subscribe.
                CInfoErrorController.Instance.Subscribe(banner, CInfoErrorController.CriticalExceptionoccurred);
                CInfoErrorController.Instance.Unsubscribe(banner);
                ASErrorMessage message = Assert.Single(banner.Messages, m => m.SenderId == scope);
                Assert.False(string.IsNullOrEmpty(message.ErrorString));
                // Removing the notification keeps it from reaching later tests that subscribe to
                // the same singleton controller.
                CInfoErrorController.Instance.RemoveNotification(message.InfoErrorIdent);
            }
        }

        class Banner : IObserver
        {
            public readonly List<ASErrorMessage> Messages = new List<ASErrorMessage>();

            /// <summary>
            /// Update casts args to InfoErrorEventArgs; other args types throw
            /// InvalidCastException, and null args fail when Message is read.
            /// </summary>
            public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
            {
                Messages.Add(((InfoErrorEventArgs)args).Message);
                return true;
            }

            public void OnExceptionoccurred(ASException ex) { }
        }
    }
}
