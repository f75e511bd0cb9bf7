/*
 * Runs one execution of the migration tool. For an install that is not a live update, the
 * constructor parses the arguments, loads the migration file, applies its options, creates the
 * rollback log and makes sure the executed-subscripts folder exists. RunMigration then chooses
 * live update, rollback, cleanup or install. Actions running during install call back into Lock,
 * Unlock and the executed-file helpers, and locks are released when install ends. Dispose saves
 * the rollback log when this run recorded actions and was not itself a rollback, then disposes the
 * log. Errors are written to the log before being rethrown.
 */
using SelnoTix.Setup.MigrationTool.Threading;
using System;
using System.IO;

namespace SelnoTix.Setup.MigrationTool
{
    public class FMigrationHandler: IDisposable
    {
        FMigrationLoader m_actions;
        FMigrationArgs m_args;
        FMigrationLog m_errorLog;
        FMigrationRollback m_rollback;
        FLockCollection m_locks;
        string m_executedFilesFolder;

        public FMigrationHandler(string executablePath, string[] args)
        {
            // The lock collection is created before anything that can throw, so install's finally
            // block always has it.
            m_locks = new FLockCollection();
            try
            {
                m_args = new FMigrationArgs(executablePath, args);
            }
            catch (Exception ex)
            {
                Exception newException = new Exception(string.Format("Error while isolating arguments for MigrationTool: {0}", ex.Message));
                // Here m_args is still null, so Log falls back to the default log file with
                // replace on.
                HandleException(newException);
                throw newException;
            }
            if (m_args.Install && !m_args.LiveUpdate)
            {
                try
                {
                    m_actions = new FMigrationLoader(this);
                    m_actions.LoadMigrationFile(m_args.ParameterFileName, true);
                    // The rollback log starts with the command-line enabled flag and is updated
                    // below, because the options can set RollbackDisabled.
                    m_rollback = new FMigrationRollback(m_args.RollBackEnabled);
                    if (m_actions.Options != null)
                    {
                        // SetOptions runs before the first use of Log below, so the LogFilename
                        // and ReplaceLogFile options decide which file the log opens.
                        m_args.SetOptions(m_actions.Options, m_actions.Parameters);
                        m_rollback.Enabled = m_args.RollBackEnabled;
                    }
                    if (m_args.ExecutedSubscriptsFolder != "")
                    {
                        m_executedFilesFolder = m_args.ExecutedSubscriptsFolder;
                    }
                    else
                    {
                        m_executedFilesFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\SelnoTix\\MigrationTool\\ExecutedSubScripts";
                    }
                    // CreateDirectory does nothing if the folder already exists.
                    Directory.CreateDirectory(m_executedFilesFolder);
                    Log.AddCompleted(string.Format("Migration file loaded: '{0}'", m_args.ParameterFileName));
                }
                catch (Exception ex)
                {
                    Exception newException = new Exception(string.Format("Error while initializing MigrationTool: {0}", ex.Message));
                    HandleException(newException);
                    throw newException;
                }
            }
        }

        public FMigrationLog Log {
            get
            { 
                // The log is created on first use, and that first call fixes its file and replace
                // mode for the rest of the run.
                if (m_errorLog == null)
                {
                    string logFile = FMigrationArgs.DefaultLogFilename;
                    bool replace = true;
                    if (m_args != null)
                    {
                        logFile = m_args.LogFilename;
                        replace = m_args.ReplaceLogFile;
                    }
                    m_errorLog = new FMigrationLog(logFile, replace);
                }
                return m_errorLog;
            }
        }

        private void HandleException(Exception error)
        {
            Log.AddError(error.Message);
        }

        public FMigrationArgs Arguments
        {
            get
            {
                return m_args;
            }
        }

        public FMigrationRollback RollbackLog
        {
            get
            {
                return m_rollback;
            }
        }

        public void RunMigration()
        {
            try
            {
                if (m_args.LiveUpdate)
                {
                    // When args come from Environment.GetCommandLineArgs, index 1 is the first
                    // argument after the executable. With fewer than two arguments this throws,
                    // and the error is logged by the outer catch.
                    LiveUpdateHandler liveUpdate = new LiveUpdateHandler(m_args.Args[1]);
                    liveUpdate.RunLiveUpdate();
                    return;
                }
                if (m_args.RollBack)
                {
                    rollback();
                }
                else if (m_args.CleanUp)
                {
                    // Cleanup on its own does not roll back. It loads the saved rollback log from
                    // file and deletes that log's backup folder.
                    FMigrationRollback rollbackLog = FMigrationRollback.DeserializeFromXml(m_args.RollbackXmlFile);
                    cleanUp(rollbackLog);
                }
                else
                {
                    try
                    {
                        install();
                    }
                    catch (Exception)
                    {
                        if (m_args.RollBackOnError)
                        {
                            // The rollback log of this run is still in memory; the file is written on Dispose.
                            Log.AddCompleted("Rollback running");
                            // If RollBack itself throws, that exception leaves here in place of
                            // the install error.
                            m_rollback.RollBack();
                            Log.AddCompleted("Rollback completed");
                        }
                        throw;
                    }
                }
            }
            catch (Exception exc)
            {
                HandleException(exc);
                throw;
            }
        }

