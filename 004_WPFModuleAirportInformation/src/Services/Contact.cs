/*
 * Represents one contact entry for an airport, with every text field raising change notifications
 * through the base Set helper so the contact popup can bind to it directly. Clone copies all seven
 * fields into a new instance and then calls SetReadyForDirt. AirportInformationData.Clone relies
 * on this, so a copied airport never shares contact instances with its source.
 */
using MvvmFoundation;
using System;

namespace WPFModule.AirportInformation.Services
{
    public class Contact : AbstractObservableObject, IContact, ICloneable
    {
        private string _header;
        private string _name;
        private string _phone;
        private string _mobile;
        private string _fax;
        private string _email;
        private string _remarks;


        public string Header
        {
            get { return _header; }
            set { Set(() => Header, ref _header, value); }
        }
        public string Name
        {
            get { return _name; }
            set { Set(() => Name, ref _name, value); }
        }
        public string Phone
        {
            get { return _phone; }
            set { Set(() => Phone, ref _phone, value); }
        }
        public string Mobile
        {
            get { return _mobile; }
            set { Set(() => Mobile, ref _mobile, value); }
        }
        public string Fax
        {
            get { return _fax; }
            set { Set(() => Fax, ref _fax, value); }
        }
        public string Email
        {
            get { return _email; }
            set { Set(() => Email, ref _email, value); }
        }
        public string Remarks
        {
            get { return _remarks; }
            set { Set(() => Remarks, ref _remarks, value); }
        }
        #region ICloneable Members

        /// <summary>
        /// The fields are immutable strings, so copying the references gives a copy whose edits
        /// never reach the source contact.
        /// </summary>
        public Contact Clone()
        {
            var contact = new Contact
            {
                Header = Header,
                Name = Name,
                Phone = Phone,
                Mobile = Mobile,
                Fax = Fax,
                Email = Email,
                Remarks = Remarks
            };
            // Called after the initializer has run all seven setters, so the copy is complete
            // before dirty tracking is readied.
            contact.SetReadyForDirt();
            return contact;
        }
        /// <summary>
        /// Forwards to the typed Clone so ICloneable callers get the same copy.
        /// </summary>
        object ICloneable.Clone()
        {
            return Clone();
        }
        #endregion
    }

}
