/*
 * Keeps one prediction manager per user and, through it, one provider adapter chosen from that
 * user's configuration. Instance creates the shared dictionary lazily, then looks up or builds the
 * user's manager under a second lock. Construction reads the RAIM settings and picks the DWI or
 * Volpe adapter by the configured provider. GetRaimPrediction and IsEnabled forward to the adapter
 * and fall back to null and false when none exists.
 */
using System;
using System.Collections.Generic;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using ASRaimPrediction.Entity;
using ConfigurationUtilities;

namespace ASRaimPrediction.Mediator
{
    public class MRaimPredictionManager
    {
        private static readonly object m_LookupInstance_LockObject = new object();
        private static readonly object m_CreateInstance_LockObject = new object();

        /// <summary>
        /// Keyed by IUser equality. Entries are never removed or replaced, so a manager cached
        /// while settings were unreadable keeps a null adapter for as long as the process runs.
        /// </summary>
        private static Dictionary<IUser, MRaimPredictionManager> m_Instances;
        private MRaimPredictionAdapter? m_Adapter = null;

        public IUser User { get; }

        private MRaimPredictionManager(IUser user)
        {
            User = user;
            CreateAdapter(user);
        }

        /// <summary>
        /// Reads and converts configuration anew on every access; any exception is logged as a
        /// warning and turned into null.
        /// </summary>
        internal IRaimPredictionSettings? RaimPredictionSettings
        {
            get
            {
                try
                {
                    var conf = ConfigurationHelper.GetConfiguration(User);
                    return RaimPredictionConverter.ConvertRaimSettings(conf.RaimPrediction);
                }
                catch(Exception ex)
                {
                    Logger.Warning(ex.Message);
                    return null;
                }
            }
        }

        private static ASLog Logger => ASLogManager.Instance.GetLogger(typeof(ASSubject));

        public static MRaimPredictionManager Instance(IUser user)
        {
            lock (m_CreateInstance_LockObject)
            {
                if (m_Instances == null) 
                {
                    m_Instances = new Dictionary<IUser, MRaimPredictionManager>();
                }
            }

            lock (m_LookupInstance_LockObject)
            {
                if (m_Instances.ContainsKey(user))
                {
                    return m_Instances[user];
                }

                var instance = new MRaimPredictionManager(user);
                // A second attempt to create the adapter, made when the constructor's attempt left
                // it null, before the manager is cached.
                if (instance.m_Adapter == null)
                {
                    instance.CreateAdapter(user);
                }
                m_Instances.Add(user, instance);
                return instance;
            }          
        }

        /// <summary>
        /// Null without an adapter. m_Adapter is null when settings could not be read or the
        /// provider is unrecognised.
        /// </summary>
        public ERaimPredictionResult? GetRaimPrediction(ERaimPredictionRequest request)
        {
            return m_Adapter?.GetRaimPrediction(request);
        }

        public bool IsEnabled(string? ppsName)
        {
            if (m_Adapter == null)
            {
                return false;
            }

            return m_Adapter.IsEnabled(ppsName);
        }

        /// <summary>
        /// Leaves m_Adapter untouched when settings are unavailable, and sets it to null for any
        /// provider other than the two handled.
        /// </summary>
        private void CreateAdapter(IUser user)
        {
            if (RaimPredictionSettings == null)
            {
                return;
            }

            switch (RaimPredictionSettings.PredictionProvider)
            {
                case RaimPredictionProvider.DWInternational:
                    m_Adapter = new MRaimPredictionAdapterDWI(user, RaimPredictionSettings);
                    break;
                case RaimPredictionProvider.Volpe:
                    m_Adapter = new MRaimPredictionAdapterVolpe(user, RaimPredictionSettings);
                    break;
                default:
                    m_Adapter = null;
                    break;
            }
        }
    }
}
