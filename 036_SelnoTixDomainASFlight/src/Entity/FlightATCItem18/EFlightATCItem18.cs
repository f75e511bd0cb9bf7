/*
 * Holds the entries of an ATC flight plan Item 18 as key/value pairs, parsed from free text such
 * as "REG/ABC RMK/HELLO" and written back with ToString. Text enters through Append, which splits
 * it into entries with SeparateItem18TextFields and merges them by key in AppendFields. Remarks
 * imported with AppendCsvRemarks are tracked so RefreshCsvRemarks can later strip and re-add them.
 * Validation runs lazily through ValidateEntry and stores its result on each entry, which IsValid
 * and GetValidationError then read. ReorderFields fixes the output order from Item18FieldOrder,
 * and the syncLock guards only some of the list changes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;

namespace SelnoTix.Domain.ASFlight.Entity.FlightATCItem18
{
	/// <summary>
	/// Keeps the parsed entries in arrival order; output order is applied only when the text is
	/// built in ToString.
	/// </summary>
	public class EFlightATCItem18: IEFlightATCItem18
	{
		#region Item18Order

		/// <summary>
		/// Field names whose list position is the sort rank used by GetOrderIndex; the constructor
		/// fills it from the Item18Fields enum names.
		/// </summary>
		private List<string> _item18FieldOrder;

		protected List<string> Item18FieldOrder
		{
			get { return _item18FieldOrder; }
			set { _item18FieldOrder = value; }
		}

		#endregion

		#region Constants
		private const string RouteChangeByIFPSAcceptedShortText = "CIFPS";
		private const string RouteChangeByIFPSAccepted = "IFPS REROUTE ACCEPTED";
		/// <summary>
		/// The placeholder takes a field name, so the pattern matches that name plus a slash at the
		/// start of the text or after whitespace.
		/// </summary>
		private const string DefaultRegExSingleFieldPattern = @"(^|\s){0}/";
		#endregion

		#region Item18 fields and entries

		/// <summary>
		/// Starts empty; ATCItem18Entry objects are stored through the interface type.
		/// </summary>
		private List<IATCItem18Entry> _AtcItem18Entries = new List<IATCItem18Entry>(new List<ATCItem18Entry>());

		/// <summary>
		/// Remarks added through AppendCsvRemarks, kept so RefreshCsvRemarks knows which RMK
		/// entries to remove before importing a new set.
		/// </summary>
		private List<string> m_CsvRemarks = new List<string>();

		private readonly object syncLock = new object();
		#endregion Item18 fields and entries
		#region fields

		private string m_RegExFieldsPattern = string.Empty;

		#endregion fields

		public EFlightATCItem18()
		{
			m_CsvRemarks = new List<string>();
			Item18Prefix = "";
			// A virtual call from the constructor, so a derived override runs before the derived
			// constructor body.
			InitializeItem18FieldOrder();
		}

		//Initialization for derived classes for custom sort order
		protected virtual void InitializeItem18FieldOrder()
		{
			Item18FieldOrder = new List<string>(Enum.GetNames(typeof(Item18Fields)));

			//Create common regex pattern by Item18Field.
			InitializeRegExFieldsPattern();
		}

		protected virtual void InitializeRegExFieldsPattern()
		{
			// Built once; a later call leaves an existing pattern alone.
			if (string.IsNullOrEmpty(m_RegExFieldsPattern))
			{
				StringBuilder sbFieldsPattern = null;
				foreach (var item in Item18FieldOrder)
				{
					if (sbFieldsPattern == null)
					{
						// The first name starts the builder and later names are joined with "|",
						// so the names RMK and STS would give "((^|\s)RMK/|(^|\s)STS/)".
						sbFieldsPattern = new StringBuilder(GetRegExFieldPattern(item));
						continue;
					}
					sbFieldsPattern.AppendFormat("|{0}", GetRegExFieldPattern(item));

				}
				// An empty order list leaves the pattern empty.
				if (sbFieldsPattern == null)
					return;
				m_RegExFieldsPattern = "(" + sbFieldsPattern.ToString() + ")";
			}
		}

		private string GetRegExFieldPattern(string field)
		{
			return string.Format(DefaultRegExSingleFieldPattern, field);
		}

		#region Public Methods

		public void Append(string item18Text)
		{
			Append(item18Text, ShouldOverwriteExistingValues);
		}

		public void Append(string item18Text, bool overwriteExisting)
		{
			Append(item18Text, overwriteExisting, false);
		}

		/// <summary>
		/// The lock flag is cleared only while this text is merged and then set back, so bypassLock
		/// lets every field through once without changing the lock for later calls.
		/// </summary>
		public void Append(string item18Text, bool overwriteExisting, bool bypassLock)
		{
			bool lockedForUpdates = IsLockedForUpdates;
			if (IsLockedForUpdates && bypassLock)
			{
				IsLockedForUpdates = false;
			}
			List<ATCItem18Entry> enteries = SeparateItem18TextFields(item18Text);

			AppendFields(enteries, overwriteExisting);
			IsLockedForUpdates = lockedForUpdates;
		}

		public void AppendCsvRemarks(string atcRemark)
		{
			lock (syncLock)
			{
				// A remark already imported is ignored, so the same text is never appended twice
				// through this path.
				if (m_CsvRemarks.Any(r => r == atcRemark))
				{
					return;
				}
				m_CsvRemarks.Add(atcRemark);
				// Text without a slash becomes an RMK entry during parsing, so a plain remark
				// lands in RMK.
				Append(atcRemark);
			}
		}

		public void Clear()
		{
			lock (syncLock)
			{
				_AtcItem18Entries.Clear();
				m_CsvRemarks.Clear();
			}
		}

		/// <summary>
		/// The copy gets new lists, so adding or removing entries in one instance does not change
		/// the other's lists.
		/// </summary>
		public IEFlightATCItem18 Clone()
		{
			// The new instance's constructor builds its own order list and then has it replaced.
			// The copy holds the same entry objects and carries over imported remarks and prefix,
			// but not flags.
			return new EFlightATCItem18()
			{
				_AtcItem18Entries = (_AtcItem18Entries.Select(x=>x).ToList()),
				_item18FieldOrder = (Item18FieldOrder.Select(x=>x).ToList()),
				Item18Prefix = Item18Prefix,
				m_CsvRemarks = new List<string>(m_CsvRemarks)
			};
		}

		public string GetValidationError()
		{
			// No entries means no error and an empty string.
			if (_AtcItem18Entries ==null || _AtcItem18Entries.Any() == false)
				return "";

			// Entries not yet checked are validated here, so this call changes their stored
			// result.
			foreach (var item18Entry in _AtcItem18Entries.Where(a => a.ValidationResult == EATCItem18EntryValidationResult.NotSet))
			{
				ValidateEntry(item18Entry);
			}
			StringBuilder errorTextBuilder = new StringBuilder();
			if (_AtcItem18Entries.Any(a => a.ValidationResult == EATCItem18EntryValidationResult.Invalid))
			{
				// Used as a set: several entries with the same message produce that message only
				// once.
				Dictionary<string,string> validationMessages = new Dictionary<string, string>();
				foreach (var item18Entry in _AtcItem18Entries.Where(a => a.ValidationResult == EATCItem18EntryValidationResult.Invalid))
				{
					if(validationMessages.ContainsKey(item18Entry.ValidationMessage) == false)
					validationMessages.Add(item18Entry.ValidationMessage, item18Entry.ValidationMessage);

				}

                if (validationMessages.Any())
                {
					foreach(var key in validationMessages.Keys)
					{
						// Messages are separated by line breaks, with none before the first.
						if(errorTextBuilder.Length > 0)
						{
							errorTextBuilder.AppendLine();
						}
						errorTextBuilder.Append(key);
					}
                }
				
			}
			return errorTextBuilder.ToString();

		}
		
		public void ClearCsvRemarks()
		{
			lock (syncLock)
			{
				m_CsvRemarks.Clear();
			}
		}

		/// <summary>
		/// Searches ITEM18.RMK for this remark and removes it , then adds it back if required.
		/// </summary>
		/// <param name="atcRemarks">Current replacing remark list</param>
		public void RefreshCsvRemarks(IEnumerable<IEATCRemarks> atcRemarks)
		{

			// Each RMK entry that contains a previously imported remark is removed whole,
			// including any other text it held.
			foreach (var csvRemark in m_CsvRemarks)
			{

				RemoveCompleteRMKString(csvRemark);
			}
			ClearCsvRemarks();

			// Each new remark goes through AppendCsvRemarks, which skips repeats and records it
			// again for the next refresh.
			foreach (var csvRemark in atcRemarks)
			{
				AppendCsvRemarks(csvRemark.ATCRemark);
			}


		}

		private void RemoveCompleteRMKString(string stringToRemove)
		{
			// Iterates a copy so entries can be removed from the live list during the loop; the
			// copy also validates each entry.
			foreach (var entry in GetFieldListCopy())
			{
				if (entry.Key == Item18Fields.RMK && entry.Value.Contains(stringToRemove))
					RemoveField(entry);
			}
		}

		public void RemoveRMKData(string dataContains)
		{
			foreach (ATCItem18Entry entry in GetFieldListCopy())
			{
				// Every RMK entry holding the text is rebuilt, not just the first.
				if (entry.Key == Item18Fields.RMK && entry.Value.Contains(dataContains))
				{
					string rmkValue = entry.Value;
					string[] seprator = {" "};
					string[] rmkArray = rmkValue.Split(seprator, StringSplitOptions.None);
					RemoveField(entry); // RMK removed

					// String.Replace removes every occurrence of a matching token, so with "DE"
					// the value "ABC DEF GHI" becomes "ABC  GHI" and then "ABC GHI".
					foreach (var remark in rmkArray)
					{
						if (remark.Contains(dataContains))
							rmkValue = rmkValue.Replace(remark, ""); // Replace the string which has 12CYLMLC but retains FLTNR, 
					}

					rmkValue = rmkValue.Replace("   ", " ");
					rmkValue = rmkValue.Replace("  ", " ");

					// Re-added with overwrite and lock bypass; RMK allows repeated keys, so this
					// adds a new entry rather than replacing one.
					Append(Item18Fields.RMK.ToString() + "/" + rmkValue.Trim(' '), true, true); // New RMK appended
				}

			}


		}

		public void RemoveField(IATCItem18Entry item18Field)
		{
			_AtcItem18Entries.Remove(item18Field);
		}

		public void RemoveField(string fieldName)
		{
			// Matches on key name ignoring case, removing every entry with that name.
			_AtcItem18Entries.RemoveAll(e => e.KeyName.Equals(fieldName, StringComparison.InvariantCultureIgnoreCase));
		}

		public void RemoveField(Item18Fields field)
		{
			lock (syncLock)
			{
				_AtcItem18Entries.RemoveAll(f => f.Key == field);
			}
		}

		public void RemoveField(Item18Fields field, bool exactMatch)
		{
			if (exactMatch)
				_AtcItem18Entries.RemoveAll(e => e.Key.Equals(field));
			else
			{
				// Substring match on the name, so removing INFO this way also removes an entry
				// whose key name is, for example, STAYINFO1.
				_AtcItem18Entries.RemoveAll(e => e.KeyName.ToUpperInvariant().Contains(field.ToString().ToUpperInvariant()));
			}
		}


		/// <summary>
		/// While true, AppendFields accepts only CHART_REF and TITLE entries.
		/// </summary>
		public bool IsLockedForUpdates { get; set; }

		/// <summary>
		/// Overwrite mode used by the one-argument Append.
		/// </summary>
		public bool ShouldOverwriteExistingValues { get; set; }

		/// <summary>
		/// Put before the text in ToString, and only when there is at least one entry; parsing text
		/// that starts with "-" sets it to "-".
		/// </summary>
		public string Item18Prefix { get; set; }

		#endregion

		#region Private Methods

		/// <summary>
		/// A new key is added; an identical key and value is skipped; RMK, STS and INFO may repeat
		/// and are added again; any other existing key is replaced in place only when overwriting,
		/// otherwise the new value is dropped.
		/// </summary>
		private void AppendFields(List<ATCItem18Entry> item18Fields, bool shouldOverwriteExistingValues)
		{
			foreach (var item18Field in item18Fields)
			{
				if (IsLockedForUpdates && IsFieldLocked(item18Field.Key))
					continue;
				lock (syncLock)
				{
					if (_AtcItem18Entries.Any(f => f.Key == item18Field.Key) == false)
					{
						_AtcItem18Entries.Add(item18Field);
					}
					else
					{
						if (_AtcItem18Entries.Any(f => f.Key == item18Field.Key && f.Value == item18Field.Value))
						{
							continue;
						}

						if (IsDuplicateKeyAllowed(item18Field.Key))
						{
							if (_AtcItem18Entries.FirstOrDefault(f => f.Key == item18Field.Key)?.Value == item18Field.Value)
							{
								continue;
							}
							_AtcItem18Entries.Add(item18Field);
						}
						else if (shouldOverwriteExistingValues)
						{
							int ix = _AtcItem18Entries.FindIndex(f => f.Key == item18Field.Key);
							_AtcItem18Entries[ix] = item18Field;
						}

					}
				}
			}
		}

		/// <summary>
		/// Returns true for every key except CHART_REF and TITLE, so those two are the only fields
		/// still accepted while locked.
		/// </summary>
		private bool IsFieldLocked(Item18Fields key)
		{
			//if field is TITLE or CHRDREF
			return !(key == Item18Fields.CHART_REF || key == Item18Fields.TITLE);
		}

		private bool IsDuplicateKeyAllowed(Item18Fields key)
		{
			bool isDuplicateKeyAllowed = false;

			if (key == Item18Fields.RMK || key == Item18Fields.STS  || key == Item18Fields.INFO)
			{
				isDuplicateKeyAllowed = true;
			}

			return isDuplicateKeyAllowed;
		}

		/// <summary>
		/// Returns a new list holding the same entry objects, each validated on the way.
		/// </summary>
		public List<IATCItem18Entry> GetFieldListCopy()
		{
			List<IATCItem18Entry> fieldList = new List<IATCItem18Entry>();
			foreach (IATCItem18Entry item18Entry in _AtcItem18Entries)
			{
				IATCItem18Entry item18EntryToAdd = ValidateEntry(item18Entry);
				fieldList.Add(item18EntryToAdd);
			}
			return fieldList;
		}

		public override string ToString()
		{
			string item18 = string.Empty;

			List<IATCItem18Entry> enteredFields = null;
			lock (syncLock)
			{
				// Ordering happens under the lock, but the result is built into separate lists, so
				// string formatting runs outside it.
				enteredFields = ReorderFields(_AtcItem18Entries);
			}

			foreach (var field in enteredFields)
			{
				if (string.IsNullOrEmpty(item18))
				{
					// Entries are written as "KEY/VALUE" separated by single spaces, so REG/ABC
					// and RMK/HELLO give "REG/ABC RMK/HELLO", or "-REG/ABC RMK/HELLO" with a "-"
					// prefix.
					item18 = string.Format("{0}/{1}", field.Key, field.Value);
				}
				else
				{
					item18 = string.Format("{0} {1}/{2}", item18, field.Key, field.Value);
				}
			}
			if (!(string.IsNullOrEmpty(item18)))
				item18 = Item18Prefix + item18;

			return item18;
		}

		/// <summary>
		/// STS values are merged and placed first, INFO merged and inserted at its rank, RMK merged
		/// and put after the ranked fields, and fields with no rank go last in arrival order.
		/// </summary>
		private List<IATCItem18Entry> ReorderFields(List<IATCItem18Entry> fields)
		{
			List<IATCItem18Entry> orderedFieldList = new List<IATCItem18Entry>();
			List<IATCItem18Entry> rmkFields = new List<IATCItem18Entry>();
			List<IATCItem18Entry> staFields = new List<IATCItem18Entry>();
			List<IATCItem18Entry> infoFields = new List<IATCItem18Entry>();
			List<IATCItem18Entry> otherFields = new List<IATCItem18Entry>();
			foreach (IATCItem18Entry field in fields)
			{
				if (field.Key == Item18Fields.RMK)
				{
					rmkFields.Add(field);
				}
				else if (field.Key == Item18Fields.STS)
				{
					staFields.Add(field);

				}
				else if (field.Key == Item18Fields.INFO)
				{
					infoFields.Add(field);

				}
				else
				{
					// The first ordinary field is added without a rank check, so it stays in the
					// ranked list even when its name has no rank.
					if (orderedFieldList.Count == 0)
					{
						//add first
						orderedFieldList.Add(field);
					}
					else
					{
						// Insertion sort: each field goes before the first entry with a higher
						// rank, and after entries with an equal rank.
						int ix = GetFieldIndex(orderedFieldList, field);
						if (ix >= 0)
						{
							orderedFieldList.Insert(ix, field);
						}
						else
						{
							otherFields.Add(field);
						}
					}
				}

			}

			if (staFields.Count > 0)
			{
				orderedFieldList.Insert(0, GetItem18FieldFromFieldList(Item18Fields.STS.ToString(), staFields));
			}

			if (infoFields.Count > 0)
			{
				IATCItem18Entry infoField = GetItem18FieldFromFieldList(Item18Fields.INFO.ToString(), infoFields);
				int ix = GetFieldIndex(orderedFieldList, infoField);
				orderedFieldList.Insert(ix, infoField);
			}

			if (rmkFields.Count > 0)
			{
				orderedFieldList.Add(GetItem18FieldFromFieldList(Item18Fields.RMK.ToString(), rmkFields));
			}

			foreach (IATCItem18Entry fieldEntry in otherFields)
			{
				orderedFieldList.Add(fieldEntry);
			}

			return orderedFieldList;
		}

		private int GetFieldIndex(List<IATCItem18Entry> fields, IATCItem18Entry field)
		{
			// Returns -1 when the field has no rank, else the index of the first entry ranked
			// higher, else the list length; with entries ranked 2 and 5, a field ranked 3 gets
			// index 1.
			int insertIndex = -1;
			int order = GetOrderIndex(field);

			if (order < 0)
				return insertIndex;

			for (int i = 0; i < fields.Count; i++)
			{
				IATCItem18Entry fieldOrder = fields[i];
				int entryOrder = GetOrderIndex(fieldOrder);
				if (entryOrder > order)
				{
					insertIndex = i;
					break;
				}

			}

			if (insertIndex == -1)
			{
				insertIndex = fields.Count;
			}

			return insertIndex;
		}

		private int GetOrderIndex(IATCItem18Entry field)
		{
			int fieldOrder = -1;

			for (int i = 0; i <= Item18FieldOrder.Count - 1; i++)
			{
				// The rank name is upper-cased but the key name is compared as stored, so this
				// matching relies on key names already being upper case.
				if (Item18FieldOrder[i].ToUpperInvariant() == field.KeyName)
				{
					fieldOrder = i;
					break;
				}
			}

			return fieldOrder;
		}

		private string ReplaceStandardRemarkValues(string remarks)
		{
			string remarksReplaced = remarks;
			if (string.IsNullOrEmpty(remarksReplaced))
			{
				return remarksReplaced;
			}

			// Expands every occurrence of the short IFPS reroute code into the full phrase.
			remarksReplaced = remarksReplaced.Replace(RouteChangeByIFPSAcceptedShortText, RouteChangeByIFPSAccepted);

			return remarksReplaced;
		}

		private IATCItem18Entry GetItem18FieldFromFieldList(string fieldName, IEnumerable<IATCItem18Entry> fieldList)
		{
			StringBuilder fieldValueBuilder = new StringBuilder();
			// Longest values come first so shorter values contained in them are dropped: "HOSP
			// HUM" then "HOSP" merges to "HOSP HUM".
			foreach (IATCItem18Entry field in fieldList.OrderByDescending(f => f.Value.Length).ToList())
			{
				if (fieldValueBuilder.Length == 0)
				{
					fieldValueBuilder.Append(field.Value);
				}
				else if (fieldValueBuilder.ToString().IndexOf(field.Value, StringComparison.Ordinal) < 0)
				{ //Do Not add if already exists.
					fieldValueBuilder.AppendFormat(" {0}", field.Value);
				}
			}
			return new ATCItem18Entry(fieldName, fieldValueBuilder.ToString());
		}
		#endregion Private Methods


		#region IATCItem18Entry utility

		/// <summary>
		/// Splits the value of ITEM18 field into individual IATCItem18Entry fields
		/// </summary>
		/// <param name="item18Text"></param>
		/// <returns></returns>
		private List<ATCItem18Entry> SeparateItem18TextFields(string item18Text)
		{
			List<ATCItem18Entry> item18Entries = new List<ATCItem18Entry>();
			if (string.IsNullOrEmpty(item18Text))
			{
				return item18Entries;
			}

			// Text without a slash has no field names, so all of it is treated as a remark.
			if (item18Text.IndexOf("/", StringComparison.Ordinal) < 0)
			{
				item18Text = "RMK/" + item18Text;
			}

			// GetFieldCollection matches on text that has been trimmed with any leading "-"
			// removed, and the same steps follow here so the match positions line up with this
			// text.
			MatchCollection fieldsCollection = GetFieldCollection(item18Text);
			item18Text = item18Text.Trim();
			if (item18Text.StartsWith("-"))
			{
				item18Text = item18Text.Substring(1);
			}

			// For "REG/ABC RMK/HELLO WORLD" the matches sit at 0 and 7: the first value is cut
			// from 0 to 7 and gives "ABC", and the last runs to the end and gives "HELLO WORLD".
			if (fieldsCollection.Count > 0)
			{
				for (int i = 0; i <= fieldsCollection.Count - 1; i++)
				{
					Match fieldMatch = fieldsCollection[i];
					// The match may include a leading space, which Trim removes along with the
					// slash, so " RMK/" becomes "RMK".
					string fieldName = fieldMatch.Value.Replace("/", "").Trim().ToUpperInvariant();
					string fieldValue;
					int startIndex = fieldMatch.Index;

					if (i == fieldsCollection.Count - 1)
					{
						fieldValue = item18Text.Substring(startIndex).Trim();
						fieldValue = fieldValue.Substring(fieldValue.IndexOf("/", StringComparison.Ordinal) + 1);
					}
					else
					{
						int nextSubString = (fieldsCollection[i + 1].Index) - startIndex;
						fieldValue = item18Text.Substring(startIndex, nextSubString).Trim();
						fieldValue = fieldValue.Substring(fieldValue.IndexOf("/", StringComparison.Ordinal) + 1);
					}
					// Values are upper-cased, so case differences do not count as new values when
					// merged.
					fieldValue = fieldValue.ToUpperInvariant();
					ATCItem18Entry entry = new ATCItem18Entry(fieldName, fieldValue);
					
					item18Entries.Add(entry);
				}
			}

			return item18Entries;
		}


		/// <summary>
		/// Uses regex to identify the fields within ITEM18 field values.
		/// </summary>
		/// <param name="item18Text"></param>
		/// <returns></returns>
		private MatchCollection GetFieldCollection(string item18Text)
		{
			// Returns null on empty input; the only caller here has already returned on empty
			// text.
			MatchCollection collection = null;
			if (string.IsNullOrEmpty(item18Text))
				return collection;

			item18Text = item18Text.Trim();
			// Setting the prefix here is a side effect of parsing, so a later ToString starts with
			// "-".
			if (item18Text.StartsWith("-"))
			{
				//Old B737 ICAO fp based trip - used ITEM18 # prefix to indicate modified Item 18.
				Item18Prefix = "-";
				item18Text = item18Text.Substring(1);
			}

			// Field names are three or four word characters followed by a slash, at the start or
			// after whitespace, plus STAYINFO1 to STAYINFO9.
			collection = Regex.Matches(item18Text,
				@"(^\w{3,4}\/|\s\w{3,4}\/|STAYINFO[1-9]/)",
				RegexOptions.IgnoreCase);
			return collection;
		}

		/// <summary>
		/// Validates the enetry for consistency anbd correctness
		/// </summary>
		/// <param name="entry">ITEM18 entry</param>
		/// <returns></returns>
		public IATCItem18Entry ValidateEntry(IATCItem18Entry entry)
		{
			// Sets the result on the given entry and returns that same object; keys other than STS
			// and RMK are left untouched and stay NotSet.
			switch (entry.Key)
			{
				case Item18Fields.STS:
					{
						if (string.IsNullOrWhiteSpace(entry.Value))
						{
							entry.ValidationResult = EATCItem18EntryValidationResult.Invalid;
							entry.ValidationMessage = ATCItem18ResourceTexts.STSKeywordIsEmpty_Message;
							return entry;
						}

						// Every token must be a known keyword; the first unknown one marks the
						// entry invalid with a message naming it.
						string[] STSTokenizer = entry.Value.Split(' ');
						foreach (string sts in STSTokenizer)
						{
							if (string.IsNullOrWhiteSpace(sts)) continue;

							string s = sts.ToUpperInvariant().Trim();
							switch (s)
							{
								case "ALTRV":
								case "ATFMX":
								case "STATE":
								case "MARSA":
								case "FLTCK":
								case "SAR":
								case "HUM":
								case "FFR":
								case "HEAD":
								case "HOSP":
								case "NONRVSM":
								case "MEDEVAC":
								case "HAZMAT":
									entry.ValidationResult = EATCItem18EntryValidationResult.Valid;
									entry.ValidationMessage = string.Empty;
									break;
								default:
									entry.ValidationResult = EATCItem18EntryValidationResult.Invalid;
									entry.ValidationMessage = string.IsNullOrWhiteSpace(s) ? ATCItem18ResourceTexts.STSKeywordIsEmpty_Message : string.Format(ATCItem18ResourceTexts.STSKeywordInvalid_Message, s);
									return entry;
							}
						}

					}
					break;
				case Item18Fields.RMK:
					{
						// An RMK entry is valid unless a token fails ValidateRemark, so an empty
						// remark counts as valid.
						entry.ValidationResult = EATCItem18EntryValidationResult.Valid;
						entry.ValidationMessage = string.Empty;
						if (string.IsNullOrWhiteSpace(entry.Value))
						{
							return entry;
						}

						string[] RMKTokenizer = entry.Value.Split(' ');
						entry.ValidationMessage = ValidateRemark(RMKTokenizer);
						if (!string.IsNullOrEmpty(entry.ValidationMessage))
						{
							entry.ValidationResult = EATCItem18EntryValidationResult.Invalid;

						}
					}
					break;
			}
			return entry;
		}

		private string ValidateRemark(string[] remarks)
		{
			// Letters, digits, colon, plus and space only, so a token such as "A-B" or "A/B" fails
			// and is named in the message.
			Regex regRemarks = new Regex("^[a-zA-Z0-9\\: +]+$");
			foreach (string remark in remarks)
			{
				if (string.IsNullOrEmpty(remark)) continue;

				if (!regRemarks.IsMatch(remark))
				{
					return string.Format(
						"One or more invalid characters found. (Please ensure NOT to have / or - under remarks, but use empty space instead): {0}", remark);
				}
			}
			return string.Empty;
		}


		public bool IsValid
		{
			get
			{
				if (_AtcItem18Entries == null || _AtcItem18Entries.Any() == false)
					return true;

				// Entries are validated lazily here as in GetValidationError, and entries left
				// NotSet count as valid.
				foreach (var item18Entry in _AtcItem18Entries.Where(a => a.ValidationResult == EATCItem18EntryValidationResult.NotSet))
				{
					ValidateEntry(item18Entry);
				}
				if (_AtcItem18Entries.Any(a => a.ValidationResult == EATCItem18EntryValidationResult.Invalid))
				{
					return false;
				}
				return true;
			}
		}


		#endregion IATCItem18Entry utility
	}
}
