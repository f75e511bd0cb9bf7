/*
 * Wraps the base flight data controller so that flight calculations run through a background
 * calculator, and guards the flight log with a recursive reader-writer lock. The calculator
 * created here passes its progress events on to this controller. invokeCalculationMethod takes the
 * write lock, sets background mode, runs the given calculation and stores the result through the
 * FlightLog property. The FlightLog getter unwraps proxy flight logs, and Update reacts to proxy
 * change events by taking over the proxy's current log. Calculation exceptions are turned into
 * error events, user messages and log entries.
 */
using System;
using System.Linq;
using System.Threading;
using SelnoTix.Controller.DataController;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using ASInterfaces.UserInterfaces;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Domain.ASFlight.Exceptions;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.Entity.FlightCalculation;
using CErrorController;

namespace SelnoTix.Controller.FlightDataController
{
    /// <summary>
    /// Represents a controller of flight data with threaded calculation ability.
    /// </summary>
    public class CThreadedFlightDataController : CFlightDataController, IObserver, IDisposable
    {        
         /// <summary>
         /// invokeCalculationMethod passes this to the background calculator before each run; the
         /// constructor overwrites this initial true.
         /// </summary>
         private Boolean m_BackGroundCalculation = true;

         /// <summary>
         /// Guards reads and writes of the flight log. Recursion is allowed because
         /// invokeCalculationMethod holds the write lock while it reads and writes FlightLog, whose
         /// accessors take the read or write lock again on the same thread.
         /// </summary>
         private ReaderWriterLockSlim m_updateLock;
         /// <summary>
         /// Set while Update is taking over a proxy's flight log, so a nested Update call during
         /// that work returns false instead of assigning again.
         /// </summary>
         private Boolean m_IsUpdating;

        private ASLog m_Logger;
       

        #region constructors        

        public CThreadedFlightDataController(IUser user, string PPS8ProgramVersion, bool bDoBackgroundCalculation, bool asyncInit)
            : base(user, PPS8ProgramVersion, asyncInit) 
        {
            // The lock and logger are created only after the base constructor has run, and the
            // chaining constructor below relies on m_Logger being set here.
            m_updateLock = new ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion);

            m_BackGroundCalculation = bDoBackgroundCalculation;

            m_Logger = ASLogManager.Instance.GetLogger(this.GetType());

            m_Logger.Debug("Threaded flight data controller initialized");
        }

        public CThreadedFlightDataController(EFlightSpecification flightSpec, bool bDoBackgroundCalculation, bool asyncInit)
            : this(flightSpec.User, flightSpec.ApplicationVersion, bDoBackgroundCalculation, asyncInit)
        {
            IsFirstTimeDraftFlightLoaded = true;

            m_Logger.Debug("Initializing Threaded flight data controller");

            FlightSpec = flightSpec;
            m_Logger.DebugFormat("FlightSpec.FlightlevelAlt1 is {0}", FlightSpec.FlightlevelAlt1.ToString());

            m_Logger.Debug("Threaded flight data controller initialized");

            // The two flags are always opposites: when the spec asks for a flight level to be
            // initialized, the initial calculation counts as pending and the level is chosen
            // automatically; otherwise it counts as already finished.
            HasInitialCalculationFinished = (!flightSpec.ShouldInitializeFlightlevel);
            AutoSelectFlightLevel = flightSpec.ShouldInitializeFlightlevel;
        }

       

     
        #endregion constructors

        #region IDisposable
        public override void Dispose()
        {
            // The progress handler is removed after base.Dispose. A CDataControllerException from
            // either step is swallowed; other exceptions propagate.
            try
            {
                base.Dispose();
                
               

                FlightCalculator.ProgressEvent -= calculator_ProgressEvent;
            }
            catch (CDataControllerException)
            {
                //let it go
            }
        }
        #endregion IDisposable

        #region protected method

