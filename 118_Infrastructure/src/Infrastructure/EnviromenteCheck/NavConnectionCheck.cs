/*
 * Extends NavDataCheck by trying to open a SQL connection to an installed NAV2 data set that is
 * valid at the check date. The base checks run first, and the connection is only tried if they
 * leave the result executable. The newest valid set is tried first. If it fails, older valid sets
 * are tried newest first until one opens, and then the earlier errors are replaced by warning 107.
 * The outcome is written onto each set tried through CanConnect, LastConnectTime and
 * LastConnectError.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using Infrastructure.Interfaces;
using System;
using System.Data;
using System.Data.SqlClient;
using System.Linq;

namespace Infrastructure.EnviromenteCheck
{
  public class NavConnectionCheck : NavDataCheck
  {
    /// <summary>
    /// One logger is shared by all instances and used for the timeout and fallback diagnostics.
    /// </summary>
    private static ASLog s_Log = ASLogManager.Instance.GetLogger( typeof( NavConnectionCheck ) );

    public NavConnectionCheck()
    {
    }

    /// <summary>
    /// validAt is handed to the base class, which stores it in m_ValidAt for both the base checks
    /// and the set lookups here.
    /// </summary>
    public NavConnectionCheck( DateTime validAt )
      : base( validAt )
    {
    }

    public override EnvoirementCheckResult CheckEnvironment()
    {
      EnvoirementCheckResult result = base.CheckEnvironment();

      // Skipping the connection when the base checks failed keeps code 100, 110 or 111 as the only
      // findings.
      if ( result.CanExecute )
        CheckNavData( result );

      return result;
    }

    private void CheckNavData( EnvoirementCheckResult result )
    {
      // Returns without adding entries if the result already holds an entry of Error severity or
      // above.
      if ( !result.CanExecute )
        return;

      bool isValid = false;
      INAVDataSets navData = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data();
      // A null set collection and an empty valid list both give code 105 and stop, without trying
      // the fallback.
      if ( navData == null )
      {
        result.AddEntry( new EnvoirementCheckEntry() { ErrorCode = 105, Severity = SeverityLevel.Error, UserMessage = "No NAV2 Data found" } );
        return;
      }

      System.Collections.Generic.IEnumerable<INAVDataSet> allValid = navData.GetAllValidNavDataSets( m_ValidAt );
      if ( allValid == null || !allValid.Any() )
      {
        result.AddEntry( new EnvoirementCheckEntry() { ErrorCode = 105, Severity = SeverityLevel.Error, UserMessage = "No valid NAV2 Data found" } );
        return;
      }

      // Takes the last set in the order GetAllValidNavDataSets returns; the fallback below orders
      // by CreateDate instead.
      INAVDataSet lastNAVData = allValid.Last();
      try
      {
        string connectionString = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetNAV2ConnectionString( lastNAVData, null, true );
        CheckConnectionString( result, connectionString, "NAV" );
        // Success means no entry anywhere in the result has a code from 101 to 109. The bounds are
        // exclusive, so codes 100, 110 and 111 would not count.
        if ( result.Result.Any( e => e.ErrorCode > 100 && e.ErrorCode < 110 ) == false )
        {
          isValid = true;
          // CanConnect and LastConnectTime are set only on success; the catch blocks below record
          // LastConnectError alone.
          lastNAVData.CanConnect = true;
          lastNAVData.LastConnectTime = DateTime.UtcNow;
        }
      }
      catch ( SelnoTix.Domain.Configurations.Exceptions.ASMissingDatabaseException e ) {
        result.AddEntry( new EnvoirementCheckEntry() { ErrorCode = 105, Severity = SeverityLevel.Error, UserMessage = "The NAV database is installed in the system, but the database file could not be found" } );
        lastNAVData.LastConnectError = e.ToString();
      }
      catch ( SelnoTix.Domain.Configurations.Exceptions.ASInvalidConnectionStringException e )
      {
        AddInvalidConnectionStringEntry( result, "NAV" );
        lastNAVData.LastConnectError = e.ToString();
      }
      catch ( Exception e )
      {
        result.AddEntry( new EnvoirementCheckEntry() { ErrorCode = 105, Severity = SeverityLevel.Error, UserMessage = "An exception occurred trying to connect to the NAV database" } );
        lastNAVData.LastConnectError = e.ToString();
      }

      // Any failure on the newest set, whether reported as an entry or thrown, leads to the
      // older-set fallback.
      if ( !isValid )
        CheckPreviousNavData( result, lastNAVData );
    }

    /// <summary>
    /// currentNavData is the newest set, which has already failed. It is excluded by Name, so any
    /// other set sharing that name is skipped too.
    /// </summary>
    private void CheckPreviousNavData( EnvoirementCheckResult result, INAVDataSet currentNavData )
    {
      // The newest data set's errors stay in the result; an older one that connects replaces them with warning 107.
      // Candidates are ordered newest first, excluding the one that already failed. The loop stops
      // at the first that connects.
      var navDataList = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data().GetAllValidNavDataSets( m_ValidAt ).Where( n => n.Name != currentNavData.Name )
        .OrderByDescending( n => n.CreateDate );
      foreach ( INAVDataSet navData in navDataList )
      {
        try
        {
          s_Log.DebugFormat( "Try connecting with NAV: {0}", navData.Name );
          string navConString = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetNAV2ConnectionString( navData, null, true );
          // Counting first lets the test below look only at this attempt's entries, because the
          // newest set's errors are still in the result.
          int entriesBefore = result.Result.Count();
          CheckConnectionString( result, navConString, "NAV" );
          // As for the newest set, a failed connection is an entry 101 to 109, not an exception.
          if ( result.Result.Skip( entriesBefore ).Any( e => e.ErrorCode > 100 && e.ErrorCode < 110 ) )
            continue;
          // Clear drops the errors of every earlier attempt, not only the newest set's, so a
          // success leaves warning 107 as the only entry.
          result.Clear();

          navData.CanConnect = true;
          navData.LastConnectTime = DateTime.UtcNow;
          result.AddEntry( new EnvoirementCheckEntry() { ErrorCode = 107, Severity = SeverityLevel.Warning, UserMessage = "The NAV database used by the system is not the latest released for this cycle" } );
          break;
        }
        catch ( SelnoTix.Domain.Configurations.Exceptions.ASMissingDatabaseException e ) {
          result.AddEntry( new EnvoirementCheckEntry() { ErrorCode = 105, Severity = SeverityLevel.Error, UserMessage = "The NAV database is installed in the system, but the database file could not be found" } );
          // A failed older set also gets LastConnectTime stamped. Entries from failed older sets
          // stay in the result, so if none connects, the result lists the errors of every attempt.
          navData.LastConnectTime = DateTime.UtcNow;
          navData.LastConnectError = e.ToString();
        }
        catch ( SelnoTix.Domain.Configurations.Exceptions.ASInvalidConnectionStringException e )
        {
          AddInvalidConnectionStringEntry( result, "NAV" );
          navData.LastConnectTime = DateTime.UtcNow;
          navData.LastConnectError = e.ToString();
        }
        catch ( Exception e )
        {
          result.AddEntry( new EnvoirementCheckEntry() { ErrorCode = 105, Severity = SeverityLevel.Error, UserMessage = "An exception occurred trying to connect to the NAV database" } );
          navData.LastConnectTime = DateTime.UtcNow;
          navData.LastConnectError = e.ToString();
        }
      }
    }

    /// <summary>
    /// Validates the string by parsing it with SqlConnectionStringBuilder, adding 101 instead of
    /// connecting when the parse throws. It then opens a connection with up to three attempts.
    /// Every failure becomes an entry rather than an exception, and a successful Open returns with
    /// no entry added. The using block disposes the connection on every exit.
    /// </summary>
    private static void CheckConnectionString( EnvoirementCheckResult result, string connectionString, string dbName )
    {
      bool badCon = false;
      try
      {
        SqlConnectionStringBuilder conSettings = new SqlConnectionStringBuilder( connectionString );
      }
      catch ( Exception )
      {
        badCon = true;
        AddInvalidConnectionStringEntry( result, dbName );
      }

      if ( !badCon )
      {
        SqlConnectionStringBuilder conSettings = new SqlConnectionStringBuilder( connectionString );
        using ( SqlConnection sqlconnection = new SqlConnection( conSettings.ConnectionString ) )
        {
          int iRetryAttempts = 3;
          // Worked example: three timeouts log only a warning at i = 0 and i = 1. At i = 2, i + 1
          // == 3 holds, so code 104 is added and the loop ends.
          for ( int i = 0; i < iRetryAttempts; i++ )
          {
            try
            {
              sqlconnection.Open();
              return;
            }
            catch ( SqlException sex )
            {
              // An error Number of -2 is a timeout. Only timeouts are retried, and an
              // entry is added only after the third attempt fails.
              if ( sex.Number == ( -2 ) )
              {
                s_Log.Warning( "SQL timeout encountered", sex );
                if ( i + 1 == iRetryAttempts )
                  result.AddEntry( new EnvoirementCheckEntry() { ErrorCode = 104, Severity = SeverityLevel.Error, UserMessage = "SQL server timeout error - Unable to initialize a connection to the " + dbName + " SQL database" } );
              }
              else
              {
                // The message carries the exception's ErrorCode, not the Number tested for
                // timeouts above, and no retry follows.
                result.AddEntry( new EnvoirementCheckEntry() { ErrorCode = 103, Severity = SeverityLevel.Error, UserMessage = "SQL connection error: " + sex.ErrorCode + " - Unable to initialize a connection to the " + dbName + " SQL database" } );
                return;
              }
            }
            catch ( Exception excep )
            {
              // Any non-SQL failure is logged as critical and stops the attempts with code 102.
              s_Log.CriticalError( "Error connecting to db: " + dbName, excep );
              result.AddEntry( new EnvoirementCheckEntry() { ErrorCode = 102, Severity = SeverityLevel.Error, UserMessage = "Unknown error - Unable to initialize a connection to the " + dbName + " SQL database" } );
              return;
            }
          }
        }
      }
    }

    /// <summary>
    /// Code 101 is used both for parse failures and for ASInvalidConnectionStringException. For
    /// "NAV" the message reads "NAV SQL connection string is invalid".
    /// </summary>
    private static void AddInvalidConnectionStringEntry( EnvoirementCheckResult result, string dbName )
    {
      result.AddEntry( new EnvoirementCheckEntry() { ErrorCode = 101, Severity = SeverityLevel.Error, UserMessage = dbName + " SQL connection string is invalid" } );
    }
  }
}
