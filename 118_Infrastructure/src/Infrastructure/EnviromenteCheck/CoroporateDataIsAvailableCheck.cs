/*
 * Checks that the account's shared data directory and its Assets, GIS and Configuration
 * subdirectories can be reached, adding an Error entry for each one that can't. The three flags
 * come from the constructor or are set later through the properties. They are read only when
 * CheckEnvironment runs, and they switch the subdirectory tests on or off. The shared directory
 * itself is tested on every call. Repair is not offered.
 */
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using ASInterfaces.UserInterfaces;
using Infrastructure.Interfaces;
using System;

namespace Infrastructure.EnviromenteCheck
{
  public class CoroporateDataIsAvailableCheck : IEnviromenteCheck
  {
    private IAccount m_Account;

    public CoroporateDataIsAvailableCheck( IAccount account, bool checkGIS = true, bool checkAssets = true, bool checkConfig = true )
    {
      m_Account = account;
      CheckGIS = checkGIS;
      CheckAssets = checkAssets;
      CheckConfig = checkConfig;
    }

    public bool CheckGIS { get; set; }
    public bool CheckConfig { get; set; }
    public bool CheckAssets { get; set; }

    public EnvoirementCheckResult CheckEnvironment()
    {
      EnvoirementCheckResult result = new EnvoirementCheckResult();
      // The subdirectory objects are built before the root's availability is known, but they are
      // only queried when the root can be reached.
      ASDirectory sharedDir = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir( m_Account );
      ASDirectory assetsRoot = new ASDirectory( sharedDir, "Assets", false );
      ASDirectory gisRoot = new ASDirectory( sharedDir, "GIS", false );
      ASDirectory configurationRoot = new ASDirectory( sharedDir, "Configuration", false );

      // An unreachable root yields only code 200 and skips the subdirectory tests, which would
      // otherwise add 201 to 203 for the same cause. With all flags on and only GIS missing, the
      // result holds one entry, 202.
      if ( !sharedDir.IsAvailable )
        result.AddEntry( new EnvoirementCheckEntry() { ErrorCode = 200, Severity = SeverityLevel.Error, UserMessage = "Coroporate data could not be accessed" } );
      else
      {
        if ( CheckAssets && !assetsRoot.IsAvailable )
          result.AddEntry( new EnvoirementCheckEntry() { ErrorCode = 201, Severity = SeverityLevel.Error, UserMessage = "Assets data in coroporate data could not be accessed" } );

        if ( CheckGIS && !gisRoot.IsAvailable )
          result.AddEntry( new EnvoirementCheckEntry() { ErrorCode = 202, Severity = SeverityLevel.Error, UserMessage = "GIS data in coroporate data could not be accessed" } );

        if ( CheckConfig && !configurationRoot.IsAvailable )
          result.AddEntry( new EnvoirementCheckEntry() { ErrorCode = 203, Severity = SeverityLevel.Error, UserMessage = "Configuration data in coroporate data could not be accessed" } );
      }
      return result;
    }


    public EnvoirementCheckResult RepairEnvironment()
    {
      throw new NotSupportedException();
    }
  }
}
