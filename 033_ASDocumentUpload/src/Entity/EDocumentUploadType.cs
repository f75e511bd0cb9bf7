/*
 * Defines each way a document can be targeted on upload: all flights, company documents, a
 * specific flight, a flight number or a tail number. Non-selectable types need no recipient and
 * return an empty EDocumentUploadItem. Selectable types build the item from a chosen recipient,
 * from typed text or from a key array, and fill only the fields their SetKeyValue override writes.
 * Id is the UploadType enum value cast to int, and both equality and GetIdentifier use it.
 * UploadTypeId is a separate fixed number for each class. The KnownType attributes let the data
 * contract serializer handle the concrete subclasses where the abstract base is declared.
 */
using System.Data;
using System.Linq;
using System.Runtime.Serialization;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;

namespace ASDocumentUpload.Entity
{
    [KnownType(typeof(EDocumentUploadType))]
    [KnownType(typeof(EDocumentUploadTypeAllFlights))]
    [KnownType(typeof(EDocumentUploadTypeCompany))]
    [KnownType(typeof(EDocumentUploadTypeFlight))]
    [KnownType(typeof(EDocumentUploadTypeFlightNumber))]
    [KnownType(typeof(EDocumentUploadTypeTailNumber))]
    [KnownType(typeof(EDocumentUploadTypeAcftType))]
    [KnownType(typeof(EDocumentUploadTypeAirport))]
    [KnownType(typeof(EDocumentUploadTypeSelectable))]
    [KnownType(typeof(EDocumentUploadTypeNonSelectable))]
    [DataContract]
    public abstract class EDocumentUploadType : IEDocumentUploadType
    {
        public abstract UploadType Type { get; }
        public abstract string Name { get; }
        public abstract int Id { get; }
        public abstract bool ExpirationDatePossible { get; }
        public abstract int UploadTypeId { get; }
        public abstract IEDocumentUploadItem GetRecipient(IEDocumentRecipient selectedRecipient, string selectedRecipientText);
        public abstract string GetIdentifier();
        public abstract bool Equals(IEDocumentUploadType other);
        /// <summary>
        /// Defaults to false. EDocumentUploadTypeFlight returns true because its key carries the
        /// scheduled departure.
        /// </summary>
        public virtual bool SchTimeDepUsed
        {
            get
            {
                return false;
            }
        }
    }

    [DataContract]
    public abstract class EDocumentUploadTypeNonSelectable : EDocumentUploadType
    {
        /// <summary>
        /// Id is the enum value itself, so two instances of the same subclass compare equal.
        /// </summary>
        public override int Id
        {
            get
            {
                return (int)Type;
            }
        }

        public override string GetIdentifier()
        {
            return Id.ToString();
        }

        /// <summary>
        /// This overload also compares only Id. A selectable and a non-selectable type with the
        /// same enum value are therefore equal.
        /// </summary>
        public bool Equals(IEDocumentUploadTypeSelectable other)
        {
            return Id.Equals(other.Id);
        }

        public override string ToString()
        {
            return Name;
        }

        public override bool Equals(IEDocumentUploadType other)
        {
            return Id.Equals(other.Id);
        }

        public override bool ExpirationDatePossible
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Both arguments are ignored, so every key field of the returned item stays an empty
        /// string.
        /// </summary>
        public override IEDocumentUploadItem GetRecipient(IEDocumentRecipient selectedRecipient, string selectedRecipientText)
        {
            return new EDocumentUploadItem();
        }
    }

    [DataContract]
    public class EDocumentUploadTypeAllFlights : EDocumentUploadTypeNonSelectable
    {
        public override string Name
        {
            get
            {
                return "All flights";
            }
        }

        public override UploadType Type
        {
            get { return UploadType.AllFlights; }
        }

        /// <summary>
        /// This value is fixed and separate from Id; company documents use -2.
        /// </summary>
        public override int UploadTypeId
        {
            get
            {
                return -1;
            }
        }
    }

    [DataContract]
    public class EDocumentUploadTypeCompany : EDocumentUploadTypeNonSelectable
    {
        public override string Name
        {
            get
            {
                return "Company documents";
            }
        }

        public override UploadType Type
        {
            get { return UploadType.Company; }
        }

        public override int UploadTypeId
        {
            get
            {
                return -2;
            }
        }
    }