        /// <summary>
        /// Creates a new flight calculator.
        /// </summary>
        protected override IFlightCalculator CreateFlightCalculator()
        {
            // The base calculator is wrapped by the factory's background calculator, which is
            // given this controller. Its progress events are passed on through
            // calculator_ProgressEvent, and Dispose removes that handler again.
            IFlightCalculator calculator = 
                MFlightCalculatorFactory.Instance.CreateBackgroundCalculator(base.CreateFlightCalculator(), this);       
            calculator.ProgressEvent += calculator_ProgressEvent;       
            return calculator; 
        }

        private void calculator_ProgressEvent(object sender, ASProgressEventArgs args)
        {
            // Only the progress value of the event args is passed on.
            RaiseProgressEvent(args.Progress);
        }

        /// <summary>
        /// Gets/sets the flightlog associated with this flight data object.
        /// </summary>
        /// <value>Returns the current FlightLog.</value>
        /// <remarks>
        /// Override default to handle proxy structure.
        /// </remarks>
        /// <exception cref="System.Exception">Unable to access the flightlog object.</exception>
        public override EFlightLog FlightLog
        {
            get
            {
                try
                {
                    // The finally releases this read lock on every path, including the null return
                    // and the rethrow.
                    m_updateLock.EnterReadLock();

                    EFlightLog tmpFlightLog = base.FlightLog;

                    if (tmpFlightLog == null)
                    {
                        return null;
                    }
                    else
                    {
                        // A proxy is unwrapped to its current log, so the getter never returns a
                        // proxy. For example, base log = proxy P with CurrentFlightLog L returns
                        // L. A proxy nested in a proxy raises ApplicationException, which the
                        // catch wraps in a plain Exception.
                        if (tmpFlightLog is EFlightLogProxy)
                        {
                            EFlightLog currentFlightLog = ((EFlightLogProxy)tmpFlightLog).CurrentFlightLog;

                            if (currentFlightLog is EFlightLogProxy)
                            {
                                throw new ApplicationException("Proxy in proxy. Must not happen!");
                            }

                            return currentFlightLog;
                        }

                        return tmpFlightLog;
                    }
                }
                catch (ApplicationException ex)
                {                    
                    throw new Exception("Unable to access the flightlog object", ex);
                }
                finally
                {
                    m_updateLock.ExitReadLock();
                }
            }
            set
            {
                // Records whether the write lock was already released inside the try, so the
                // finally does not release it a second time.
                Boolean bExit = false;

                try
                {
                     m_updateLock.EnterWriteLock();
                     
                     //if setting a new flightlog
                     if (base.FlightLog != value && value is EFlightLogProxy)
                     {
                         setFlightLog(value);
                         return;
                     } else
                     {
                         if (value == null)
                         {
                             m_Logger.Warning("Setting flightlog to NULL!");
                         }

                         setFlightLog(value);                        
                     }

                     // The lock is released before m_State is notified, so the state handler runs
                     // outside this setter's write lock. The handler is notified only for a
                     // non-null value.
                     m_updateLock.ExitWriteLock();


                     bExit = true;

                    if (value != null) { m_State.HandleFlightLogChanged(); }
                    
                }
                catch (ApplicationException ex)
                {
                    throw new Exception("Unable to access the flightlog object ", ex);
                }
                finally
                {
                    if (bExit == false)
                    {
                        m_updateLock.ExitWriteLock();
                    }
                }
            }
        }

