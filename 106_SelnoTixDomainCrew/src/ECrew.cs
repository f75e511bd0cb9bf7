/*
 * Pairs one crew member with one crew role behind IECrew, taking part in property transactions and
 * change notification like the other crew entities.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System.ComponentModel;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;

namespace SelnoTix.Domain.Crew
{
    public class ECrew : IECrew, INotifyPropertyTransactionEnabledObject
    {
        private IECrewRole crewRole;
        private ICrewMember crewMember;
        
        public ECrew()
        {
            this.TransactionController = new NoOpTransactionController();
        }

        /// <summary>
        /// Chains to the parameterless constructor, so the no-op controller is set before the
        /// member and role are stored.
        /// </summary>
        public ECrew(ICrewMember member,
            IECrewRole role, ISubject subject = null) : this()
        {
            this.crewRole = role;
            this.crewMember = member;
        }

        /// <summary>
        /// Member and role are set only by the constructor, so an instance built with no arguments
        /// returns null for both.
        /// </summary>
        public ICrewMember CrewMember => this.crewMember;

        public IECrewRole CrewRole => this.crewRole;

        public PropertyChangedEventHandler GetPropertyEventHandler()
        {
            return this.PropertyChanged;
        }

        public ITransactionController TransactionController { get; set;}
        public event PropertyChangedEventHandler PropertyChanged;
    }
}
