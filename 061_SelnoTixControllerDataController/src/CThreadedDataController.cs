using System;
using System.Threading;

using ASInterfaces.UserInterfaces;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Controller.DataController
{
  public abstract class CThreadedDataController : CDataController, IDisposable
  {
    private bool hasFinishedInit = false;
    private Thread m_InitialisationThread = null;
    private Semaphore m_InitialisationSemaphore = null;
    private bool m_UseAsyncInit = false;
    private bool m_initAtConstruct = false;

    private static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(CThreadedDataController));

    protected CThreadedDataController(IUser user, bool bInitialiseAtConstruction = true, bool asyncInitialization = true) : base(user, false)
    {
      // The abstract hook runs before any field is set and before the derived constructor body, so
      // an override cannot rely on state the derived constructor sets.
      BeforeInitialization();

      m_UseAsyncInit = asyncInitialization;
      m_initAtConstruct = bInitialiseAtConstruction;

      if (bInitialiseAtConstruction)
      {
        // Synchronous loading happens here only if invokeInitialisation reports false, and a
        // failed load then aborts construction.
        if(!invokeInitialisation(asyncInitialization))
        {
          if (!initialiseData())
            throw new TypeInitializationException(typeof(CThreadedDataController).FullName, new Exception("Unable to initialise data."));

          IsInitialised = true;
        }
      }
    }

    protected abstract void BeforeInitialization();

    private object m_VarLock = new object();

    /// <summary>
    /// Gets a value indicating if underlying variables are initialising.
    /// </summary>
    public virtual bool IsInitialising
    {
      get { return m_InitialisationThread != null && m_InitialisationThread.IsAlive;  }
    }

    /// <summary>
    /// Ensure that the variables are initliased. If they are currently initialising it will block
    /// until they finish, otherwise it will invoke the initialisation process.
    /// </summary>
    /// <param name="nMilliSecondsTimeout"></param>
    /// <returns>true if data is initialised, false otherwise. </returns>
    public virtual bool dataAccess(int nMilliSecondsTimeout = -1)
    {
      // -1 is remapped, so the default wait is 10000 ms, not infinite.
      if (nMilliSecondsTimeout == -1)
        nMilliSecondsTimeout = 10000;

      // Synchronous loading at construction needs no waiting; initialiseData itself reads data
      // through here before it has finished.
      if (!m_UseAsyncInit && m_initAtConstruct)
        return IsInitialised || !hasFinishedInit;

      lock (m_VarLock)
      {
        // The first access on a controller not loaded at construction starts the background load.
        if ((m_InitialisationSemaphore == null) && !invokeInitialisation(true))
          return false;

        if (hasFinishedInit)
          return IsInitialised;
      }

      // if we havent finished init, wait on semaphore until we have.
      s_Log.Warning("Trying to access semaphore");
      if (m_InitialisationSemaphore.WaitOne(nMilliSecondsTimeout))
      {
        // Put the single count back so that every later waiter also passes.
        m_InitialisationSemaphore.Release();
        return IsInitialised;
      }

      s_Log.Warning("Semaphore access failed");
      return false;
    }

    /// <summary>
    /// Ensure that the variables are initlased. If they are currently initialising it will block
    /// until they finish, otherwise it will invoke the initialisation process.
    /// </summary>
    /// <param name="asyncInitialization">Whether to use the background thread initialization. </param>
    /// <returns>true if data is initialised, false otherwise. </returns>
    protected virtual bool invokeInitialisation(bool asyncInitialization = true)
    {
      if (!asyncInitialization)
      {
        s_Log.Info("Performing sync. init");
        // The return value stays true even if loading fails; IsInitialised carries the outcome.
        IsInitialised = initialiseData();
        hasFinishedInit = true;
        AfterInitialization();
        return true;
      }

      lock (m_VarLock)
      {
        s_Log.Info("Starting background initialization thread");
        // A semaphore already exists, so a thread is already started and no second one is created.
        if (m_InitialisationSemaphore != null)
        {
          return true;
        }
        try
        {
          // The count starts at 0, so waiters block until the worker releases it.
          m_InitialisationSemaphore = new Semaphore(0, 1);
        }
        catch (Exception e)
        {
          m_InitialisationSemaphore = null;
          throw e;
        }

        ParameterizedThreadStart start = new ParameterizedThreadStart(threadedInitialisation);
        m_InitialisationThread = new Thread(start);
        m_InitialisationThread.Name = "InitThread[" + GetType().Name + "]";
        m_InitialisationThread.Start(this);
        return true;
      }
    }

    /// <summary>
    ///  This method is called when the thread is started.
    ///  It calls initialiseData, and releases the Semaphore.
    /// </summary>
    protected virtual void threadedInitialisation(Object o)
    {
      try
      {
        IsInitialised = initialiseData();
      }
      catch (Exception e)
      {
        s_Log.Warning("Background initialisation failed: " + e.Message);
        IsInitialised = false;
        return;
      }
      finally
      {
        // This runs in finally so waiters are freed even if initialiseData throws.
        m_InitialisationSemaphore.Release();
        // This ones used to decide how to treat the data - so only assign and check it within the lock.
        lock (m_VarLock)
        {
          hasFinishedInit = true;
        }
      }

      // This runs after waiters are released, so it can overlap with data access, and it is
      // skipped when initialiseData throws.
      AfterInitialization();
    }

    protected virtual void AfterInitialization()
    {
    }

    #region IDispose
    /// <summary>
    /// Dispose Pattern
    /// </summary>
    /// <param name="disposing"></param>
    protected virtual void Dispose(bool disposing)
    {
      if (disposing)
      {
        m_InitialisationSemaphore?.Dispose();
      }
    }

    public void Dispose()
    {
      Dispose(disposing: true);
      GC.SuppressFinalize(this);
    }

    #endregion
  }
}