        /// <summary>
        /// Handles updates caused by thread completion.
        /// </summary>
        /// <remarks>
        /// Notifies observers of calculation completion
        /// </remarks>
        private void HandleMainCalculationComplete(IPPSEXECalculation calculation)
        {
            // Any failure, including the calculation's own stored exception, is logged and not
            // rethrown, and RaiseCalculationEnded runs in every case.
            try
            {
                SetCalculationExceptionMessage(calculation);

                if (calculation.Exception != null)
                {
                    // Rethrowing jumps to the catch and skips the switch, so a failed calculation
                    // leaves the flight log unchanged.
                    throw calculation.Exception;
                }

                EPPSEXECalculationDecision decision = calculation.CalculationDecision;

                switch (decision)
                {
                    case EPPSEXECalculationDecision.DISPLAY:
                        // Set before the flight log is replaced, so handlers triggered by that
                        // assignment already see the grid MORA calculation as pending.
                        IsAwaitingGridMoraCalculation = true;
                        
                        // A missing output, or an output whose log is not an EFlightLog, sets the
                        // flight log to null.
                        FlightLog = calculation.Output?.FlightLog as EFlightLog;

                        ASLogManager.Instance.GetLogger(this.GetType()).Debug("PPS-4310 Main calculation updated FlightLog");

                        break;
                    case EPPSEXECalculationDecision.LOAD_REFERENCE_FLIGHTLOG:
                        // Same assignment as DISPLAY, but without marking the grid MORA
                        // calculation as pending.
                        FlightLog = calculation.Output?.FlightLog as EFlightLog;

                        ASLogManager.Instance.GetLogger(this.GetType()).Debug("PPS-4310 Main calculation DID NOT update FlightLog");

                        break;
                    case EPPSEXECalculationDecision.NOT_SET:
                        //don't alter the current flightlog
                        break;
                }
            }   
            catch(Exception e)
            {
                ASLogManager.Instance.GetLogger(this.GetType()).CriticalError("HandleMainCalculationComplete Rethrowing:", e);
            }
            finally
            {
                RaiseCalculationEnded();
            }            
        }
        #endregion protected method

        #region public method

        public override void CloseFlightCalculator()
        {
            try
            {
                // The write lock keeps the calculator from being closed while a flight log read,
                // write or calculation run holds the lock. Failures from Close are logged, not
                // thrown.
                m_updateLock.EnterWriteLock();

                if (FlightCalculator != null)
                {
                    FlightCalculator.Close();
                }
            }
            catch (Exception ex)
            {
                m_Logger.CriticalError("An exception occurred while trying to close flight calculator.\n{0}", ex);
            }
            finally
            {
                m_updateLock.ExitWriteLock();
            }             
        }

        public override bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
        {
            // Only the proxy's flight-log-changed event is handled here; all other events go
            // straight to the base implementation.
            if (raisedEvent as ASEvent == EFlightLogProxy.s_FlightLogChangedEvent)
            {
                Boolean bOwnsUpdating = false;
                try
                {
                    //prevermt reentry in update
                    if (m_IsUpdating)
                    {
                        // A nested call returns false and does not reach base.Update.
                        m_Logger.Debug("Update reentry discovered in CThreadedFlightDataController.");
                        return false;
                    }
                    else
                    {
                        m_IsUpdating = true;
                        // Only the call that set the flag clears it in the finally, so a rejected
                        // nested call cannot clear the flag of the outer call.
                        bOwnsUpdating = true;

                        if (args != null && args is FlightLogChangedEventArgs)
                        {
                            EFlightLogProxy flightLogProxy = (args as FlightLogChangedEventArgs).FlightLogProxy;

                            // If the args are not FlightLogChangedEventArgs, or the proxy or its
                            // current log is null, the flag is cleared and the event falls through
                            // to base.Update.
                            if (flightLogProxy != null && flightLogProxy.CurrentFlightLog != null)
                            {
                                // This assignment goes through the locked setter, so the usual
                                // setter rules apply.
                                FlightLog = flightLogProxy.CurrentFlightLog;
                                                                
                                RaiseCalculationEnded();

                                return true;
                            }
                        }
                    }
                }
                catch (Exception e)
                {

                    m_Logger.CriticalError("An exception occurred while trying to notify observers from threaded flight data controller.\n{0}", e);
                    return false;
                }
                finally
                {
                    if (bOwnsUpdating)
                    {
                        m_IsUpdating = false;
                    }

                }
            }
           
            return base.Update(source, raisedEvent, args);
        }


        #endregion public methods
       


        public void OnExceptionoccurred(ASException ex)
        {
            // The cast selects the private overload that takes Exception.
            OnExceptionoccurred((Exception)ex);
        }

