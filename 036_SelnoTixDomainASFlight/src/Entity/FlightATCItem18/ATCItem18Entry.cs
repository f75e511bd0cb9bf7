/*
 * Represents one ATC item 18 key/value entry; both constructors funnel into SetupValues, which
 * stores key, name and value and marks the entry as not yet validated.
 */
namespace SelnoTix.Domain.ASFlight.Entity.FlightATCItem18
{
	using SelnoTix.Domain.ASInterfaces.Enums;
	using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
	using System;
	using System.ComponentModel;

	public class ATCItem18Entry : IATCItem18Entry
	{
		public Item18Fields Key		{ get; private set; }
		public string  KeyName	{ get; private set; }


		public string Value			{ get; private set; }


		public EATCItem18EntryValidationResult ValidationResult
									{ get; set; }
		public string ValidationMessage
									{ get; set; }
		


		public ATCItem18Entry(Item18Fields key, string value)
		=> SetupValues(key.ToString(), key, value);

		public ATCItem18Entry(string keyName, string value)
		{
			// TryParse also accepts numeric text, so KeyName keeps the caller's string as given.
			if (Enum.TryParse(keyName, out Item18Fields key))
			{
				SetupValues(keyName, key, value);
				return;
			}

			// Unparsable names throw instead of yielding a default key.
			throw new InvalidEnumArgumentException();

		}

		private void SetupValues(string keyName, Item18Fields key, string value)
		{
			KeyName = keyName;
			Key = key;
			Value = value;

			ValidationResult = EATCItem18EntryValidationResult.NotSet;
			ValidationMessage = ATCItem18ResourceTexts.NoValidationPerformed;

		}
	}
}
