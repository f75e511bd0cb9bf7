/*
 * Attaches a credentials header to outgoing calls on a WCF client channel for as long as the
 * returned object lives. Each factory opens an OperationContextScope on the channel and then adds
 * one header. Internal builds that header from an application key; Partner and User build it from
 * a username and password through CreateExternal. Calls made on the channel inside a using block
 * carry the header. Disposing ends the scope and restores the previous context.
 */
using System;
using System.ServiceModel;
using System.ServiceModel.Channels;

namespace SelnoTix.Services.Security
{
    public class SelnoTixSecurityContext : IDisposable
    {
        private readonly OperationContextScope scope;

        private SelnoTixSecurityContext(IClientChannel channel)
        {
            // Opening the scope first makes OperationContext.Current refer to this channel, and
            // the factories depend on that when they add headers.
            scope = new OperationContextScope(channel);
        }

        public void Dispose()
        {
            scope?.Dispose();
        }

        public static SelnoTixSecurityContext Internal(IClientChannel channel,
            string applicationKey, string ppsname = null, string username = null, string partnerUsername = null)
        {
            // The check comes before the scope opens, so a missing key throws without leaving a
            // scope behind.
            if (String.IsNullOrEmpty(applicationKey))
                throw new ArgumentException("ApplicationKey must be provided");

            var sc = new SelnoTixSecurityContext(channel);

            var creds = new SelnoTixApplicationCredentials
            {
                ApplicationKey = applicationKey,
                RelayInfo = new SelnoTixApplicationCredentials.ApplicationRelayInfo
                {
                    PPSName = ppsname,
                    Username = username,
                    PartnerUsername = partnerUsername
                }
            };
            // The final argument marks the header mustUnderstand, so a service that does not
            // process it rejects the message.
            var header = MessageHeader.CreateHeader(nameof(SelnoTixApplicationCredentials), NS.SECURITY, creds, true);
            OperationContext.Current.OutgoingMessageHeaders.Add(header);
            return sc;
        }

        public static SelnoTixSecurityContext Partner(IClientChannel channel, string username, string password, string ppsname = null)
        {
            return CreateExternal(channel, CredentialType.Partner, username, password, ppsname);
        }

        public static SelnoTixSecurityContext User(IClientChannel channel, string username, string password, string ppsname = null)
        {
            return CreateExternal(channel, CredentialType.User, username, password, ppsname);
        }

        private static SelnoTixSecurityContext CreateExternal(IClientChannel channel,
            CredentialType type, string username, string password, string ppsname)
        {
            var sc = new SelnoTixSecurityContext(channel);

            var creds = new SelnoTixCredentials
            {
                Username = username,
                Password = password,
                Account = ppsname,
                Type = type
            };
            var header = MessageHeader.CreateHeader("SelnoTixCredentials", NS.SECURITY, creds, true);
            OperationContext.Current.OutgoingMessageHeaders.Add(header);

            return sc;
        }

    }
}
