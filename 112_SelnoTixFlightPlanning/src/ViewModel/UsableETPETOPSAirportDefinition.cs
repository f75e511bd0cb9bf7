/*
 * Adds a selection flag to an airport validator. Every set of IsSelected stores the value, raises
 * IsSelectedChanged with null event args, then sends a property-changed notification, even when
 * the value is unchanged.
 */
using System;
using System.Runtime.CompilerServices;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.Airport.Validation;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.FlightPlanning.ViewModel
{
	public class UsableETPETOPSAirportDefinition : AirportValidator
	{
		private  Boolean m_IsSelected;

		public Boolean IsSelected
		{
			get { return (m_IsSelected); }
			set
			{
				m_IsSelected = value;
				OnIsSelectedChanged();

				NotifyPropertyChanged("IsSelected");
			}
		}

		public event EventHandler IsSelectedChanged;

		private void OnIsSelectedChanged()
		{
			IsSelectedChanged?.Invoke(this, null);
		}
	}
}