    /// <summary>
    /// Repeats the subclass list for the data contract serializer where the selectable base is the
    /// declared type.
    /// </summary>
    [KnownType(typeof(EDocumentUploadType))]
    [KnownType(typeof(EDocumentUploadTypeFlight))]
    [KnownType(typeof(EDocumentUploadTypeFlightNumber))]
    [KnownType(typeof(EDocumentUploadTypeTailNumber))]
    [KnownType(typeof(EDocumentUploadTypeAcftType))]
    [KnownType(typeof(EDocumentUploadTypeAirport))]
    [DataContract]
    public abstract class EDocumentUploadTypeSelectable : EDocumentUploadType, IEDocumentUploadTypeSelectable
    {
        public override int Id
        {
            get
            {
                return (int)Type;
            }
        }

        /// <summary>
        /// Each subclass picks the row columns that label one entry in the recipient list.
        /// </summary>
        public abstract string GetDataRowName(DataRow row);

        /// <summary>
        /// By default the key is the one-element array holding the display name.
        /// EDocumentUploadTypeFlight overrides this to return two parts.
        /// </summary>
        public virtual string[] GetDataRowKey(DataRow row)
        {
            return new[]{GetDataRowName(row)};
        }

        public override string GetIdentifier()
        {
            return Id.ToString();
        }

        public bool Equals(IEDocumentUploadTypeSelectable other)
        {
            return Id.Equals(other.Id);
        }

        public override string ToString()
        {
            return Name;
        }

        public override bool Equals(IEDocumentUploadType other)
        {
            return Id.Equals(other.Id);
        }

        public override bool ExpirationDatePossible
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// When this is true, GetRecipient may take typed text instead of the list selection.
        /// </summary>
        public virtual bool SelectByTyping
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Typed text wins only when all three hold: typing is allowed, the text is non-empty, and
        /// the text differs from the selected recipient's ToString(). Example for the tail-number
        /// type: recipient D-ABC is selected but the text reads D-XYZ, so the key is built from
        /// D-XYZ. In every other case the selected recipient supplies its own key.
        /// </summary>
        public override IEDocumentUploadItem GetRecipient(IEDocumentRecipient selectedRecipient, string selectedRecipientText)
        {
            if (SelectByTyping && !string.IsNullOrEmpty(selectedRecipientText) && (selectedRecipient == null || !selectedRecipient.ToString().Equals(selectedRecipientText)))
                //as this type can be typed itself, the selection might be ignored and/or overruled with the string given!
                return GetRecipientFromString(selectedRecipientText);
            return selectedRecipient.GetDocumentKey();
        }

        public abstract IEDocumentUploadItem GetRecipientFromString(string recipient);

        /// <summary>
        /// An empty string means the text is acceptable. Subclasses return a message for the first
        /// problem they find.
        /// </summary>
        public virtual string GetRecipientError(string recipient)
        {
            return "";
        }

        /// <summary>
        /// Starts from an item with all fields empty and lets the subclass copy keyValue into the
        /// fields it owns. The base SetKeyValue writes nothing.
        /// </summary>
        public IEDocumentUploadItem GetDocumentKey(string[] keyValue)
        {
            var key = new EDocumentUploadItem();
            SetKeyValue(key, keyValue);
            return key;
        }

        protected virtual void SetKeyValue(IEDocumentUploadItem key, string[] value)
        {}

        /// <summary>
        /// Returns true at the first character of code that is not in validCharacters. An empty
        /// code returns false.
        /// </summary>
        internal static bool HasInvalidChar(string code,string validCharacters)
        {
            foreach (var c in code.ToCharArray())
            {
                if (!validCharacters.Contains(c))
                    return true;
            }
            return false;
        }
    }

    [DataContract]
    public class EDocumentUploadTypeFlight : EDocumentUploadTypeSelectable
    {
        public override string Name
        {
            get
            {
                return "Specific flight";
            }
        }

        public override UploadType Type
        {
            get { return UploadType.SpecificFlight; }
        }

        /// <summary>
        /// FlightLogID 123 with SchTimeDep 08:00 gives the label "123 - 08:00".
        /// </summary>
        public override string GetDataRowName(DataRow row)
        {
            return string.Format("{0} - {1}", row["FlightLogID"], row["SchTimeDep"]);
        }

