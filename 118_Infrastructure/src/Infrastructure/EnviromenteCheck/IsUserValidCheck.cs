/*
 * Checks that at least one user is installed, that a user was given, and that the settings' user
 * check accepts that user against the installed list. The three tests run independently and none
 * returns early, so one call can add codes 10, 20 and 30 together. Repair is not offered.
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
  public class IsUserValidCheck : IEnviromenteCheck
  {
    public IUser User { get; private set; }

    public IsUserValidCheck( IUser user )
    {
      User = user;
    }

    public EnvoirementCheckResult CheckEnvironment()
    {
      EnvoirementCheckResult result = new EnvoirementCheckResult();

      if ( ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers().Any() == false )
      {
        result.AddEntry( new EnvoirementCheckEntry()
        {
          Severity = SeverityLevel.Critical,
          ErrorCode = 10,
          UserMessage = "Unable to find any active CrewBriefing users configured on this machine"
        } );
      }

      // A null user does not stop the method; it is still handed to PerformUserCheck below.
      if ( User == null )
      {
        result.AddEntry( new EnvoirementCheckEntry()
        {
          Severity = SeverityLevel.Critical,
          ErrorCode = 20,
          UserMessage = "User is not set"
        } );
      }

      // The installed list is fetched again here rather than reused from the first test.
      ICollection<IUser> userList = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers();
      IUserCheckResult userCheckResult = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.PerformUserCheck( userList, User );
      if ( userCheckResult.UserCheckSucceeded == false )
      {
        // The text for code 30 is built by the settings from the check result.
        result.AddEntry( new EnvoirementCheckEntry()
        {
          Severity = SeverityLevel.Critical,
          ErrorCode = 30,
          UserMessage = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetUserCheckErrorMessage( userCheckResult )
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
