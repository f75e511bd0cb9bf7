using System.Collections.Generic;
using System.Linq;

using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.Crew.Entity;

namespace SelnoTix.Domain.Crew.CrewExtensionMethods
{
   /// <summary>
   /// Each lookup returns string.Empty, never null, when no crew member is found at the position.
   /// </summary>
   public static class CrewExtensionMethods
   {
      /// <summary>
      /// Get Crew member Id for the crew at the index crewIndex
      /// </summary>
      /// <param name="crewList">List of IECrew</param>
      /// <param name="crewIndex">Index of ICrewMemeber</param>
      /// <returns></returns>
      public static string GetCrewMemberId(this List<IECrew> crewList, int crewIndex)
      {
         //Get the IECrew member at the index.
         ICrewMember cm = GetCrewMemberByIndex(crewList, crewIndex);

         // Only a missing crew member maps to string.Empty. A CrewMemberID that is itself null is
         // passed through.
         return (cm != null) ? cm.CrewMemberID : string.Empty;
      }

      /// <summary>
      /// Gets the full name of the crew member at crewIndex, or string.Empty when there is none.
      /// </summary>
      public static string GetCrewMemberName(this List<IECrew> crewList, int crewIndex)
      {
         //Get the IECrew member at the index.
         ICrewMember cm = GetCrewMemberByIndex(crewList, crewIndex);

         return (cm != null) ? cm.FullName : string.Empty;
      }

      /// <summary>
      /// Gets the GSM number for the Crew member at the given index
      /// </summary>
      /// <param name="crewList">List of IECrew</param>
      /// <param name="crewIndex">Index of ICrewMemeber</param>
      /// <returns></returns>
      public static string GetCrewMemberGSMNumber(this List<IECrew> crewList, int crewIndex)
      {
         //Get the IECrew member at the index.
         ICrewMember cm = GetCrewMemberByIndex(crewList, crewIndex);

         return (cm != null) ? cm.GSMNumber : string.Empty;
      }

      /// <summary>
      /// Gets the ICrewMember object for the given index if the list has atleast the index items.
      /// </summary>
      /// <param name="crewList">List of IECrew</param>
      /// <param name="crewIndex">Index of ICrewMemeber</param>
      /// <returns></returns>
      private static ICrewMember GetCrewMemberByIndex(List<IECrew> crewList, int crewIndex)
      {
         // A null or empty list returns null, so the public helpers return string.Empty for it.
         if ((crewList == null) ||
             !crewList.Any())
         {
            return null;
         }

         // A negative index or one equal to or beyond Count returns null instead of throwing
         // ArgumentOutOfRangeException. For example, with 3 entries, index 3 gives null.
         if ((crewIndex < 0) ||
             (crewList.Count() <= crewIndex))
         {
            return null;
         }

         // Returns null when the entry at a valid index has no CrewMember, so callers still get
         // string.Empty rather than an exception.
         return crewList[crewIndex].CrewMember;
      }
   }
}