        /// <summary>
        /// Keeps both values apart so that SetKeyValue can read index 0 as FlightLogId and index 1
        /// as SchTimeDep.
        /// </summary>
        public override string[] GetDataRowKey(DataRow row)
        {
            return new[] { row["FlightLogID"].ToString(), row["SchTimeDep"].ToString() };
        }

        /// <summary>
        /// A specific flight is the one selectable type here that turns off the expiration date.
        /// </summary>
        public override bool ExpirationDatePossible
        {
            get
            {
                return false;
            }
        }

        public override int UploadTypeId
        {
            get
            {
                // Shares UploadTypeId 1 with the flight-number type; Id still tells the two apart.
                return 1;
            }
        }

        /// <summary>
        /// Needs at least two elements, in the order GetDataRowKey produces them.
        /// </summary>
        protected override void SetKeyValue(IEDocumentUploadItem key, string[] value)
        {
            key.FlightLogId = value[0];
            key.SchTimeDep = value[1];
        }

        public override IEDocumentUploadItem GetRecipientFromString(string recipient)
        {
            //not selectable by typing!
            return null;
        }

        public override bool SchTimeDepUsed
        {
            get
            {
                return true;
            }
        }
    }

    [DataContract]
    public class EDocumentUploadTypeFlightNumber : EDocumentUploadTypeSelectable
    {
        public override string Name
        {
            get
            {
                return "Flightnumber (multiple STD)";
            }
        }

        public override UploadType Type
        {
            get { return UploadType.FlightNumber; }
        }

        /// <summary>
        /// The label is the FlightLogID column alone, so the inherited GetDataRowKey returns it as
        /// a one-element key.
        /// </summary>
        public override string GetDataRowName(DataRow row)
        {
            return row["FlightLogID"].ToString();
        }

        public override int UploadTypeId
        {
            get
            {
                return 1;
            }
        }

        /// <summary>
        /// Only FlightLogId is set; SchTimeDep stays empty because this type covers every departure
        /// of the number.
        /// </summary>
        protected override void SetKeyValue(IEDocumentUploadItem key, string[] value)
        {
            key.FlightLogId = value[0];
        }

        public override IEDocumentUploadItem GetRecipientFromString(string recipient)
        {
            //not selectable by typing!
            return null;
        }
    }

    [DataContract]
    public class EDocumentUploadTypeTailNumber : EDocumentUploadTypeSelectable
    {
        public override string Name
        {
            get
            {
                return "Specific aircraft tailnumber";
            }
        }

        public override UploadType Type
        {
            get { return UploadType.Tailnumber; }
        }

        public override string GetDataRowName(DataRow row)
        {
            return row["AcftRegNumber"].ToString();
        }

        /// <summary>
        /// Tail numbers can be typed, so GetRecipient may build the key from text rather than the
        /// selection.
        /// </summary>
        public override bool SelectByTyping
        {
            get
            {
                return true;
            }
        }

        public override int UploadTypeId
        {
            get
            {
                return -3;
            }
        }

        protected override void SetKeyValue(IEDocumentUploadItem key, string[] value)
        {
            key.TailNumber = value[0];
        }

        /// <summary>
        /// The whole text goes into TailNumber unchanged, commas included. GetRecipientError checks
        /// the comma-separated parts.
        /// </summary>
        public override IEDocumentUploadItem GetRecipientFromString(string recipient)
        {
            var documentRecipient = new EDocumentUploadItem {TailNumber = recipient};
            return documentRecipient;
        }

        /// <summary>
        /// Splits on commas without trimming and reports the first part that fails. A part fails if
        /// it is shorter than three characters, or if it holds any character other than upper-case
        /// A to Z, digits, '-' and '_'. Example: "D-ABC, X12" fails on " X12" because of the space,
        /// and "D-ABC,ab" fails as too short. A list with no failing part returns the empty string.
        /// </summary>
        public override string GetRecipientError(string recipient)
        {
            var arr = recipient.Split(',');
            foreach (var r in arr)
            {
                if (r.Length < 3)
                    return string.Format("Tail number {0} is too short",r);
                if (HasInvalidChar(r,"QWERTYUIOPASDFGHJKLZXCVBNM0123456789-_"))
                    return string.Format("Tail number {0} has invalid character(s)", r);
            }
            return "";
        }
    }
}
