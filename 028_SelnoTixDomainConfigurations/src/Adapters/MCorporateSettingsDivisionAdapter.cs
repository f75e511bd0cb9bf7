/*
 * Reads and writes the typed settings of one named division inside a shared corporate settings
 * tree. The constructor looks up the division's node by DivisionName, and each getter returns its
 * default while that node is absent. Stored values are strings, which the getters parse back into
 * booleans, integers, doubles, enums and dollar amounts. Writing a value creates the division node
 * on first use, and SaveToFile hands the whole tree to the tree's source for saving.
 */
using System;
using System.IO;
using System.Globalization;

using SelnoTix.Foundation.ConfigurationsFoundation;
using SelnoTix.Utility.ASUnits.Currency;

namespace SelnoTix.Domain.Configurations.Adapters
{
	public abstract class MCorporateSettingsDivisionAdapter 
	{
		private readonly FSettingsTree m_CorporateSettings;
		/// <summary>
		/// Stays null when the corporate tree is null or has no node for this division, until
		/// SetObjectValue creates it.
		/// </summary>
		private FSettingsTree m_Settings;
		private FCorporateSettings m_Source;

		internal abstract string DivisionName { get; }

		protected MCorporateSettingsDivisionAdapter(FSettingsTree corporateSettings)
		{
			m_CorporateSettings = corporateSettings;
			if (corporateSettings == null) return;
			m_Settings = (FSettingsTree) corporateSettings.FindNode(DivisionName, true);
			if (corporateSettings.Source is FCorporateSettings)
				m_Source = (FCorporateSettings)corporateSettings.Source;
		}

		internal void SaveToFile()
		{
			m_Source.SaveTree(CorporateSettings);
		}
		internal FSettingsTree CorporateSettings { get { return m_CorporateSettings; } }
		internal bool GetBooleanValue(string name, bool defaultValue, string trueValue = "1")
		{
			if (m_Settings == null) 	return defaultValue;
			// A missing entry yields trueValue or "", so the default comes back unchanged, and any
			// stored text other than trueValue reads as false.
			return GetStringValue(name, (defaultValue ? trueValue : "")) == trueValue;
		}
		internal int GetIntegerValue(string name, int defaultValue)
		{
			if (m_Settings == null) return defaultValue;
			int value;
			if(int.TryParse(GetStringValue(name, defaultValue.ToString()), out value))
				return value;
			throw new Exception(
				string.Format("Error while reading '{0}' settings. Setting '{1}' is not a valid integer.", DivisionName, name));			
		}
		internal string GetStringValue(string name, string defaultValue = "")
		{
			return m_Settings == null ? defaultValue : m_Settings.GetValue<string>(name, defaultValue);
		}
		internal double GetDoubleValue(string name, double defaultValue = 0.0d)
		{
			if (m_Settings == null) return defaultValue;

			double value;
			var doubleValue = m_Settings.GetValue(name, defaultValue.ToString(CultureInfo.InvariantCulture));
			// Only digits and a decimal point are accepted, so "2.5" parses but "-2.5" or "1e3"
			// throws.
			if (double.TryParse(doubleValue, NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, out value)) 				
				return value;
			throw new Exception(
				string.Format("Error while reading '{0}' settings. Setting '{1}' is not a valid double.", DivisionName, name));
		}
		internal Enum GetEnumValue(string name, Enum defaultValue)
		{
			var strValue = GetStringValue(name, defaultValue.ToString());
			try
			{
				// A stored name that does not match a member of the default's enum type falls back
				// to the default instead of throwing.
				return (Enum)Enum.Parse(defaultValue.GetType(), strValue);
			}
			catch (Exception)
			{
				return defaultValue;
			}
		}
		internal ASMoney GetMoneyValue(string name, ASMoney defaultValue = null)
		{
			// Like the other getters, a missing entry reads as defaultValue, or zero when none is
			// given.
			if (m_Settings == null) return defaultValue ?? ASMoney.Create(new Dollar(), 0.0d);

			double value;
			var storedValue = m_Settings.GetValue(name, (string) null);
			if (storedValue == null) return defaultValue ?? ASMoney.Create(new Dollar(), 0.0d);
			// Both separators are mapped to the current culture's decimal separator, so "12,50"
			// and "12.50" both read as 12.5 dollars.
			var moneyValue = 
				storedValue
					.Replace(",", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator)
						.Replace(".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator);
			if (double.TryParse(moneyValue, out value)) 				
				return ASMoney.Create<Dollar>(value);
			throw new Exception(
				string.Format("Error while reading '{0}' settings. Setting '{1}' is not a valid money value.", DivisionName, name));
		}
		internal void SetMoneyValue(string name, ASMoney value)
		{
			if (value == null)
				throw new InvalidDataException(
				string.Format("Error setting '{0}' settings. Setting '{1}' is not a valid money value.", DivisionName, name));
			// Written in the current culture, which GetMoneyValue reads back by normalising either
			// separator.
			SetObjectValue(name, (value.In<Dollar>()).ToString(CultureInfo.CurrentCulture));
		}
		/// <summary>
		/// "1" matches GetBooleanValue's default trueValue, so the value reads back as written.
		/// </summary>
		internal void SetValue(string name, bool value)		{		SetObjectValue(name, value ? "1" : "0");	}
		internal void SetValue(string name, string value)	{		SetObjectValue(name, value);				}
		internal void SetValue(string name, int value)		{		SetObjectValue(name, value);				}
		internal void SetValue(string name, double value)	{		SetObjectValue(name, value);				}
		internal void SetValue(string name, Enum value)		{		SetObjectValue(name, value.ToString());		}

		private void SetObjectValue(string name, object value)
		{
			if (m_Settings == null)
			{
				// Creates the division node on first write and attaches it to the corporate tree,
				// so later reads find it.
				m_Settings = new FSettingsTree(DivisionName, CorporateSettings);
				CorporateSettings.AddItem(m_Settings);
			}
			var leaf = m_Settings.FindData(name, false);
			// An existing leaf keeps its place and only its value changes, so a name is never
			// stored twice.
			if (leaf == null)
			{
				m_Settings.AddItem(new FSettingsLeaf(name, value, m_Settings));
				return;
			}
			leaf.Value = value;
		}
	}
}
