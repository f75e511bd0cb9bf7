using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using System;

namespace SelnoTix.Domain.ASFlight.Entity.FlightCalculation
{
	/// <summary> Class holds a Flight Log and a Flight Calculator </summary>>
	public class EFlightLogProxy : EFlightLog, IObserver
	{
		private EFlightLog m_FlightLog;
		private EThreadedFlightCalculator m_FlightCalculator;
		private int m_CurrentCalculationIndex = -1;
		private FlightLogSubject m_FlightLogSubject = new FlightLogSubject();
		/// <summary>
		/// Static, so all proxies register and raise the same event instance.
		/// </summary>
		public static FlightLogChangedEvent s_FlightLogChangedEvent = new FlightLogChangedEvent();

		/// <summary> Use this proxy to get informed if something happend to the FlightLog or FlightLogCalculation respectively
		/// </summary>
		public EFlightLogProxy( EFlightLog previousFlightLog, EThreadedFlightCalculator flightCalculator, int calculationIdx, IObserver flightLogObserver )
		{
			m_FlightCalculator = flightCalculator;
			// The previous log stays current until this calculation ends; failure or abort
			// replaces it with null.
			m_FlightLog = previousFlightLog;
			m_CurrentCalculationIndex = calculationIdx;

			// default Observers
			m_FlightCalculator.Subscribe(this);
			// The event is registered before any observer subscribes, so the notification in
			// Update has an event to raise.
			m_FlightLogSubject.RegisterEvent(s_FlightLogChangedEvent);
			if ( flightLogObserver != null )
			{
				m_FlightLogSubject.Subscribe(flightLogObserver);
			}
		}

		/// <summary>Returns the Current flight log</summary>
		public EFlightLog CurrentFlightLog
		{
			get
			{
				return m_FlightLog;
			}
		}

		/// <summary> Default notification</summary>
		public bool Update( ISubject source, IEvent raisedEvent, EventArgs args = null )
		{
			// End Event
			if ( (raisedEvent.Name == m_FlightCalculator.CalculationFailedEventName) ||
				 (raisedEvent.Name == m_FlightCalculator.CalculationAbortedEventName) ||
				 (raisedEvent.Name == m_FlightCalculator.CalculationEndedEventName) )
			{
				// ignore others than the current
				if ( ((ECalculationEventArgs)args).CalcIndex == m_CurrentCalculationIndex )
				{
					// Checking the source as well as the index ignores events from another
					// calculator that uses the same index.
					if ( m_FlightCalculator != null && source == m_FlightCalculator )
					{
						// Unsubscribes first so later events from the calculator for this run are
						// not handled again.
						m_FlightCalculator.Unsubscribe(this);

						// On failure or abort listeners are notified as well and read a null
						// CurrentFlightLog.
						bool hasNotify = true;
						if ( raisedEvent.Name == m_FlightCalculator.CalculationFailedEventName || raisedEvent.Name == m_FlightCalculator.CalculationAbortedEventName )
						{
							// we don't have a calculation
							m_FlightLog = null;
							hasNotify = m_FlightLogSubject.NotifyObservers(s_FlightLogChangedEvent, new FlightLogChangedEventArgs(this));
						}
						else
						{
							if ( raisedEvent.Name == m_FlightCalculator.CalculationEndedEventName )
							{
								// we have a flightlog from the calculator
								m_FlightLog = m_FlightCalculator.GetFlightLog(m_CurrentCalculationIndex);
							}
							// Listeners get this proxy, not the log, and read the result through
							// CurrentFlightLog.
							hasNotify = m_FlightLogSubject.NotifyObservers(s_FlightLogChangedEvent, new FlightLogChangedEventArgs(this));
						}
						// stop further notifications
						m_FlightLogSubject.StopNotify = true;
						// Notification is stopped after the first end event, so listeners hear
						// about each proxy at most once.
						return hasNotify;
					}
				}
			}

			// False for any event that is not an end event of the current calculation from this
			// calculator.
			return false;
		}

		// We are not implementing these methods because the Update-Methods of the IObserverinterface is much better than this
		public void OnCompleted()
		{
			// Only Update is used for notifications; these other observer callbacks throw if
			// called.
			throw new NotSupportedException();
		}

		public void OnError( Exception error )
		{
			throw new NotSupportedException();
		}

		public void OnNext( Tuple<IEvent, ISubject> value )
		{
			throw new NotSupportedException();
		}

		public void OnExceptionoccurred( ASException ex )
		{
			throw new NotSupportedException();
		}
	}
}
