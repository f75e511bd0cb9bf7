/*
 * Works out how a stored company route moves between new, valid and error states after a
 * validation run, then writes that move back onto the route. Callers first pass the route, the
 * validation result and a NAV data set to GetValidationState. They then hand the returned state,
 * with the same route and result and a NAV data set, to UpdateRouteBasedOnValidationState. That
 * method changes the route's distance, error text, failed flags, NAV cycle name and validity dates
 * in place.
 */
#region

using System;
using System.Linq;
using SelnoTix;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.LogicInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;

#endregion

namespace SelnoTix.Domain.ASRoute
{
  public class CompanyRouteValidationStateHandler
  {
    public static CompanyRouteValidateStates GetValidationState(ClsRouteListItem route, IValidationResult validationResult, INAVDataSet currentNavCycle)
    {
      // True when any installed NAV data set has the same name as currentNavCycle, so a null
      // currentNavCycle throws here. Only the name is tested, not whether that data set is the
      // most recent one.
      bool isCurrentNavCycle = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data().GetAllNAVDataSets().Any(n => n.Name.Equals(currentNavCycle.Name));

      CompanyRouteValidateStates currentState = CompanyRouteValidateStates.None;

      // Only valid if the route types state that it is and the validation result verifies this.
      bool validatedRouteIsValid = (validationResult != null ? validationResult.IsValid == true : false);
      // See is the ValidForNavCycle is empty
      if (string.IsNullOrEmpty(route.ValidForNAVCycle) &&
          (route.Failed == null || route.Failed == false))
      {
        // An empty ValidForNAVCycle with Failed null or false counts as a never-validated route. A
        // null validation result counts as invalid, so it gives NewToError.
        currentState = validatedRouteIsValid ? CompanyRouteValidateStates.NewToValid : CompanyRouteValidateStates.NewToError;
      }
      else if (route.Failed == false)
      {
        // Reached when the cycle name is set and Failed is false, meaning the route was valid
        // before.
        currentState = validatedRouteIsValid ? CompanyRouteValidateStates.ValidToValid : CompanyRouteValidateStates.ValidToError;
      }
      else if (route.Failed == true & isCurrentNavCycle)
      {
        // A failed route only takes the Error transitions when the NAV cycle passed in is
        // installed.
        currentState = validatedRouteIsValid ? CompanyRouteValidateStates.ErrorToValid : CompanyRouteValidateStates.ErrorToError;
      }
      else if (!string.IsNullOrEmpty(route.ValidForNAVCycle))
      {
        // Covers a failed route whose cycle is not installed, and a route with Failed null and a
        // cycle name set; both are treated as new.
        currentState = validatedRouteIsValid ? CompanyRouteValidateStates.NewToValid : CompanyRouteValidateStates.NewToError;
      }
      else
      {
        // Only left case: Failed is true, ValidForNAVCycle is empty and the cycle is not
        // installed, which gives NewToError whatever the result says.
        currentState = CompanyRouteValidateStates.NewToError;
      }

      return currentState;
    }

    /// <summary>
    /// Every branch reads validationResult, so it must not be null here, even though
    /// GetValidationState accepts null. Every branch except default also reads navDataSet.
    /// </summary>
    public static void UpdateRouteBasedOnValidationState(CompanyRouteValidateStates currentValidateState, ClsRouteListItem route, IValidationResult validationResult, INAVDataSet navDataSet)
    {
      switch (currentValidateState)
      {
        case CompanyRouteValidateStates.NewToValid:

          // Math.Round with no mode rounds half to even, so 1234.5 becomes 1234 and 1235.5 becomes
          // 1236.
          route.Dist = Math.Round(validationResult.RouteDistance, 0);
          route.ValidateError = "";
          // OldFailed keeps the flag as it was before this update.
          route.OldFailed = route.Failed;
          route.Failed = false;
          route.ValidForNAVCycle = navDataSet.Name;
          route.ValidFrom = DateTime.MinValue.Date;
          route.ValidTo = DateTime.MaxValue.Date;
          break;

        case CompanyRouteValidateStates.NewToError:

          route.Dist = 0;
          route.ValidateError = validationResult.ValidationError;
          route.OldFailed = route.Failed;
          route.Failed = true;
          route.ValidForNAVCycle = "";
          route.ValidFrom = DateTime.MinValue.Date;
          // Validity ends the day before the data set starts, so a data set starting on the 10th
          // gives a ValidTo on the 9th.
          route.ValidTo = navDataSet.ValidFrom.Date.AddDays(-1);
          break;

        case CompanyRouteValidateStates.ErrorToValid:

          route.Dist = Math.Round(validationResult.RouteDistance, 0);
          route.ValidateError = "";
          route.OldFailed = route.Failed;
          route.Failed = false;
          route.ValidForNAVCycle = navDataSet.Name;
          // Unlike NewToValid, validity starts at this data set's start date instead of
          // DateTime.MinValue.
          route.ValidFrom = navDataSet.ValidFrom.Date;
          route.ValidTo = DateTime.MaxValue.Date;
          break;

        case CompanyRouteValidateStates.ValidToError:

          // Dist and ValidForNAVCycle are left as they were, so the last valid distance and cycle
          // name stay on the route.
          route.ValidateError = validationResult.ValidationError;
          route.OldFailed = route.Failed;
          route.Failed = true;
          route.ValidFrom = DateTime.MinValue.Date;
          route.ValidTo = navDataSet.ValidFrom.Date.AddDays(-1);
          break;

        case CompanyRouteValidateStates.ErrorToError:

          route.Dist = 0;
          route.ValidateError = validationResult.ValidationError;
          route.OldFailed = route.Failed;
          route.Failed = true;
          route.ValidForNAVCycle = "";
          route.ValidFrom = DateTime.MinValue.Date;
          // ValidTo goes back 29 days instead of one, so a data set starting on the 30th gives a
          // ValidTo on the 1st.
          route.ValidTo = navDataSet.ValidFrom.Date.AddDays(-29);
          break;

        case CompanyRouteValidateStates.ValidToValid:
          route.Dist = Math.Round(validationResult.RouteDistance, 0);
          route.ValidateError = "";
          route.OldFailed = route.Failed;
          route.Failed = false;
          route.ValidForNAVCycle = navDataSet.Name;
          // ValidFrom is left unchanged, so the start of the earlier validity is kept.
          route.ValidTo = DateTime.MaxValue.Date;
          break;

        default:

          // Reached for None or any unmatched state. A null or empty type or variant becomes an
          // empty segment, so a route with neither gives "Adep-Dest--".
          string errorString = string.Format("{0}-{1}-{2}-{3} - Unknown CompanyRouteValidateState", 
             route.Adep, 
             route.Dest, 
             string.IsNullOrEmpty(route.RouteType)?"":route.RouteType, 
             string.IsNullOrEmpty(route.RouteVariant)?"":route.RouteVariant);

          if(!string.IsNullOrEmpty(validationResult.ValidationError))
          {
            errorString = string.Format("{0} - {1}", errorString, validationResult.ValidationError);
          }
          throw new ApplicationException(errorString);

      }
    }
  }
}
