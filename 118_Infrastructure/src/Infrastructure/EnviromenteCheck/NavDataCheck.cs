/*
 * Requires at least one installed NAV2 data set that is valid at a fixed date. If CheckLegacyData
 * is set, it also requires a non-empty legacy directory for the newest of those sets. The date is
 * fixed at construction and shared with NavConnectionCheck through the protected field. Repair is
 * not offered.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using ASInterfaces.UserInterfaces;
using Infrastructure.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Infrastructure.EnviromenteCheck
{
  public class NavDataCheck : IEnviromenteCheck
  {
    protected DateTime m_ValidAt;
    public NavDataCheck()
    {
      // DateTime.Now is local time taken once, so a check built earlier and run later still tests
      // against its construction time.
      m_ValidAt = DateTime.Now;
    }

    public NavDataCheck( DateTime validAt )
    {
      m_ValidAt = validAt;
    }

    /// <summary>
    /// This is false unless set, so the legacy test is opt-in.
    /// </summary>
    public bool CheckLegacyData { get; set; }

    public virtual EnvoirementCheckResult CheckEnvironment()
    {
      EnvoirementCheckResult result = new EnvoirementCheckResult();
      List<INAVDataSet> allValid = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data().GetAllValidNavDataSets( m_ValidAt ).ToList();
      // With no valid set, the method returns at once with code 100 and the legacy test is
      // skipped.
      if ( allValid.Any() == false )
      {
        result.AddEntry( new EnvoirementCheckEntry() { ErrorCode = 100, Severity = SeverityLevel.Error, UserMessage = "No valid NAV data installed" } );
        return result;
      }

      if ( CheckLegacyData )
      {
        // The newest set is picked by CreateDate, because the valid list is not sorted here.
        INAVDataSet lastNAV = allValid.OrderByDescending( n => n.CreateDate ).First();
        ASDirectory legacyNavPath = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetLegacyNavPath( lastNAV );
        // An unreachable or absent directory gives 110. An existing one with no files directly
        // inside gives 111, since Directory.GetFiles does not look into subdirectories. Both codes
        // share the same message, so only the code tells them apart.
        if ( legacyNavPath.IsAvailable == false || legacyNavPath.Exists == false )
        {
          result.AddEntry( new EnvoirementCheckEntry() { ErrorCode = 110, Severity = SeverityLevel.Error, UserMessage = "Legacy NAV data missing" } );
        }
        else if ( System.IO.Directory.GetFiles( legacyNavPath.Path ).Any() == false )
        {
          result.AddEntry( new EnvoirementCheckEntry() { ErrorCode = 111, Severity = SeverityLevel.Error, UserMessage = "Legacy NAV data missing" } );
        }
      }

      return result;
    }

    public EnvoirementCheckResult RepairEnvironment()
    {
      throw new NotSupportedException();
    }
  }
}
