/*
 * Writes mail recipients, subject and body into the flight log's main log text. FillData selects
 * entries from the user's email manager: those without a crew member ID, plus those whose crew
 * member is a captain or first officer in the aircraft structure. If an entry was selected,
 * missing @@MAILRECIPIENTS, @@MAILSUBJECT and @@MAILBODY lines are inserted before @@STARTFLT. The
 * values of those lines are then replaced with the selected addresses and texts, or cleared when
 * nothing was selected, and the rewritten text is stored back into the flight log.
 */
namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
    using System.Collections.Generic;
    using System.Linq;
    using ASConfiguration;
    using global::ASInterfaces.UserInterfaces;
    using Aircraft;
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

    public class EmailDataFiller : FlightDataFillerBase
    {
        private IUser m_User;

        /// <summary>
        /// Initializes a new instace of the <see cref="EmailDataFiller"/>
        /// </summary>
        public EmailDataFiller(IUser user)
        {
            m_User = user;
            FunctionType = FillerFunctionTypes.Manual;
        }

        public override void FillData(IEFlightSpecification flightSpec, IFlightLog flightLog)
        {
            if (flightSpec != null &&
                flightSpec.AircraftState != null &&
                flightLog != null)
            {
                EStructure structure = flightSpec.AircraftState.Structure as EStructure;
                string log = flightLog.MainLogContent.MainlogFileContent;

                if (!string.IsNullOrEmpty(log) && structure != null)
                {
                    IEEmail eMail = null;
                    Dictionary<string, IEEmail> emailsNeeded = new Dictionary<string, IEEmail>();
                    IEnumerable<IEEmail> emails = EApplication.UserInstance(m_User).EmailManager.GetEmails(flightSpec);

                    if (emails.Any())
                    {
                        List<IECrew> allCrew = structure.CrewCompartmentList.GetAllCrew().ToList<IECrew>();

                        foreach (IEEmail email in emails)
                        {
                            // Entries with no crew member ID are always wanted. Entries with one
                            // are wanted only if that member is found in the structure, by
                            // case-insensitive ID match, with a Captain or FirstOfficer role, so
                            // an entry for a member who is not aboard is dropped.
                            bool needEmail = true;

                            if (!string.IsNullOrEmpty(email.CrewMemberID))
                            {
                                needEmail = false;

                                IECrew crew = allCrew.Find(c => c.CrewMember.CrewMemberID.ToUpper() == email.CrewMemberID.ToUpper());
                                if (crew != null)
                                {
                                    IECrewRole role = crew.CrewRole;
                                    if (role.Type.Equals(CrewType.Captain) || role.Type.Equals(CrewType.FirstOfficer))
                                    {
                                        needEmail = true;
                                    }
                                }
                            }

                            // The dictionary is keyed by address, so a repeated address keeps one
                            // key and the later entry replaces the earlier one. Example: entries A
                            // (address P, no crew ID), B (address Q, captain) and C (address P, no
                            // crew ID) leave P→C and Q→B. The last listed entry still in the
                            // dictionary is then C.
                            if (needEmail)
                            {
                                if (emailsNeeded.Count == 0 || !emailsNeeded.ContainsKey(email.EmailAddress))
                                {
                                    emailsNeeded.Add(email.EmailAddress, email);
                                }
                                else
                                {
                                    emailsNeeded[email.EmailAddress] = email;
                                }
                            }
                        }

                        if (emailsNeeded.Any())
                        {
                            // Subject and body come from the last selected entry returned by the
                            // manager.
                            eMail = emails.Last(e => emailsNeeded.ContainsValue(e));
                        }
                    }

                    int lineNumber = 0;
                    MMainLogStringParser parser = new MMainLogStringParser(log);
                    // The parser was built from the log before any insertion, so each value is
                    // read from the original text. When a tag is missing and an entry was
                    // selected, an empty tag line is inserted ahead of @@STARTFLT and the
                    // remembered value is set to empty, so the Replace calls below find the tag
                    // followed by a space and can rewrite it.
                    string receipent = parser.GetValueFromMainlog("MAILRECIPIENTS", ResponseType.Any);
                    if (string.IsNullOrEmpty(receipent) && eMail != null)
                    {
                        receipent = "";
                        lineNumber = log.IndexOf("@@STARTFLT");
                        log = log.Insert(lineNumber, "@@MAILRECIPIENTS \r\n");
                    }
                    string subject = parser.GetValueFromMainlog("MAILSUBJECT", ResponseType.Any);
                    if (string.IsNullOrEmpty(subject) && eMail != null)
                    {
                        subject = "";
                        lineNumber = log.IndexOf("@@STARTFLT");
                        log = log.Insert(lineNumber, "@@MAILSUBJECT \r\n");
                    }
                    string body = parser.GetValueFromMainlog("MAILBODY", ResponseType.Any);
                    if (string.IsNullOrEmpty(body) && eMail != null)
                    {
                        body = "";
                        lineNumber = log.IndexOf("@@STARTFLT");
                        log = log.Insert(lineNumber, "@@MAILBODY \r\n");
                    }

                    if (eMail != null && emailsNeeded.Any())
                    {
                        // Recipients are joined with single spaces, e.g. keys P and Q give "P Q",
                        // in the dictionary's key enumeration order.
                        string adresses = "";
                        foreach (string key in emailsNeeded.Keys)
                        {
                            if (adresses.Length == 0)
                            {
                                adresses = key;
                            }
                            else
                            {
                                adresses = string.Format("{0} {1}", adresses, key);
                            }
                        }

                        // Each Replace swaps the tag plus its old value for the tag plus the new
                        // value, and changes every occurrence of that exact text in the log.
                        log = log.Replace(string.Format("@@MAILRECIPIENTS {0}", receipent), string.Format("@@MAILRECIPIENTS {0}", adresses));
                        log = log.Replace(string.Format("@@MAILSUBJECT {0}", subject), string.Format("@@MAILSUBJECT {0}", eMail.EmailSubject));
                        log = log.Replace(string.Format("@@MAILBODY {0}", body), string.Format("@@MAILBODY {0}", eMail.EmailBody));
                        
                    }
                    else
                    {
                        // With no selected entry, the tag lines lose their old values but keep the
                        // tag itself.
                        log = log.Replace(string.Format("@@MAILRECIPIENTS {0}", receipent), "@@MAILRECIPIENTS");
                        log = log.Replace(string.Format("@@MAILSUBJECT {0}", subject), "@@MAILSUBJECT");
                        log = log.Replace(string.Format("@@MAILBODY {0}", body), "@@MAILBODY");
                    }

                    // Nothing reaches the flight log until this assignment; every edit above works
                    // on the local string.
                    flightLog.MainLogContent.MainlogFileContent = log;
                }
            }
        }
    }
}
