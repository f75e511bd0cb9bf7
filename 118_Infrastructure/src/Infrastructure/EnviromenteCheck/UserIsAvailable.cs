/*
 * Reports a critical code 10 entry when the settings list no installed users and returns an empty
 * result otherwise; repair is not offered.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using ASInterfaces.UserInterfaces;
using Infrastructure.Interfaces;
using System;
using System.Linq;

namespace Infrastructure.EnviromenteCheck
{
  public class UserIsAvailable : IEnviromenteCheck
  {
    public EnvoirementCheckResult CheckEnvironment()
    {
      EnvoirementCheckResult result = new EnvoirementCheckResult();

      // This is the same test and code as the first test in IsUserValidCheck, for callers that
      // need no specific user.
      if ( ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers().Any() == false )
      {
        result.AddEntry( new EnvoirementCheckEntry()
        {
          Severity = SeverityLevel.Critical,
          ErrorCode = 10,
          UserMessage = "Unable to find any active CrewBriefing users configured on this machine"
        } );
      }
      return result;
    }

    public EnvoirementCheckResult RepairEnvironment()
    {
      throw new NotSupportedException();
    }
  }
}
