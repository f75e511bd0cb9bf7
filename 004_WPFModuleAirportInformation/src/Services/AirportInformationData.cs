/*
 * Holds one airport's details, contacts and runways as an observable object for binding. Most
 * fields can be set only inside the assembly, while Remarks and Contacts notify through the base
 * Set helper. IsDirty combines this object's own flag with the state of each contact, and
 * AddContact and RemoveContact set that flag. Clone builds a deep copy of both collections before
 * SetReadyForDirt is called, so a cached airport and the copy handed to an editor never share
 * contact or runway instances.
 */
using MvvmFoundation;
using System;
using System.Collections.ObjectModel;
using System.Linq;

namespace WPFModule.AirportInformation.Services
{
    public class AirportInformationData : AbstractObservableObject, IAirportInformationData, ICloneable
    {
        /// <summary>
        /// Both collections start empty, but Contacts can later be replaced with null through its
        /// setter, which IsDirty and Clone tolerate.
        /// </summary>
        public AirportInformationData()
        {
            Contacts = new ObservableCollection<Contact>();
            Runways = new ObservableCollection<Runway>();
        }
        public string ICAO { get; internal set; }
        public string IATA { get; internal set; }
        public string Name { get; internal set; }
        public double? Latitude { get; internal set; }
        public double? Longitude { get; internal set; }
        public string FormatedLatitude { get; internal set; }
        public string FormatedLongitude { get; internal set; }
        public string Elevation { get; internal set; }
        public string RunwayLength { get; internal set; }
        public string Var { get; internal set; }
        public string PCN { get; internal set; }
        public string FireCat { get; internal set; }


        public string Remarks
        {
            get { return _remarks; }
            set { Set(() => Remarks, ref _remarks, value); }
        }
        public ObservableCollection<Contact> Contacts
        {
            get { return _contacts; }
            set { Set(() => Contacts, ref _contacts, value); }
        }
        /// <summary>
        /// Replacing Runways raises no change notification, and IsDirty does not look at runways.
        /// </summary>
        public ObservableCollection<Runway> Runways { get; internal set; }

        /// <summary>
        /// True if this object's own flag is set or any contact is dirty; with three contacts where
        /// only the second is dirty, Any stops at the second and returns true.
        /// </summary>
        public override bool IsDirty()
        {
            if(_isDirty)
            {
                return true;
            }
            if(Contacts != null)
            {
                if(Contacts.Any(x=>x.IsDirty()))
                {
                    return true;
                }
            }
            return false;
        }
        #region fields
        private string _remarks;
        private ObservableCollection<Contact> _contacts;
        #endregion

        /// <summary>
        /// Only a removal that succeeds marks the airport dirty and notifies, so a contact not in
        /// the collection leaves the flag and listeners untouched.
        /// </summary>
        internal void RemoveContact(Contact contact)
        {
            if(Contacts.Remove(contact))
            {
                this.MakeDirty();
                // Raised by hand because the collection instance is unchanged, so Set would not
                // notify bindings that watch the Contacts property itself.
                RaisePropertyChanged(nameof(Contacts));
            }
        }
        /// <summary>
        /// Unlike RemoveContact, this always marks the airport dirty and notifies, even when the
        /// same contact is added a second time.
        /// </summary>
        internal void AddContact(Contact contact)
        {
            Contacts.Add(contact);
            this.MakeDirty();
            RaisePropertyChanged(nameof(Contacts));
        }

        #region ICloneable Members

        /// <summary>
        /// Each runway and contact is cloned one by one, so edits to the copy's items never reach
        /// the source object's items.
        /// </summary>
        public AirportInformationData Clone()
        {
            var clonedRunways = new ObservableCollection<Runway>();
            if (Runways != null)
            {
                foreach (var runway in Runways)
                {
                    clonedRunways.Add(runway.Clone());
                }
            }
            var clonedContacts = new ObservableCollection<Contact>();
            if (Contacts != null)
            {
                foreach (var contact in Contacts)
                {
                    clonedContacts.Add(contact.Clone());
                }
            }

            var data = new AirportInformationData
            {
                ICAO = ICAO,
                IATA = IATA,
                Name = Name,
                Latitude = Latitude,
                Longitude = Longitude,
                Elevation = Elevation,
                Var = Var,
                FormatedLatitude = FormatedLatitude,
                FormatedLongitude = FormatedLongitude,
                PCN = PCN,
                FireCat = FireCat,
                RunwayLength = RunwayLength,
                Remarks = Remarks,
                Contacts = clonedContacts,
                Runways = clonedRunways
            };
            // Called only after every property, including both collections, has been assigned, so
            // whatever it records reflects the fully populated copy.
            data.SetReadyForDirt();
            return data;
        }
        /// <summary>
        /// The explicit ICloneable member forwards to the typed Clone, so both give the same deep
        /// copy.
        /// </summary>
        object ICloneable.Clone()
        {
            return Clone();
        }
        #endregion


    }
}
