/*
 * Formats a per-ton gain or loss figure, taking the currency sign from the user's settings.
 */
using ASInterfaces.UserInterfaces;
using System;

namespace SelnoTix.Domain.ASFlight.Entity.GainLoss
{
	public class EGainLossFormatProvider
	{
		private IUser m_User;

		public EGainLossFormatProvider (IUser user)
		{
			m_User = user;
		}

		public string FormatGainLossString (
			double value,
			int numberOfDecimals = 0
		)
		{
			// Only the upper bound is checked, so a value below -1,000,000 still formats normally.
			if (value > 1000000 || double.IsNaN (value))
			{
				return "(not available)";
			}
			var s_CurrencySymbol =
				ASConfiguration.EApplication.UserInstance (m_User)
					.UserSettings.GainLossValuesInEUR ? "€" : "$";

			var s_CorrectedValue = Math.Round (value, numberOfDecimals);
			// The sign is tested after rounding: -12.6 with zero decimals gives "LOSS 13 €/ton",
			// while -0.3 rounds to -0, which is not below zero and reads "GAIN 0".
			var s_GainLossText = s_CorrectedValue < 0 ? "LOSS" : "GAIN";
			return String.Format (
				"{0} {1} {2}/ton",
				s_GainLossText, Math.Abs (s_CorrectedValue), s_CurrencySymbol
			);
		}
	}
}
