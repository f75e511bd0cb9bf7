/*
 * Opens the GarneRix UI through a companion process reached over a per-user named pipe, and folds
 * the calculation it returns into an AdvancedRWAResponse. OpenAdvanceGarneRixUI first makes sure
 * the process runs (InitializeProcess) and then connects with retries (InitializeClient). Next it
 * checks that the UI is alive, sends a request built by OpenGarneRixUITranslator and reduces the
 * returned airport list to masses. The process object is kept in a field so OnClose can shut it
 * later. Failures inside the session become a message box plus a response flagged UserCancelled,
 * and a created WCF client is closed or aborted in the finally block.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Time;
using System;
using System.ServiceModel;
using System.Windows.Forms;


namespace SelnoTix.Domain.ASRWAnalysis.Adapter.GarneRix
{
    public class GarneRixUIOpenAdapter
    {
        static readonly ASLog log = ASLogManager.Instance.GetLogger(typeof(OpenUIProcess));
        /// <summary>
        /// Set on every OpenAdvanceGarneRixUI call. OnClose relies on that call having run first.
        /// </summary>
        OpenUIProcess UIProcess;

        /// <summary>
        /// Returns a filled response on success. On cancellation it returns a response with only
        /// UserCancelled set. After any failure handled below it returns a response with
        /// UserCancelled true, so callers see such failures as cancellations.
        /// </summary>
        public AdvancedRWAResponse OpenAdvanceGarneRixUI(IERWARequest request)
        {
            OpenGarneRixUIServiceReference.CallUIServiceClient client = null;
            // The process is started before the try block. If starting it fails,
            // OpenGarneRixUIException reaches the caller directly and no message box is shown.
            UIProcess = InitializeProcess();
            try
            {
                client = InitializeClient();
                var response = new AdvancedRWAResponse();
                // When the alive check returns false, the EntryPointNotFoundException thrown below
                // lands in the general handler, which closes the process and shows the generic
                // communication message.
                if (client.AliveGarneRixUI())
                {
                    var openRequest = OpenGarneRixUITranslator.TranslateRequest(request);
                    // TranslateRequest leaves this flag unset; it is switched on here for every
                    // request this adapter sends.
                    openRequest.EnableEnrouteButton = true;
                    var result = client.OpenGarneRixUI(openRequest);
                    log.Info("OpenGarneRixUI completed.");

                    // These checks throw plain exceptions that also reach the general handler, so
                    // the process is closed and the user sees the generic message, not the error
                    // text.
                    if (result == null) { throw new Exception("result from client.OpenGarneRixUI(req) call is null."); }
                    // Cancellation is checked before Error, so a cancelled result carrying an
                    // error text is still returned as a plain cancellation; the finally block
                    // still closes the client.
                    if (result.Cancelled) { return new AdvancedRWAResponse { UserCancelled = result.Cancelled }; }
                    if (!string.IsNullOrEmpty(result.Error)) { throw new Exception(result.Error); }

                    if (result.CalculationResult == null) { throw new Exception("CalculationResult from client.OpenGarneRixUI(req) call is null."); }
                    if (result.CalculationResult.AirportList == null) { throw new Exception("CalculationResult.AirportList from client.OpenGarneRixUI(req) call is null."); }

                    if (!string.IsNullOrEmpty(result.Message))
                    {
                        response.Message = result.Message;
                    }


                    response.Alt1MaxTakeoffWeight = null;
                    response.Alt2MaxTakeoffWeight = null;
                    // Entries of one kind are folded together, and GetMaxMass keeps the smaller
                    // mass. For example, departure entries of 70000 kg and 68000 kg leave
                    // MaxTakeoffWeight at 68000 kg. A Departure or Dest entry without MaxWeight
                    // throws ArgumentNullException and ends in the general handler.
                    foreach (var airportResult in result.CalculationResult.AirportList)
                    {
                        if (airportResult.Kind == KindOfAirport.Departure)
                        {
                            response.MaxTakeoffWeight = OpenGarneRixUITranslator.GetMaxMass(response.MaxTakeoffWeight, airportResult.MaxWeight);
                        }
                        else if (airportResult.Kind == KindOfAirport.Dest)
                        {
                            response.MaxLandingWeight = OpenGarneRixUITranslator.GetMaxMass(response.MaxLandingWeight, airportResult.MaxWeight);
                        }

                        // Alternate masses are not folded, so the last Alt1 entry wins. A failed
                        // conversion is only logged and keeps the earlier value, or null if none
                        // came before.
                        if (airportResult.Kind == KindOfAirport.Alt1)
                        {
                            try
                            {
                                response.Alt1MaxTakeoffWeight = OpenGarneRixUITranslator.GetMass(airportResult.MaxWeight);
                            }
                            catch (Exception exe)
                            {
                                log.FatalError("Alt1 MaxTakeoffWeight Exception:", exe);
                            }
                        }

                        if (airportResult.Kind == KindOfAirport.Alt2)
                        {
                            try
                            {
                                response.Alt2MaxTakeoffWeight = OpenGarneRixUITranslator.GetMass(airportResult.MaxWeight);
                            }
                            catch (Exception exe)
                            {
                                log.FatalError("Alt2 MaxTakeoffWeight Exception:", exe);
                            }
                        }



                    }

                    // Cancelled is false here because the true case returned above, so a completed
                    // session reports UserCancelled false.
                    response.UserCancelled = result.Cancelled;
                }
                else
                {
                    throw new EntryPointNotFoundException("No endpoint. GarneRix UI Wrapper windows service are not running. Try again.");
                }


                return response;
            }
            catch (OpenGarneRixUIException exe) { System.Windows.Forms.MessageBox.Show(exe.Message); return new AdvancedRWAResponse { UserCancelled = true }; }
            catch (CommunicationException exe)
            {
                // Channel failures during AliveGarneRixUI or OpenGarneRixUI end here and close the
                // companion process. The OpenGarneRixUIException handler above leaves the process
                // running.
                log.Info("Communication Exception", exe);
                UIProcess.Close();
                System.Windows.Forms.MessageBox.Show("Lost communication with GarneRix UI Wrapper.");
                return new AdvancedRWAResponse { UserCancelled = true };
            }
            catch (TimeoutException exe)
            {
                // The 20-minute send timeout set in InitializeClient is the limit for the blocking
                // OpenGarneRixUI call before this handler runs.
                log.Info("Timeout Exception", exe);
                UIProcess.Close();
                System.Windows.Forms.MessageBox.Show("Waited to long for GarneRix UI to finish");
                return new AdvancedRWAResponse { UserCancelled = true };
            }
            catch (Exception exe)
            {
                log.Info("General Exception", exe);
                UIProcess.Close();
                log.Info(exe.ToString());
                System.Windows.Forms.MessageBox.Show("Not able to communicate with GarneRix UI Wrapper.");
                return new AdvancedRWAResponse { UserCancelled = true };
            }
            finally
            {
                // A faulted WCF channel must be aborted, because calling Close on it throws; so is
                // one whose Close fails.
                if (client != null)
                {
                    if (client.State == CommunicationState.Faulted)
                    {
                        client.Abort();
                    }
                    else
                    {
                        try
                        {
                            client.Close();
                        }
                        catch (CommunicationException)
                        {
                            client.Abort();
                        }
                        catch (TimeoutException)
                        {
                            client.Abort();
                        }
                    }
                }

                log.Info("Force close process.");
            }
        }

        private CallUIServiceClient InitializeClient()
        {
            // Counts attempts, not time: ten tries, each preceded by a 250 ms pause, so at least
            // 2.5 s pass before giving up.
            var timeOut = 10;

            int retry = 0;
            while (retry < timeOut)
            {
                try
                {
                    // The binding is read from the named configuration entry on every attempt, and
                    // its send timeout is then set to 20 minutes.
                    var binding = new NetNamedPipeBinding("NetNamedPipeBinding_ICallUIService");
                    binding.SendTimeout = new TimeSpan(0, 0, 20, 0);
                    // The pipe address ends with the current user name, so each user connects to
                    // the endpoint for that name.
                    var endpointAddress = new EndpointAddress(string.Format("net.pipe://localhost/GarneRixUIWrapper/service/{0}", Environment.UserName));
                    var client = new CallUIServiceClient(binding, endpointAddress);

                    System.Threading.Thread.Sleep(250);
                    try
                    {
                        // A failed Open aborts the unopened client before rethrowing, so only an
                        // opened client is returned.
                        client.Open();
                    }
                    catch
                    {
                        client.Abort();
                        throw;
                    }

                    log.InfoFormat("GarneRixUIWrapper is now responsive on try number {0}", retry + 1);

                    return client;
                }
                catch (EndpointNotFoundException e)
                {
                    // EndpointNotFoundException derives from CommunicationException, so both
                    // handlers just count the attempt and retry. Other exceptions, such as a
                    // TimeoutException from Open, leave the method at once.
                    log.Info(string.Format("GarneRixUIWrapper not ready. Try number: {0}. EndpointNotFoundException", retry + 1), e); retry++; continue;
                }
                catch (CommunicationException e)
                {
                    log.Info(string.Format("GarneRixUIWrapper not ready. Try number: {0}. CommunicationException", retry + 1), e); retry++; continue;
                }
            }

            // Caught by the OpenGarneRixUIException handler in OpenAdvanceGarneRixUI, which shows
            // this text in a message box.
            throw new OpenGarneRixUIException("Was not able to communicate with process that should open GarneRix UI");


        }




        /// <summary>
        /// Starts the companion only if it is not already running. Any failure is rethrown as
        /// OpenGarneRixUIException.
        /// </summary>
        private OpenUIProcess InitializeProcess()
        {
            try
            {
                var process = new OpenUIProcess();
                // An already running companion is reused; either way a new OpenUIProcess object is
                // returned to be stored in UIProcess.
                if (!process.IsRunning())
                {
                    log.Info("Initialize process GarneRixUIWrappper");
                    process.Initialize();
                }

                return process;
            }
            catch (Exception e)
            {
                log.CriticalError(e.ToString());
                throw new OpenGarneRixUIException("Not able to initialize process to open GarneRix UI");
            }

        }

        public void OnClose()
        {
            UIProcess.Close();
        }
    }
}
