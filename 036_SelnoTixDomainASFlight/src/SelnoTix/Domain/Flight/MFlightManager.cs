using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASFlight.FlightSpecification;

namespace SelnoTix.Domain.Flight
{
    public class MFlightManager : MUpdateableManager<Guid, EFlightSpecification>
    {
        private static MFlightManager instance = null;
        private Dictionary<MLocation, MFlightRepository> draftFlightSpecifications;
        private Dictionary<MLocation, MFlightRepository> dispatchedFlights;
        private Dictionary<MLocation, MFlightRepository> temporaryFlights;

        public static MFlightManager Instance
        {
            get { return MFlightManager.GetInstance(); }
        }

        private MFlightManager()
        {
            this.draftFlightSpecifications = new Dictionary<MLocation, MFlightRepository>();
            this.dispatchedFlights = new Dictionary<MLocation, MFlightRepository>();
            this.temporaryFlights = new Dictionary<MLocation, MFlightRepository>();
        }

        public static MFlightManager GetInstance()
        {
            if (MFlightManager.instance == null)
            {
                MFlightManager.instance = new MFlightManager();
            }
            return MFlightManager.instance;
        }

        public IMFlightRepository GetFlightRepository()
        {
            return this.GetFlightRepository(MDefaultFlightLocation.Instance);
        }

        public IMFlightRepository GetFlightRepository(MLocation location)
        {
            return this.GetRepository(location, RepositoryType.DispatchedFlights);
        }

        private enum RepositoryType { TemporaryFlights, DraftFlights, DispatchedFlights };

        private IMFlightRepository GetRepository( MLocation location, RepositoryType type )
        {
            Dictionary<MLocation, MFlightRepository> targetRepoCollection = null;

            if (type == RepositoryType.DraftFlights)
            {
                targetRepoCollection = this.draftFlightSpecifications;
            }
            else if (type == RepositoryType.DispatchedFlights)
            {
                targetRepoCollection = this.dispatchedFlights;
            }
            else if ( type == RepositoryType.TemporaryFlights)
            {
                targetRepoCollection = this.temporaryFlights;
            }
            else
                throw new ApplicationException();

            //Getting the actual location
            MLocation targetLocation = location;
            if ( location.IsDefaultLocation )
            {
                targetLocation = (MLocation) ((MDefaultLocation)location).ActualLocation;
            }

            //If the target location is a complex location, the flights will be consolidated
            if ( targetLocation.IsComplexLocation )
            {
                MSequencedLocation sequenceLocation = (MSequencedLocation)targetLocation;
                MCompositeFlightRepository compositeFlightRepo = new MCompositeFlightRepository();
                foreach ( MLocation l in sequenceLocation )
                {
                    compositeFlightRepo.AddRepository(GetRepository(l, type));
                }
                return compositeFlightRepo;
            }

            //Checking if the target location is already registered
            if (!targetRepoCollection.ContainsKey(targetLocation))
            {
                //Getting the adress for the new flight 
                IAddress targetAddress=null;
                if (type == RepositoryType.DraftFlights)
                {
                    targetAddress=FlightDirectoryLocator.Instance.ResolveLocation(targetLocation);
                }
                else if (type == RepositoryType.DispatchedFlights)
                {
                    targetAddress=FlightDirectoryLocator.Instance.ResolveLocation(targetLocation);
                }
                else
                    throw new ApplicationException();

                IMFlightFoundationAdapter adapter = MFlightAdapterFactory.GetAdapter(targetAddress);
                targetRepoCollection.Add(targetLocation, new MFlightRepository(adapter));
            }

            //return the target repo
            return targetRepoCollection[targetLocation];
        }

        #region IMManager members

        protected override IMGenericUpdateableAdapter<Guid, EFlightSpecification> getUpdateableAdapter(ILocation location)
        {
            throw new NotSupportedException();
        }

        protected override MGenericCompositeRepository<Guid, EFlightSpecification> GetCompositeRepoType()
        {
            throw new NotSupportedException();
        }

        protected override MGenericRepository<Guid, EFlightSpecification> instantiateRepository(IMGenericAdapter<Guid, EFlightSpecification> adapter)
        {
            throw new NotSupportedException();
        }

        protected override IMAdapterFactory<Guid, EFlightSpecification> getAdapterFacotry()
        {
            throw new NotSupportedException();
        }

        protected override IMLocator GetLocator()
        {
            throw new NotSupportedException();
        }

        #endregion
    }
}
