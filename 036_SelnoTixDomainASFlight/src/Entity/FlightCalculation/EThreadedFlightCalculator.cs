/*
 * Wraps another IFlightCalculator so that flight log calculations can run either on a background
 * thread or inline, and reports each outcome through observer-pattern events. A request goes
 * through calculatorInvokationDelegate to either invokeThreadedCalculator or invokeCalculator.
 * Both reserve a calculation index, store a slot in m_CalcResults and hand a tuple to
 * startCalculation. startCalculation registers the running thread in m_ThreadStates and raises
 * Ended, Failed or Aborted. A newer threaded request marks older threads of the same account as
 * StopRequested, and they check that flag cooperatively before and after the wrapped calculation.
 * Route comparison and the remaining members mostly pass through to the wrapped calculator.
 */
using System;
using System.Threading;
using SelnoTix.Domain.ASFlight.Exceptions;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.Entity.FlightCalculation
{
    public class EThreadedFlightCalculator : ASCallbackSubject, IFlightCalculator
    {
        /// <summary>
        /// Logger used only for the thread-abort message in startCalculation; other methods fetch a
        /// logger on the spot.
        /// </summary>
        private readonly ASLog m_logger = ASLogManager.Instance.GetLogger(typeof(EThreadedFlightCalculator));
        private IFlightCalculator m_FlightCalculator;
        private Thread m_BackgroundThread;
        /// <summary>
        /// Named mutex, so every instance (and any process opening the same name) contends for it;
        /// it guards m_CalcIndex, m_BackgroundThread replacement, licensing checks and shutdown.
        /// </summary>
        private Mutex m_ThreadAccessor;
        /// <summary>
        /// The optional third parameter lets startCalculation invoke the delegate with only a
        /// specification and a calculation type.
        /// </summary>
        protected delegate IFlightLog calculatorDelegate(EFlightSpecification flightSpec, EFlightCalculationType flightCalculationType, EFlightLog previousFlightLog=null);
        protected delegate IFlightLog invokeCalculatorDelegate(calculatorDelegate calcDel, EFlightSpecification flightSpec, EFlightCalculationType flightCalculationType, EFlightLog previousFlightLog);
        /// <summary>
        /// Per account, maps a calculating thread's ManagedThreadId to Running, StopRequested or
        /// Stopped; read and written only under m_CalculationLock.
        /// </summary>
        private Dictionary<IAccount, Dictionary<int, ThreadState>> m_ThreadStates;
        /// <summary>
        /// Chooses which method calculatorInvokationDelegate returns: true selects the threaded
        /// path, false the inline path.
        /// </summary>
        private bool m_BackGroundCalculation = true;
        private ReaderWriterLockSlim m_CalculationLock;
        private IObserver m_Observer;
        /// <summary>
        /// Calculation index to its result slot; the threaded path first stores a proxy there, and
        /// startCalculation overwrites it with the finished log. Access is guarded by locking the
        /// dictionary itself.
        /// </summary>
        private Dictionary<int, EFlightLog> m_CalcResults;
        private ECalculationEnded s_CalculationEnded;
        private ECalculationFailed s_CalculationFailed;
        private ECalculationAborted s_CalculationAborted;
        /// <summary>
        /// Static, so only one wrapped calculation or route comparison runs at a time across all
        /// instances of this class.
        /// </summary>
        private static object m_singleCalcLock = new object();
        /// <summary>
        /// Milliseconds to wait for m_ThreadAccessor in IsLicensed and invokeThreadedCalculator
        /// before giving up.
        /// </summary>
        private readonly int c_Timeout = 1000;
        private List<Thread> m_activeRotueThreads = new List<Thread>();
        /// <summary>
        /// Static counter shared by all instances; it is read and incremented under the named mutex
        /// in both the threaded and the inline path.
        /// </summary>
        private static int m_CalcIndex = 0;

        /// <summary>
        /// Throws if flightCalculator is null, after the lock and state table are already created;
        /// the observer receives both the calculation events and the five listed exception types.
        /// </summary>
        public EThreadedFlightCalculator(IFlightCalculator flightCalculator, IObserver calculationObserver)
        {
            m_ThreadStates = new Dictionary<IAccount, Dictionary<int, ThreadState>>();
            m_CalculationLock = new ReaderWriterLockSlim(LockRecursionPolicy.NoRecursion);
            m_FlightCalculator = flightCalculator;
            if (m_FlightCalculator == null)
            {
                throw new Exception("Flight calculator invalid!");
            }
            // Progress from the wrapped calculator arrives on the thread doing the work, which
            // HandleProgressEvent uses to filter it.
            m_FlightCalculator.ProgressEvent += HandleProgressEvent;
            m_ThreadAccessor = new Mutex(false, "EThreadedFlightCalculator");
            m_CalcResults = new Dictionary<int, EFlightLog>();
            s_CalculationEnded = new ECalculationEnded(this);
            s_CalculationFailed = new ECalculationFailed(this);
            s_CalculationAborted = new ECalculationAborted(this);
            base.RegisterEvent(s_CalculationEnded);
            base.RegisterEvent(s_CalculationFailed);
            base.RegisterEvent(s_CalculationAborted);

            RegisterForExceptionNotification<ASFlightLogCalculationException>(calculationObserver);
            RegisterForExceptionNotification<ASFlightErrorCalculationException>(calculationObserver);
            RegisterForExceptionNotification<ASFlightTimeoutCalculationException>(calculationObserver);
            RegisterForExceptionNotification<ASFlightParserException>(calculationObserver);
            RegisterForExceptionNotification<ASFlightSettingException>(calculationObserver);
            m_Observer = calculationObserver;

            // Background calculation is the default until SetBackgroundMode changes it.
            m_BackGroundCalculation = true;
        }

        /// <summary>
        /// Forwards progress only when the calling thread is registered as Running under any
        /// account, so progress from a thread already asked to stop is dropped.
        /// </summary>
        private void HandleProgressEvent(object sender, ASProgressEventArgs args)
        {
            m_CalculationLock.EnterReadLock();
            if (m_ThreadStates.Values.Any(i => i.ContainsKey(Thread.CurrentThread.ManagedThreadId) && i[Thread.CurrentThread.ManagedThreadId] == System.Threading.ThreadState.Running))
            {
                // The read lock is released before raising, so subscribers never run while the
                // lock is held and cannot deadlock against a writer.
                m_CalculationLock.ExitReadLock();
                RaiseProgressEvent(args.Progress);
            }
            else
            {
                m_CalculationLock.ExitReadLock();
            }
        }

        public string CalculationEndedEventName
        {
            get { return s_CalculationEnded.Name; }
        }

        public string CalculationFailedEventName
        {
            get { return s_CalculationFailed.Name; }
        }

        public string CalculationAbortedEventName
        {
            get { return s_CalculationAborted.Name; }
        }

        /// <summary>
        /// Event that gets triggerde, wehn progress was made within this calculator
        /// </summary>
        public event ProgressEventHandler ProgressEvent;

        public event EventHandler RouteCompareEnded;

        /// <summary>
        /// Synchronous pass-through; it does not use the threading, index or notification
        /// machinery.
        /// </summary>
        public IFlightLog CalculateFlightLog(IEFlightSpecification flightSpec,
            EFlightRoute flightRoute,
            EFlightCalculationType flightCalculationType)
        {
            return m_FlightCalculator.CalculateFlightLog(flightSpec, flightRoute, flightCalculationType);
        }

        public bool CalculateRouteCompareData(IEFlightSpecification flightSpec,
            EFlightRoute flightRoute,
            EFlightCalculationType flightCalculationType)
        {
            return m_FlightCalculator.CalculateRouteCompareData(flightSpec, flightRoute, flightCalculationType);
        }

        /// <summary>
        /// Validates arguments, then runs the wrapped comparison on a new lowest-priority
        /// background thread and returns true at once, before the comparison has run.
        /// </summary>
        public bool CompareRoutes(EFlightSpecification flightSpec, List<EFlightRoute> routes, Action<ASException> exceptionCallBack, EFlightCalculationType flightCalculationType,
            Action<Guid> routeCompareCompletedCallBack, Guid routeCompareGuid)
        {
            if (flightSpec == null)
            {
                throw new ArgumentNullException("flightspec");
            }
            if (routes == null)
            {
                throw new ArgumentNullException("routes");
            }
            else if (routes.Count == 0)
            {
                throw new ArgumentException("Route list is empty");
            }
            if (exceptionCallBack == null)
            {
                throw new ArgumentNullException("Exception callback empty");
            }

            ThreadStart ts = () =>
            {
                try
                {
                    // Shares the static lock with startCalculation, so a comparison waits for any
                    // running flight log calculation and vice versa.
                    lock (m_singleCalcLock)
                    {
                        m_FlightCalculator.CompareRoutes(flightSpec, routes, exceptionCallBack, flightCalculationType, routeCompareCompletedCallBack, routeCompareGuid);
                    }
                }
                catch (ASFlightErrorCalculationException ex)
                {
                    // Calculation errors reach the callback as they are; any other exception is
                    // wrapped in ASFlightRouteCompareException.
                    exceptionCallBack.Invoke(ex);
                }
                catch (Exception ex)
                {
                    exceptionCallBack.Invoke(new ASFlightRouteCompareException(ex));
                }
                // Runs after both success and a handled exception, so the caller gets completion
                // for the given guid either way.
                routeCompareCompletedCallBack.Invoke(routeCompareGuid);
            };
            Thread thr = new Thread(ts);
            thr.Priority = ThreadPriority.Lowest;
            thr.IsBackground = true;
            // Each started comparison thread is recorded in m_activeRotueThreads.
            m_activeRotueThreads.Add(thr);
            thr.Start();
            
            return true;
        }

        /// <summary>
        /// Waits without a timeout for the mutex, then aborts only the current background thread; a
        /// failed abort is logged, not thrown.
        /// </summary>
        public void AbortCalculations()
        {
            if (m_BackgroundThread != null)
            {
                if (!m_ThreadAccessor.WaitOne())
                {
                    return;
                }
                try
                {
                    m_BackgroundThread.Abort();
                }
                catch (Exception e)
                {
                    ASLogManager.Instance.GetLogger(GetType()).CriticalError("AbortCalculations", e);
                }
                finally
                {
                    m_ThreadAccessor.ReleaseMutex();
                }
            }
        }
        /// <summary>
        /// Shuts down under the mutex in this order: close the wrapped calculator, abort the
        /// background thread, then Dispose, which waits up to five seconds for that thread.
        /// </summary>
        public void Close()
        {
            if (!m_ThreadAccessor.WaitOne())
            {
                return;
            }
            try
            {
                m_FlightCalculator.Close();
                if (m_BackgroundThread != null)
                {
                    m_BackgroundThread.Abort();
                }
                Dispose();
            }
            finally
            {
                m_ThreadAccessor.ReleaseMutex();
            }
        }

        /// <summary>
        /// A false result can also mean the mutex was not obtained within c_Timeout, not only that
        /// the specification is unlicensed.
        /// </summary>
        public bool IsLicensed(EFlightSpecification flightSpec)
        {
            if (!m_ThreadAccessor.WaitOne(c_Timeout))
            {
                return false;
            }
            try
            {
                if (m_FlightCalculator != null)
                {
                    return m_FlightCalculator.IsLicensed(flightSpec);
                }
                return false;
            }
            finally
            {
                m_ThreadAccessor.ReleaseMutex();
            }
        }

        /// <summary>
        /// Takes effect for the next call that reads calculatorInvokationDelegate; always returns
        /// true.
        /// </summary>
        public bool SetBackgroundMode(bool bDoBackgroundCalculation)
        {
            m_BackGroundCalculation = bDoBackgroundCalculation;
            return true;
        }

        /// <summary>
        /// Returns null for an unknown index and also for a slot whose stored value is null. On the
        /// threaded path, index 3 yields the proxy until the calculation finishes, then the
        /// computed log.
        /// </summary>
        public EFlightLog GetFlightLog(int nCalcIdx)
        {
            if (m_CalcResults != null)
            {
                lock (m_CalcResults)
                {
                    if (m_CalcResults.ContainsKey(nCalcIdx))
                    {
                        return m_CalcResults[nCalcIdx];
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Selects the invocation strategy on each read, so callers should read it per request
        /// rather than cache it across SetBackgroundMode calls.
        /// </summary>
        protected invokeCalculatorDelegate calculatorInvokationDelegate
        {
            get
            {
                if (m_BackGroundCalculation)
                {
                    return invokeThreadedCalculator;
                }
                else
                {
                    return invokeCalculator;
                }
            }
        }

        /// <summary>
        /// Runs the calculation on the caller's thread and returns the stored log, or null when the
        /// calculation failed or was aborted, because those paths never write the slot.
        /// </summary>
        protected IFlightLog invokeCalculator(calculatorDelegate calcDel, EFlightSpecification flightSpec,
                                                     EFlightCalculationType flightCalculationType,
                                                     EFlightLog previousFlightLog)
        {
            // Aborts any running background thread first, so a synchronous request supersedes a
            // threaded one.
            try
            {
                if (m_BackgroundThread != null)
                {
                    m_BackgroundThread.Abort();
                    m_BackgroundThread = null;
                }
            }
            catch (Exception e)
            {
                ASLogManager.Instance.GetLogger(typeof(EThreadedFlightCalculator)).Warning("Exception occurred during calculation invocation", e);
            }

            int calcIdx;
            // The index is taken and advanced under the named mutex; e.g. with m_CalcIndex at 5
            // this call uses 5 and leaves 6 for the next request.
            m_ThreadAccessor.WaitOne();
            try
            {
                calcIdx = m_CalcIndex;
                m_CalcIndex++;
            }
            finally
            {
                m_ThreadAccessor.ReleaseMutex();
            }

            // Item1 is the calculator delegate, Item2 the specification, Item3 the calculation
            // type and Item4 the reserved index, the layout startCalculation unpacks.
            Tuple<calculatorDelegate, EFlightSpecification, EFlightCalculationType, int> params_ =
                new Tuple<calculatorDelegate, EFlightSpecification, EFlightCalculationType, int>(calcDel, flightSpec, EFlightCalculationType.Main, calcIdx);

            lock (m_CalcResults)
            {
                // Pre-creating the slot makes startCalculation skip its own insert; Add would
                // throw if the index already existed.
                m_CalcResults.Add(calcIdx, null);
            }

            // Called directly, so notifications and exception reporting happen on the caller's
            // thread before this method returns.
            startCalculation(params_);

            EFlightLog log = null;
            lock (m_CalcResults)
            {
                m_CalcResults.TryGetValue(calcIdx, out log);
            }
            
            return log;
        }

        /// <summary>
        /// Returns null if the mutex is not obtained within c_Timeout; otherwise starts a new
        /// thread and returns a proxy at once, before the result exists.
        /// </summary>
        protected IFlightLog invokeThreadedCalculator(calculatorDelegate calcDel, EFlightSpecification flightSpec,
                                                      EFlightCalculationType flightCalculationType,
                                                      EFlightLog previousFlightLog)
        {
            if (!m_ThreadAccessor.WaitOne(c_Timeout))
            {
                return null;
            }
            try
            {
                // Only threads of the same account are asked to stop; calculations of other
                // accounts keep running.
                if (m_BackgroundThread != null && m_BackgroundThread.IsAlive)
                {
                    try
                    {
                        m_CalculationLock.EnterWriteLock();
                        if (m_ThreadStates.ContainsKey(flightSpec.User.CurrentAccount))
                        {
                            // Entries are copied first so the dictionary is not modified while it
                            // is being enumerated.
                            var threadStates = new List<KeyValuePair<int, ThreadState>>();
                            foreach (var item in m_ThreadStates[flightSpec.User.CurrentAccount])
                            {
                                threadStates.Add(item);
                            }
                            foreach (KeyValuePair<int, ThreadState> t in threadStates)
                            {
                                // Cooperative stop: the old thread is not interrupted, but
                                // startCalculation checks this flag and will not publish its
                                // result.
                                m_ThreadStates[flightSpec.User.CurrentAccount][t.Key] = ThreadState.StopRequested;
                            }
                        }
                    }
                    finally
                    {
                        m_CalculationLock.ExitWriteLock();
                    }
                }
                var threadStart = new ParameterizedThreadStart(startCalculation);
                m_BackgroundThread = new Thread(threadStart);
                m_BackgroundThread.IsBackground = true;
                m_BackgroundThread.Priority = ThreadPriority.BelowNormal;
                // The thread name, tuple index, proxy index and result key all use the same
                // m_CalcIndex value, which is advanced only after the thread starts.
                m_BackgroundThread.Name = "PPSCalc(" + m_CalcIndex.ToString() + ")";

                Tuple<calculatorDelegate, EFlightSpecification, EFlightCalculationType, int> params_ =
                        new Tuple<calculatorDelegate, EFlightSpecification, EFlightCalculationType, int>(calcDel, flightSpec, EFlightCalculationType.Main, m_CalcIndex);

                // createFlightLogProxy reads m_CalcIndex, so it must run before the increment
                // below to get this request's index.
                EFlightLogProxy flightLogProxy = createFlightLogProxy(previousFlightLog);
                lock (m_CalcResults)
                {
                    m_CalcResults.Add(m_CalcIndex, flightLogProxy);
                }

                m_BackgroundThread.Start(params_);

                // Still inside the mutex, so no other request can reuse this index.
                m_CalcIndex++;

                return flightLogProxy;
            }
            finally 
            {
                m_ThreadAccessor.ReleaseMutex();
            }
        }

        /// <summary>
        /// The proxy is bound to the current m_CalcIndex, to this calculator and to the observer
        /// registered at construction.
        /// </summary>
        protected EFlightLogProxy createFlightLogProxy(EFlightLog previousFlightLog)
        {
            return new EFlightLogProxy(previousFlightLog, this, m_CalcIndex, m_Observer);
        }

        /// <summary>
        /// Thread body for both paths: registers the current thread as Running for the account,
        /// runs the delegate under the static lock, then publishes or discards the result depending
        /// on whether a stop was requested meanwhile.
        /// </summary>
        protected void startCalculation(Object calcObj)
        {
            try
            {
                Tuple<calculatorDelegate, EFlightSpecification, EFlightCalculationType, int> parameters = calcObj as Tuple<calculatorDelegate, EFlightSpecification, EFlightCalculationType, int>;
                IAccount curAcc = parameters.Item2.User.CurrentAccount;
                // The upgradeable read lock allows checking for the account and thread entry and
                // then upgrading to write, which NoRecursion permits.
                this.m_CalculationLock.EnterUpgradeableReadLock();

                if (!m_ThreadStates.ContainsKey(curAcc))
                {
                    m_CalculationLock.EnterWriteLock();
                    m_ThreadStates.Add(curAcc, new Dictionary<int, ThreadState>());
                    m_CalculationLock.ExitWriteLock();
                }

                // ManagedThreadId values can be reused, so an existing entry is overwritten rather
                // than added twice.
                if (m_ThreadStates[parameters.Item2.User.CurrentAccount].ContainsKey(Thread.CurrentThread.ManagedThreadId))
                {
                    m_CalculationLock.EnterWriteLock();
                    m_ThreadStates[curAcc][Thread.CurrentThread.ManagedThreadId] = ThreadState.Running;
                    m_CalculationLock.ExitWriteLock();
                }
                else
                {
                    m_CalculationLock.EnterWriteLock();
                    m_ThreadStates[curAcc].Add(Thread.CurrentThread.ManagedThreadId, ThreadState.Running);
                    m_CalculationLock.ExitWriteLock();
                }
                this.m_CalculationLock.ExitUpgradeableReadLock();

                if (parameters == null)
                {
                    return;
                }

                try
                {
                    // Threaded and inline calls already created the slot; this only fills in a
                    // missing one.
                    lock (m_CalcResults)
                    {
                        if (!m_CalcResults.ContainsKey(parameters.Item4))
                        {
                            m_CalcResults.Add(parameters.Item4, null);
                        }
                    }

                    ECalculationEventArgs args = null;
                    m_CalculationLock.EnterReadLock();
                    // A stop already requested before work begins leads to the Aborted
                    // notification with a null log.
                    if (m_ThreadStates[curAcc][Thread.CurrentThread.ManagedThreadId] == ThreadState.Running)
                    {
                        m_CalculationLock.ExitReadLock();
                        EFlightLog log = null;
                        // The state is checked again after acquiring the static lock, because a
                        // newer request may have marked this thread while it waited.
                        lock (m_singleCalcLock)
                        {
                            m_CalculationLock.EnterReadLock();
                            if (m_ThreadStates[curAcc][Thread.CurrentThread.ManagedThreadId] == ThreadState.Running)
                            {
                                m_CalculationLock.ExitReadLock();
                                // Any result that is not an EFlightLog becomes null through the
                                // as-cast.
                                log = parameters.Item1.Invoke(parameters.Item2, parameters.Item3) as EFlightLog;
                            }
                            else
                            {
                                m_CalculationLock.ExitReadLock();
                            }
                        }
                        m_CalculationLock.EnterReadLock();
                        // A stop requested during the calculation discards the result without
                        // writing the slot or raising any notification.
                        if (m_ThreadStates[curAcc][Thread.CurrentThread.ManagedThreadId] == ThreadState.Running)
                        {
                            m_CalculationLock.ExitReadLock();
                            lock (m_CalcResults)
                            {
                                m_CalcResults[parameters.Item4] = log;
                            }
                            args = new ECalculationEventArgs(parameters.Item2, log, parameters.Item4);
                            base.NotifyObservers(s_CalculationEnded, args);
                        }
                        else
                        {
                            m_CalculationLock.ExitReadLock();
                        } 
                    }
                    else
                    {
                        m_CalculationLock.ExitReadLock();
                        args = new ECalculationEventArgs(parameters.Item2, null, parameters.Item4);
                        base.NotifyObservers(s_CalculationAborted, args);
                    }
                }
                catch (ASFlightErrorCalculationException ex)
                {
                    // Each failure raises Failed with a null specification and log, keeping only
                    // the index, then sends the exception to observers registered for its type.
                    ECalculationEventArgs args = new ECalculationEventArgs(null, null, parameters.Item4);
                    base.NotifyObservers(s_CalculationFailed, args);
                    SendExceptionNotification(ex);
                }
                catch (ASFlightTimeoutCalculationException tex)
                {
                    ECalculationEventArgs args = new ECalculationEventArgs(null, null, parameters.Item4);
                    base.NotifyObservers(s_CalculationFailed, args);
                    SendExceptionNotification(tex);
                }
                catch (ASFlightSettingException ex)
                {
                    ECalculationEventArgs args = new ECalculationEventArgs(null, null, parameters.Item4);
                    base.NotifyObservers(s_CalculationFailed, args);
                    SendExceptionNotification(ex);
                }
                catch (ASFlightParserException ex)
                {
                    ECalculationEventArgs args = new ECalculationEventArgs(null, null, parameters.Item4);
                    base.NotifyObservers(s_CalculationFailed, args);
                    SendExceptionNotification(ex);
                }
                catch (Exception exOutside)
                {
                    ECalculationEventArgs args = new ECalculationEventArgs(null, null, parameters.Item4);
                    base.NotifyObservers(s_CalculationFailed, args);
                    // Unrecognised exceptions are wrapped so observers registered for
                    // ASFlightLogCalculationException receive them.
                    ASFlightLogCalculationException ex = new ASFlightLogCalculationException(exOutside);

                    SendExceptionNotification(ex);
                }
                finally
                {
                    // Written under the write lock; state is set to Stopped whether the run
                    // succeeded, failed or was skipped.
                    if (m_CalculationLock.IsReadLockHeld)
                    {
                        m_CalculationLock.ExitReadLock();
                    }
                    m_CalculationLock.EnterWriteLock();
                    m_ThreadStates[curAcc][Thread.CurrentThread.ManagedThreadId] = ThreadState.Stopped;
                    m_CalculationLock.ExitWriteLock();
                }
            }
            catch (ApplicationException)
            {
                throw;
            }
            catch (ThreadAbortException e)
            {
                m_logger.Info("Background calculation aborted!", e);
            }
            finally
            {
                // An abort can land between an Enter and its Exit, so any lock still held by this
                // thread is released here.
                if (m_CalculationLock.IsWriteLockHeld)
                {
                    m_CalculationLock.ExitWriteLock();
                }
                if (m_CalculationLock.IsUpgradeableReadLockHeld)
                {
                    m_CalculationLock.ExitUpgradeableReadLock();
                }
                if (m_CalculationLock.IsReadLockHeld)
                {
                    m_CalculationLock.ExitReadLock();
                }
            }
        }

        /// <summary>
        /// Copying the handler to a local avoids a race with a subscriber detaching between the
        /// null check and the call.
        /// </summary>
        private void RaiseProgressEvent(int progress)
        {
            ProgressEventHandler handler = ProgressEvent;
            if (handler != null) handler(this, new ASProgressEventArgs(progress));
        }

        /// <summary>
        /// Waits up to five seconds for the background thread; only if it finishes are the events
        /// cleared and the observer dropped, and the progress subscription is always removed.
        /// </summary>
        public void Dispose()
        {
            if (m_BackgroundThread != null)
            {
                if (m_BackgroundThread.Join(TimeSpan.FromSeconds(5)))
                {
                    // The observer is unsubscribed here before m_Observer is cleared, so the
                    // Unsubscribe below is skipped.
                    if (m_Observer != null)
                    {
                        Unsubscribe(m_Observer);
                    }
                    // After this, CalculationEndedEventName and its siblings would dereference
                    // null.
                    s_CalculationAborted = null; //setting them to null prevents further push notification
                    s_CalculationEnded = null;
                    s_CalculationFailed = null;
                    m_Observer = null;
                }
            }
            if(m_FlightCalculator != null)
            {
                m_FlightCalculator.ProgressEvent -= HandleProgressEvent;
            }
            if(m_Observer != null)
            {
                Unsubscribe(m_Observer); 
            }
        }

        /// <summary>
        /// Uses the old method for comparing the routes
        /// </summary>
        public bool CompareRoutesOld(EFlightSpecification flightSpec, List<EFlightRoute> routes, Action<ASException> exceptionCallBack,
            EFlightCalculationType flightCalculationType, Action<Guid> routeCompareCompletedCallBack, Guid routeCompareGuid)
        {
            return m_FlightCalculator.CompareRoutesOld(flightSpec, routes, exceptionCallBack, flightCalculationType, routeCompareCompletedCallBack, routeCompareGuid);
        }
    }



    /// <summary>
    /// Base for the three calculation events; each carries its fixed event name and the calculator
    /// that raised it.
    /// </summary>
    public class ECalculationEvent : ASEvent
    {
        private EThreadedFlightCalculator m_Calculator;

        public ECalculationEvent(EThreadedFlightCalculator calculator, string eventName) : base(eventName)
        {
            m_Calculator = calculator;
        }

        public EThreadedFlightCalculator Calculator
        {
            get { return m_Calculator; }
        }
    }

    public class ECalculationEnded : ECalculationEvent
    {
        private static readonly string s_Name = "ECalculationEnded";
        public ECalculationEnded(EThreadedFlightCalculator calculator) : base(calculator, s_Name)
        {
        }
    }

    public class ECalculationFailed : ECalculationEvent
    {
        private static readonly string s_Name = "ECalculationFailed";
        public ECalculationFailed(EThreadedFlightCalculator calculator) : base(calculator, s_Name)
        {
        }
    }

    public class ECalculationAborted : ECalculationEvent
    {
        private static readonly string s_Name = "ECalculationAborted";
        public ECalculationAborted(EThreadedFlightCalculator calculator) : base(calculator, s_Name)
        {
        }
    }

    /// <summary>
    /// Failed notifications carry only the index, Aborted ones the specification and index, and
    /// Ended ones all three values.
    /// </summary>
    public class ECalculationEventArgs : EventArgs
    {
        private readonly EFlightLog m_FlightLog;
        private readonly EFlightSpecification m_FlightSpec;
        private readonly int m_CalcIndex;

        public ECalculationEventArgs(EFlightSpecification flightSpec, EFlightLog flightLog, int nCalcIdx)
        {
            m_FlightSpec = flightSpec;
            m_FlightLog = flightLog;
            m_CalcIndex = nCalcIdx;
        }

        public EFlightSpecification FlightSpec
        {
            get { return m_FlightSpec; }
        }

        public int CalcIndex
        {
            get { return m_CalcIndex; }
        }

        public EFlightLog FlightLog
        {
            get { return m_FlightLog; }
        }
    }
}