        private void OnExceptionoccurred(Exception ex)
        {
            String description = "";

            // A calculation error is passed to the calculation error event with its message; this
            // branch does not raise RaiseCalculationEnded.
            if (ex is ASFlightErrorCalculationException)
            {
                ShowDialogEventArgs args = new ShowDialogEventArgs();
                args.Data = ex.Message;

                RaiseCalculationError(args);
            }
            else
            {
                RaiseCalculationEnded();

                // Setting errors are only logged, with no user message.
                if (ex is ASFlightSettingException)
                {
                    m_Logger.CriticalError("An exception occurred while trying to calculate a flight.\n{0}", ex);
                    return;
                }
                else if (ex is ASFlightParserException)
                {
                    // The parse warning puts the inner exception's message between angle brackets.
                    description = string.Format("{0} <{1}> - {2}", ErrorStrings.WARN_UNABLE_TO_PARSE_FLIGHT_DATA, ex.InnerException.Message, ErrorStrings.WARN_CONTACT_SELNOTIX);
                }
                else if (ex is ASFlightTimeoutCalculationException)
                {
                    description = ErrorStrings.WARN_CALC_TIMEOUT;
                }
                else
                {
                    description = ErrorStrings.WARN_FLIGHT_RECALC_FAILEL;
                }

                // Both branches send the same HIGH message with the flight spec's id, or null when
                // there is no spec; the first also turns automatic calculation off.
                if (AutoCalculate)
                {

                    AutoCalculate = false;

                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.HIGH, description, this.FlightSpec?.UniqueId);
                }
                else
                {
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.HIGH, description, this.FlightSpec?.UniqueId);
                }
                
                m_Logger.CriticalError("An exception occurred.\n{0}", ex);
            }
        }

        #region Protected methods

        /// <summary>
        /// Delegate to invoke with
        /// </summary>
        protected delegate IFlightLog flightCalculatorMethodDelegate(EFlightSpecification flightSpec, EFlightCalculationType flightCalculationType, EFlightLog previousFlightLog = null);

        /// <param name="calculateMethod">Calculation method to invoke.</param>
        protected virtual Boolean invokeCalculationMethod(flightCalculatorMethodDelegate calculateMethod)
        {
            // A null delegate throws before the try. Otherwise the method returns true when the
            // calculation ran and its result was stored, and false when the lock could not be
            // taken within 20000 ms (20 s) or any step threw; those errors are logged, not thrown.
            if (calculateMethod == null) { throw new ArgumentNullException(); }

            try
            {
                Boolean bAquireUpdateLock = m_updateLock.TryEnterWriteLock(20000);

                if (!bAquireUpdateLock)
                {
                    throw new Exception("Unabble to aquire update lock");
                }

                // If the calculator is not an EThreadedFlightCalculator, this property gives null;
                // the resulting exception is caught and the method returns false.
                backgroundFlightCalculator.SetBackgroundMode(m_BackGroundCalculation);

                // The current flight log is read under the same recursive lock and passed as the
                // previous log of a Main calculation.
                IFlightLog log = calculateMethod(FlightSpec, EFlightCalculationType.Main, FlightLog); 

                // A null result clears the flight log; any IFlightLog that is not an EFlightLog is
                // treated as an error.
                if (log == null)
                {
                    FlightLog = null;

                }
                else if (log is EFlightLog)
                {
                    FlightLog = log as EFlightLog;
                }
                else
                {
                    throw new NotImplementedException("Uknown flightlog type");
                }

                return true;
            }
            catch (Exception e)
            {
                m_Logger.CriticalError("An exception occurred while trying to calculate flightplan.\n{0}", e);
                return false;
            }
            finally
            {
                // The lock is released only when this thread holds it, so a timed-out
                // TryEnterWriteLock does not lead to an exit without a matching enter.
                if (m_updateLock.IsReadLockHeld || m_updateLock.IsUpgradeableReadLockHeld || m_updateLock.IsWriteLockHeld)
                {
                    m_updateLock.ExitWriteLock();
                }

            }
        }

        /// <summary>
        /// Gets the flightcalculator.
        /// </summary>
        protected virtual EThreadedFlightCalculator backgroundFlightCalculator
        {
            get
            {
                // Returns null when FlightCalculator is not an EThreadedFlightCalculator.
                return FlightCalculator as EThreadedFlightCalculator;
            }
        }
        #endregion Protected methods      
    }
}