        private bool install()
        {
            bool success = false;
            try
            {
                ExecuteActions(m_actions.Actions);
                Log.AddCompleted("Install completed");
                if (m_args.CleanUp)
                {
                    cleanUp(m_rollback);
                }
                success = true;
            }
            catch (System.Reflection.TargetInvocationException ex)
            {
                // Errors from reflection-invoked code arrive wrapped, so the inner exception is
                // rethrown to keep the real error in the log.
                throw ex.InnerException;
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                // Locks are released whether install succeeds or fails, and this happens before
                // RunMigration starts any automatic rollback.
                m_locks.Dispose();
            }
            return success;
        }

        private void rollback()
        {
            Log.AddCompleted("Rollback initializing");
            FMigrationRollback rollbackLog = FMigrationRollback.DeserializeFromXml(m_args.RollbackXmlFile);
            Log.AddCompleted("Rollback running");
            rollbackLog.RollBack();
            Log.AddCompleted("Rollback completed");
            if (m_args.CleanUp)
            {
                cleanUp(rollbackLog);
            }
        }

        private void cleanUp(FMigrationRollback rollbackLog)
        {
            rollbackLog.DeleteBackup();
            Log.AddCompleted("Cleanup completed");
        }

        public void ExecuteActions(FXmlActionList actions)
        {
            foreach (FXmlAction action in actions)
            {
                try
                {
                    action.Execute();
                }
                catch (Exception error)
                {
                    string errorString = string.Format("Error while running action '{0}': {1}", action.ToString(), error.ToString());
                    // An action marked TerminateOnError stops the whole list, with the original
                    // exception as the inner one. Other failures are only logged and the loop goes
                    // on. LoadMigrationFile with terminateOnError true, as the constructor calls
                    // it, sets this flag on the loaded actions.
                    if (action.TerminateOnError)
                    {
                        throw new Exception(errorString, error);
                    }
                    Log.AddError(errorString);
                }
            }
        }

        #region IDisposable implementation
        public void Dispose()
        {
            try
            {
                // A rollback run does not save, so the log it just replayed is not overwritten. An
                // empty log is not saved either.
                if (m_args.RollBackEnabled && m_rollback != null && !m_args.RollBack && m_rollback.Actions.Count > 0)
                {
                    m_rollback.SerializeToXml(m_args.RollbackXmlFile);
                }
            }
            catch (Exception ex)
            {
                // A failure while saving is only logged, so Dispose still goes on to dispose the
                // log.
                if (m_errorLog != null)
                    m_errorLog.AddError(ex.Message);
            }
            if (m_errorLog != null)
            {
                m_errorLog.Dispose();
            }
        }
        #endregion

       internal void Lock(ILock lockObject)
        {
            m_locks.WaitOneAndAdd(lockObject);
        }

        internal void Unlock(string name)
        {
            m_locks.Unlock(name);
        }

        string getNameOfExecuted(string filenameExecuting)
        {
            // Only the file name is kept, so scripts with the same name in different folders share
            // one executed record.
            return Path.Combine(m_executedFilesFolder, Path.GetFileName(filenameExecuting));
        }

        /// <summary>
        /// A script counts as executed when a copy with the same name exists in the executed folder
        /// and has the same last write time. Editing the script therefore makes it run again.
        /// </summary>
        internal bool IsMigrationFileExecuted(String filename)
        {
            if (!File.Exists(getNameOfExecuted(filename)))
                return false;
            FileInfo fileNew = new FileInfo(filename);
            FileInfo fileOld = new FileInfo(getNameOfExecuted(filename));
            return fileNew.LastWriteTime.Equals(fileOld.LastWriteTime);
        }

        internal void SetMigrationFileExecuted(string filename)
        {
            string nameOfExecuted = getNameOfExecuted(filename);
            // The old copy is deleted first because File.Copy without overwrite throws when the
            // target exists.
            if (File.Exists(nameOfExecuted))
            {
                File.Delete(nameOfExecuted);
            }
            File.Copy(filename, nameOfExecuted);
        }
    }
}
