/*
 * Checks the CSV data of the user passed at construction, and can ask the application settings to
 * repair it. CheckEnvironment first requires the shared data directory. It then sorts the
 * integrity findings into manual-repairable and auto-repairable ones and adds at most one entry.
 * That entry's ShouldRequestRepair flag tells the caller whether calling RepairEnvironment is
 * worthwhile. RepairEnvironment runs the settings' repair and turns any non-empty returned text
 * into a code 202 entry. With no user, both methods return an empty result.
 */
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using ASInterfaces.UserInterfaces;
using Infrastructure.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Infrastructure.EnviromenteCheck
{
  public class IsCSVDataValidCheck : IEnviromenteCheck
  {
    public IUser User { get; private set; }

    public IsCSVDataValidCheck( IUser user )
    {
      User = user;
    }

    public EnvoirementCheckResult CheckEnvironment()
    {
      EnvoirementCheckResult result = new EnvoirementCheckResult();

      // A null user is not reported here; the result stays empty and so passes.
      if ( User != null )
      {
        //We will not be able to run without a sharedDataDir. 
        //No need to investigate further. Just return the results. 
        ISharedDataDirCheckResult sharedDataDirResult = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.PerformSharedDataDirCheck( User );
        // The settings' own error message is passed on to the user unchanged as the code 200 text.
        if ( sharedDataDirResult.SharedDataDirCheckSucceeded == false )
        {
          result.AddEntry( new EnvoirementCheckEntry()
          {
            Severity = SelnoTix.Utility.ASErrorHandling.SeverityLevel.Critical,
            ErrorCode = 200,
            UserMessage = sharedDataDirResult.ErrorMessage

          } );

          return result;
        }     


        //If the CSVData Contain an error we cannot start.
        List< CSVIntegrityResult > csvDataIntegrityResult = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.ExecuteCSVIntegrityCheck( User );

        // Findings with any other severity are not reported by this check.
        CSVIntegrityResult[] errorResults = csvDataIntegrityResult.Where( x => x.Severity == SelnoTix.Foundation.PelroVo.Enums.CSVIntegrityEnum.ErrorsManualRepairable ).ToArray();
        CSVIntegrityResult[] recoverableErrorResults = csvDataIntegrityResult.Where( x => x.Severity == SelnoTix.Foundation.PelroVo.Enums.CSVIntegrityEnum.ErrorsAutoRepairable ).ToArray();

        // Manual-repairable errors take precedence: if both kinds exist, only the manual ones are
        // listed and no repair is requested.
        if ( errorResults.Any() )
        {
          // The text is a header formatted with the account name, then one line per finding, then
          // a restart request, all joined by Environment.NewLine.
          string error =
            string.Format( TextResources.CSVIntegrityErrorNeedsManualRepairHeader, User.CurrentAccount.Name ) + Environment.NewLine +
            string.Join( Environment.NewLine, errorResults.Select( x => x.Message ) ) + Environment.NewLine +
            TextResources.PleaseRestartPPS8OnceChangesAreMade;

          result.AddEntry( new EnvoirementCheckEntry()
          {
            Severity = SelnoTix.Utility.ASErrorHandling.SeverityLevel.Critical,
            ErrorCode = 201,
            ShouldRequestRepair = false,
            UserMessage = error
          } );
        }
        else if ( recoverableErrorResults.Any() )
        {
          // This uses the same layout without the restart line. Here the entry asks the caller to
          // request a repair, which leads to RepairEnvironment.
          string error =
            string.Format( TextResources.CSVIntegrityErrorNeedsRepairHeader, User.CurrentAccount.Name ) + Environment.NewLine +
            string.Join( Environment.NewLine, recoverableErrorResults.Select( x => x.Message ) );

          result.AddEntry( new EnvoirementCheckEntry()
          {
            Severity = SelnoTix.Utility.ASErrorHandling.SeverityLevel.Critical,
            ErrorCode = 201,
            ShouldRequestRepair = true,
            UserMessage = error
          } );
        }
      }

      return result;
    }

    public EnvoirementCheckResult RepairEnvironment()
    {
      EnvoirementCheckResult result = new EnvoirementCheckResult();

      if ( User != null )
      {
        string integrityRepairingResult = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.ExecuteIntegrityRepairing( User );
        // A null or empty return is taken as a successful repair and leaves the result empty.
        if ( !string.IsNullOrEmpty(integrityRepairingResult) )
        {
          // The account name is argument {1} and the repair text is {0}, so the repair text closes
          // the message after the account line.
          string userMessage = string.Format(  "PPS8 configuration is incomplete.\nError occurred during integritycheck of account '{1}'.\n\r{0}", integrityRepairingResult, User.CurrentAccount.Name );

          result.AddEntry( new EnvoirementCheckEntry()
          {
            Severity = SelnoTix.Utility.ASErrorHandling.SeverityLevel.Critical,
            ErrorCode = 202,
            UserMessage = userMessage
          } );
        }
      }
      return result;
    }
  }
}
