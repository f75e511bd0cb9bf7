/*
 * Crew member entity with identity, contact and role details, equality, and update from another
 * member.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.Crew.Entity
{
    /// <summary>
    /// Identifiable&lt;string&gt; lets crew members satisfy the constraint of an
    /// IMGenericRepository keyed by string.
    /// </summary>
    public interface ICrewMember : IEntity, Identifiable<string>, System.IEquatable<ICrewMember>
    {
        string CrewMemberID { get; set; }
        string FullName { get; set; }
        string GetIdentifier();
        string GSMNumber { get; set; }
        string IDNumber { get; set; }
        string Role { get; set; }

        void Update(ICrewMember iCrewMember);
    }
}
