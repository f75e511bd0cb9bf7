/*
 * Turns typed airport codes into a downloaded document. Setting ICAOCodes strips spaces and then
 * fetches synchronously. GetICAOCodes reduces the input to a comma list of four-letter codes,
 * resolving three-letter ones through a lazily built AirportManager. A control-panel service turns
 * the user and that list into a link, and the response body becomes DocumentSource, which raises
 * change notification.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.Airport;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.UIInfrastructure.ViewModels;
using System;
using System.IO;
using System.Net;
using System.Text;

namespace SelnoTix.AcuKwikViewer
{
    public class AcuKwikViewerViewModel : ASMainViewModelBase
    {
        private IUser m_CurrentUser;
        private Byte[] m_DocumentSource;
        private String m_ICAOCodes;
        private AirportManager m_AirportManagerInstance;
        /// <summary>
        /// Created on first access with the UTC time of that moment and then reused, so later
        /// lookups keep that first date.
        /// </summary>
        private AirportManager AirportManagerInstance
        {
            get
            {
                if (m_AirportManagerInstance == null)
                {
                    m_AirportManagerInstance = AirportManager.GetInstance(DateTime.UtcNow, m_CurrentUser);
                }

                return m_AirportManagerInstance;
            }
        }

        public AcuKwikViewerViewModel(IModule module)
            : base(module)
        {
            // Captured once here and used for both the airport lookup and the link request.
            m_CurrentUser = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CurrentUser;
        }

        public String Title
        {
            get;
            set;
        }

        public String ICAOCodes
        {
            get
            {
                return m_ICAOCodes;
            }
            set
            {
                // Assigning null is ignored, so the codes, the document and any notification stay
                // as they were.
                if (value != null)
                {
                    m_ICAOCodes = value.Replace(" ", "").Trim();
                    // The download runs before the notification, so a failed request throws out of
                    // the setter after m_ICAOCodes has already changed and before ICAOCodes
                    // notifies.
                    UpdateDocumentSource();
                    RaisePropertyChanged(() => this.ICAOCodes);
                }
            }
        }

        private void UpdateDocumentSource()
        {
            String codeToUse = GetICAOCodes(this.ICAOCodes);

            // When no code survives filtering, an empty string is passed as the code list.
            String link = WebServiceFactoryFacade.GetControlPanelService().GetAcuKwikLink(m_CurrentUser, codeToUse);

            WebRequest request = WebRequest.Create(link);

            using (WebResponse response = request.GetResponse())
            using (Stream receiveStream = response.GetResponseStream())
            {
                // If there is no stream, DocumentSource keeps its previous bytes.
                if (receiveStream != null)
                {
                    DocumentSource = GetBytes(receiveStream);
                }
            }
        }

        /// <summary>
        /// Example: "lax, EDDF,XY,KJFKA" becomes "lax,EDDF,XY,KJFKA". "lax" is replaced by its
        /// airport identifier, "EDDF" is kept as typed, and "XY" and "KJFKA" are dropped. Case is
        /// never changed.
        /// </summary>
        private String GetICAOCodes(String icaoCodes)
        {
            if (String.IsNullOrEmpty(icaoCodes))
            {
                return String.Empty;
            }

            StringBuilder icaoCodeBuilder = new StringBuilder();
            String noSpaceICAOCodes = icaoCodes.Replace(" ", "").Trim();

            // Doubled or trailing commas yield empty segments, which are skipped.
            foreach(String code in noSpaceICAOCodes.Split(",".ToCharArray()))
            {
                if (!String.IsNullOrEmpty(code))
                {
                    if (code.Length == 3 || code.Length == 4)
                    {
                        if (code.Length == 3)
                        {
                            //IATA
                            String icaoCode = AirportManagerInstance.GetAirportByIATA(code.ToString()).Identifier;
                            if (icaoCode != null)
                            {
                                AddCodeToList(icaoCode, icaoCodeBuilder);
                            }                            
                        }
                        else
                        {
                            //Assume ICAO
                            AddCodeToList(code, icaoCodeBuilder);
                        }
                    }
                }
            }

            return icaoCodeBuilder.ToString();
        }

        /// <summary>
        /// Puts commas only between entries, so "A" then "B" gives "A,B". Duplicates are kept.
        /// </summary>
        private void AddCodeToList(String code, StringBuilder codeList)
        {
            if (codeList.Length == 0)
            {
                codeList.Append(code);
            }
            else
            {
                codeList.AppendFormat(",{0}", code.ToString());
            }
        }

        /// <summary>
        /// Returns an empty array for a null stream. A MemoryStream is read out whole, and any
        /// other stream is first copied into a temporary MemoryStream.
        /// </summary>
        private Byte[] GetBytes(Stream stream)
        {
            Byte[] source = new Byte[0];

            if (stream != null)
            {
                MemoryStream mStream = (stream as MemoryStream);

                if (mStream == null)
                {
                    using (mStream = new MemoryStream())
                    {
                        stream.CopyTo(mStream);
                        source = mStream.ToArray();
                    }
                }

                source = mStream.ToArray();
            }

            return source;
        }

        public Byte[] DocumentSource
        {
            get
            {
                return m_DocumentSource;
            }
            set
            {
                m_DocumentSource = value;
                // Notifies on every assignment, even when the same array is set again.
                RaisePropertyChanged(() => this.DocumentSource);
            }
        }
    }
}
