namespace SelnoTix.Domain.ASFlight.Mediator
{
	using System;
	using System.Collections.Generic;
	using System.Linq;
	using SelnoTix.Domain.ASFlight.Entity.StandardAlternate;
	using SelnoTix.Domain.ASFlight.FlightSpecification;
	using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
	using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
	using SelnoTix.Domain.ASInterfaces.Enums;
	using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
	using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
	using SelnoTix.Domain.ASLocation;
	using SelnoTix.Domain.ASLocation.Locator;
	using SelnoTix.Domain.ASMediator;
	using SelnoTix.Domain.ASMediator.Managers;
	using SelnoTix.NavigationDatabase.Interfaces;
	using global::ASInterfaces.ManagerInterfaces;
	using global::ASInterfaces.UserInterfaces;
	using SelnoTix.Domain.ASRoute;
	using ASFlight.Mediator.Adapters.StandardAlternate;

	/// <summary>
	/// Represents the standard alternate manager.
	/// </summary>
	public class MStandardAlternateManager : MBaseUserManager<string, IAirport>, IMStandardAlternateManager
	{
		private ASFlight.Mediator.Adapters.StandardAlternate.IMStandardAlternateAdapter m_Adapter;
		private EStandardAlternateMatcher m_StdMatcher = null;
		private IUserSettings m_UserSettings;

		/// <summary>
		/// Initializes a new instance of the <see cref="MStandardAlternateManager" /> class.
		/// </summary>                
		/// <param name="owner">The owner repository</param>
		/// <param name="user">The current user</param>
		internal MStandardAlternateManager(IUserSpecificManagersRepository owner, IUser user) : base(user)
		{
            m_UserSettings = ASConfiguration.EApplication.UserInstance(user).UserSettings;
			m_Adapter = this.getAdapter();
		}

		/// <summary>
		/// Handle the DataChange event
		/// </summary>        
		/// <param name="sender">The sender parameter</param>
		/// <param name="e">The e parameter</param>
		private void userDataAdapter_DataChanged(object sender, EventArgs e)
		{
			// A fresh adapter is created and the matcher is cleared, so that the next lookup reads
			// the changed data.
			this.m_Adapter = this.getAdapter();
			this.m_StdMatcher = null;
		}

		/// <summary>
		/// Creates a manager instance for the user of the owner repository.
		/// </summary>
		public static MStandardAlternateManager CreateManagerInstance(IUserSpecificManagersRepository owner)
		{
			return new MStandardAlternateManager(owner, owner.User);
		}

		/// <summary>
		/// Gets the standard alternate airports.
		/// </summary>
		/// <param name="flightSpec">The flight specification.</param>
		public IEnumerable<IEStandardAlternateProposal> GetStandardAlternateAirports(IEFlightSpecification flightSpec)
		{			
			// The matcher is built lazily from the adapter's data and is dropped when that data
			// changes, so the next call reloads it.
			if( m_StdMatcher == null )
			{
				m_StdMatcher = new EStandardAlternateMatcher( m_Adapter.GetStandardAlternates() );
			}

			return m_StdMatcher.GetStandardAlternates( flightSpec as EFlightSpecification );
		}

		/// <inheritdoc/>
		public void Recalculate( 
			IEFlightSpecification iFlightSpec, 
			IAirport lastDestinationAirportUsedForStandardAlternate,
			IAirport lastDestinationAirportUsedForStandardAlternate2 )
		{
			// iFlightSpec must be an EFlightSpecification; any other type gives null here.
			var flightSpec = iFlightSpec as EFlightSpecification;

			// EstimatedArrivalTime calculation without knowing Standard Destination EET.
			//
			if( ! flightSpec.HasScheduledTimeOFArrival() )
			{
				EFlightRoute route = flightSpec.FlightRoute;

				// A route time of zero minutes or less is treated as unknown and falls back to the
				// draft calculation.
				if( route?.RouteTime != null && route != null && route.RouteTime.In(new SelnoTix.Utility.ASUnits.Time.Minute()) > 0 )
				{
					// For example, a departure of 10:00 with a route time of 95 minutes gives an
					// estimated arrival of 11:35.
					flightSpec.EstimatedArrivalTime = flightSpec.DepartureTime.Add( route.RouteTime.AsTimeSpan() );
				}
				else
				{
					// use PPS calculation. In this case, there are no medfuel information yet. can be ZeroFuel.
					// 
					var flcAdapter = new ASFlight.FlightCalculation.PPSDraftFlightCalculatorAdapter();
					// If the draft or its destination time is null, EstimatedArrivalTime keeps its
					// previous value.
					IFlightLog draft = flcAdapter.CalculateDraftFlightLog( flightSpec, flightSpec.FlightRoute, ASFlight.FlightCalculation.EFlightCalculationType.Main );

					if( draft != null && draft.FlightDestinationTime != null )
					{
						flightSpec.EstimatedArrivalTime = flightSpec.DepartureTime.Add(	draft.FlightDestinationTime.AsTimeSpan() ); // based on estimated arrival time in the achieved level.
					}
				}
			}

			var standardAlternates = this.GetStandardAlternates( flightSpec );

			// The destination is compared by reference, so a different airport instance for the
			// same destination still counts as a change and rebuilds the list.
			if( !object.ReferenceEquals( lastDestinationAirportUsedForStandardAlternate, flightSpec.DestinationAirport ) )
			{
				flightSpec.StandardAlternateAirportList = GetStandardAlternateAirportList( standardAlternates );
			}
			
			
			
			
			
			

			// START - standard ALT1 calculation
			
			if( flightSpec.ALT1Route == null || flightSpec.ALT1Route.ATCRoute.ToUpperInvariant() == EFlightRoute.DCTString )
			{
				// When the destination instance is unchanged since the last run, the existing ALT1
				// together with its route and level is left as it is.
				if( !object.ReferenceEquals( lastDestinationAirportUsedForStandardAlternate, flightSpec.DestinationAirport ) && flightSpec.StandardAlternateAirportList.Any() )
				{
					IAirport newAlt1Airport = null;

					foreach( IEStandardAlternateAirport stdAlt1Airport in flightSpec.StandardAlternateAirportList )
					{
						bool selectThisNewAlternate = false;

						if( stdAlt1Airport != null )
						{
							newAlt1Airport = stdAlt1Airport.AlternateAirport;

							// With no ALT1 yet, the first non-null airport in list order is
							// chosen.
							if( flightSpec.ALT1 == null ) // No ALT1 is selected yet by flight spec. not even specified
							{
								if( newAlt1Airport != null ) // if newly selected airport from ALT matched list is not null
								{
									selectThisNewAlternate = true;
								}
							}
							else // if ALT1 airport for the current spec is not null. Its not specified for the first Time. Its should be selected and recalculated
							{
								// With an ALT1 already set, it is only refreshed if the list holds
								// an airport with the same Identifier; an ALT1 that is not in the
								// list keeps its current route and level.
								if( newAlt1Airport != null && newAlt1Airport.Identifier == flightSpec.ALT1.Identifier )
								{
									selectThisNewAlternate = true;
								}
							}
						}

						if( selectThisNewAlternate )
						{
							// find altenate airport from "stdAlt1Airport.AlternateAirport" . but before all, ALT1 should be selected
							flightSpec.ALT1 = newAlt1Airport;

							flightSpec.RouteToALT1 = DetectRouteToAlternate( flightSpec.Aircraft, stdAlt1Airport.RouteToAlternate );

							// ALT1 and its route are already stored at this point; without
							// positions only the initial flight level is skipped.
							if( flightSpec.DestinationAirport == null ||
								flightSpec.DestinationAirport.Position == null ||
								flightSpec.ALT1.Position == null )
							{
								break;
							}

							int initialFLAlt1 = MFlightLevelCalculator.GetInitialFlightlevel( flightSpec, flightSpec.DestinationAirport, newAlt1Airport, true );
							flightSpec.SetFlightLevelAlt1( initialFLAlt1, EFlightLevelSource.ByCalculator );
							break;
						}
					}
				}
			}

			// END - standard ALT1 calculation




			if( flightSpec.ALT1 == null )
			{
				// ALT2 is only handled when an ALT1 exists.
				return;
			}




			// START - standard ALT2 calculation

			if( flightSpec.ALT2Route == null || flightSpec.ALT2Route.ATCRoute.ToUpperInvariant() == EFlightRoute.DCTString )
			{
				// A second alternate is chosen if either the user settings or the aircraft ask for
				// two.
				if( (m_UserSettings != null && m_UserSettings.Use2StandardALTs) || flightSpec.Aircraft.Use2StandardALTs )
				{
					// This uses its own last-destination value, so ALT2 can be recalculated on a
					// run where ALT1 was not.
					if( !object.ReferenceEquals( lastDestinationAirportUsedForStandardAlternate2, flightSpec.DestinationAirport ) && flightSpec.StandardAlternateAirportList.Any() )
					{
						IAirport newAlt2Airport = null;

						foreach( IEStandardAlternateAirport stdAlt2Airport in flightSpec.StandardAlternateAirportList )
						{
							bool selectThisNewAlternate = false;

							if( stdAlt2Airport != null )
							{
								newAlt2Airport = stdAlt2Airport.AlternateAirport;

								// An airport that is the same instance as ALT1, or has the same
								// Identifier, is skipped.
								if( object.ReferenceEquals(	newAlt2Airport, flightSpec.ALT1 ) || ( newAlt2Airport != null && newAlt2Airport.Identifier == flightSpec.ALT1.Identifier ) )
								{
									continue;
								}

								if( flightSpec.ALT2 == null ) // No ALT2 is selected yet by flight spec. not even specified
								{
									if( newAlt2Airport != null ) // if newly selected airport from ALT matched list is not null
									{
										selectThisNewAlternate = true;
									}
								}
								else // if ALT2 airport for the current spec is not null. Its not specified for the first Time. Its should be selected and recalculated
								{
									if( newAlt2Airport != null && newAlt2Airport.Identifier == flightSpec.ALT2.Identifier )
									{
										selectThisNewAlternate = true;
									}
								}
							}

							if( selectThisNewAlternate )
							{
								// find altenate airport from "stdAlt2Airport.AlternateAirport" . but before all, ALT2 should be selected
								flightSpec.ALT2 = newAlt2Airport;

								flightSpec.RouteToALT2 = DetectRouteToAlternate( flightSpec.Aircraft, stdAlt2Airport.RouteToAlternate );

								IAirport flightSpec_DestinationAirport = flightSpec.DestinationAirport;

								// In the NONJAR case the ALT2 level is worked out from ALT1
								// instead of from the destination.
								if( flightSpec.UseNONJARCalculation )
								{
									flightSpec_DestinationAirport = flightSpec.ALT1;
								}

								// As with ALT1, ALT2 and its route stay set even when the level
								// cannot be calculated.
								if( flightSpec_DestinationAirport == null ||
									flightSpec_DestinationAirport.Position == null ||
									flightSpec.ALT2.Position == null )
								{
									break;
								}

								int initialFLAlt2 = MFlightLevelCalculator.GetInitialFlightlevel( flightSpec, flightSpec_DestinationAirport, newAlt2Airport, true );
								flightSpec.SetFlightLevelAlt2( initialFLAlt2, EFlightLevelSource.ByCalculator );

								break;
							}
						}
					}
				}
			}

			// END - standard ALT2 calculation
		}


		/// <summary>
		/// Gets the standard alternate airports.
		/// </summary>
		/// <param name="flightSpec">The flight specification.</param>
		public IEnumerable<IEStandardAlternateProposal> GetStandardAlternates( EFlightSpecification flightSpec )
		{
			var retList = new List<IEStandardAlternateProposal>();

			foreach( IEStandardAlternateProposal stdAlternate in this.GetStandardAlternateAirports(flightSpec) )
			{
				string routeToAlternate = null;

				// The route text is kept only for a single-airport proposal or when it resolves to
				// "Y". For example, a proposal with three airports and a literal route gives three
				// entries, each with a null route.
				if( stdAlternate.AlternateAirports.Count() == 1 || this.DetectRouteToAlternate( null, stdAlternate.RouteToAlternate ) == "Y" )
				{
					routeToAlternate = stdAlternate.RouteToAlternate;
				}

				// Each airport becomes its own single-airport proposal for the current
				// destination.
				foreach( IAirport alternateAirport in stdAlternate.AlternateAirports )
				{
					var alternateList = new List<IAirport>();
					alternateList.Add( alternateAirport );


					// calculate FL / or perform other calculation types || done from another method

					var std = new EStandardAlternate
					{ 
						AlternateAirports = alternateList, 
						DestinationAirport = flightSpec.DestinationAirport,
						RouteToAlternate = routeToAlternate
					};

					retList.Add( std );
				}
			}

			return retList;
		}



		/// <summary>
		/// Detects the route to alternate.
		/// </summary>
		/// <param name="aircraft">The aircraft.</param>
		/// <param name="routeToAlternateFromCSV">The route to alternate text from CSV.</param>
		private string DetectRouteToAlternate( IEAircraft aircraft, string routeToAlternateFromCSV ) 
		{
			string retVal = string.Empty;

			if( ! string.IsNullOrEmpty( routeToAlternateFromCSV ) )
			{
				// "Y", "YES" and "ROUTE" match in any letter case and are all reduced to the
				// marker "Y".
				string fromcsv = routeToAlternateFromCSV.ToUpper();

				if( fromcsv.ToUpper().Equals( "Y" ) || fromcsv.ToUpper().Equals( "YES" ) || fromcsv.ToUpper().Equals( "ROUTE" ) )
				{
					retVal = "Y";
				}
				else if( fromcsv.Length > 0 )
				{
					// Any other text is handed back unchanged, in its original case, as a literal
					// route.
					retVal = routeToAlternateFromCSV;
				}
			}
			else if( ( m_UserSettings != null && m_UserSettings.RouteToAlternate ) || ( aircraft != null && aircraft.UseCompulsaryAlternateRoute ) )
			{
				retVal = "Y";
			}

			return retVal;
		}

		/// <summary>
		/// Gets the standard alternate airport list.
		/// </summary>
		/// <param name="standardAlternates">The standard alternate proposals.</param>
		private IEnumerable<IEStandardAlternateAirport> GetStandardAlternateAirportList( IEnumerable<IEStandardAlternateProposal> standardAlternates )
		{
			var retList = new List<IEStandardAlternateAirport>();
			// Keyed by Identifier, so the first occurrence of an airport wins. A later duplicate
			// only fills in RouteToAlternate when the stored one is null or empty.
			var alreadyKnownAirports = new Dictionary<string, IEStandardAlternateAirport>();

			foreach( IEStandardAlternateProposal stdAlternative in standardAlternates )
			{
				foreach( IAirport alternateAirport in stdAlternative.AlternateAirports )
				{
					if( alternateAirport != null )
					{
						string apLookupString = alternateAirport.Identifier;

						if( alreadyKnownAirports.ContainsKey( apLookupString ) ) 
						{
							if( string.IsNullOrEmpty( alreadyKnownAirports[apLookupString].RouteToAlternate) )
							{
								alreadyKnownAirports[apLookupString].RouteToAlternate = stdAlternative.RouteToAlternate;
							}
						}
						else
						{
							var st = new EStandardAlternateAirport { AlternateAirport = alternateAirport, RouteToAlternate = stdAlternative.RouteToAlternate };
							alreadyKnownAirports.Add( apLookupString, st );
						}
					}
				}
			}

			if( alreadyKnownAirports.Any() )
			{
				// The order of the result follows the order in which the dictionary enumerates its
				// keys.
				foreach( string key in alreadyKnownAirports.Keys )
				{
					retList.Add( alreadyKnownAirports[key] );
				}
			}

			return retList;
		}

		/// <summary>
		/// Gets the adapter.
		/// </summary>
		private IMStandardAlternateAdapter getAdapter()
		{
			// The CSV location is resolved from the current account of the user, so each account
			// reads its own list.
			var retVal = new MStandardAlternateCSVAdapter( ((MDirectoryAddress)((MLocator)new MStandardAlternateLocator()).ResolveLocation( MStandardAlternateDefaultLocation.Create( this.User.CurrentAccount ) )).Path, User );

			IMUserDataAdapter userAdapter = retVal;

			if( userAdapter != null )
			{
				// The DataChanged event resets the cached matcher; getAdapter is also called again
				// from that handler.
				userAdapter.DataChanged += new EventHandler( this.userDataAdapter_DataChanged );
			}

			return retVal;
		}

		/// <summary>
		/// Gets the composite repo type.
		/// </summary>
		protected override MGenericCompositeRepository<string, IAirport> GetCompositeRepoType()
		{
			// This manager does not go through the generic repository, and these overrides throw
			// if they are called.
			throw new NotSupportedException();
		}

		/// <summary>
		/// Instantiates the repository.
		/// </summary>
		/// <param name="adapter">The adapter.</param>
		protected override MGenericRepository<string, IAirport> instantiateRepository( IMGenericAdapter<string, IAirport> adapter )
		{
			throw new NotSupportedException();
		}

		/// <summary>
		/// Gets the adapter facotry.
		/// </summary>
		protected override IMAdapterFactory<string, IAirport> getAdapterFacotry()
		{
			throw new NotSupportedException();
		}


		/// <summary>
		/// Gets the locator.
		/// </summary>
		protected override IMLocator GetLocator()
		{
			throw new NotSupportedException();
		}
	} // End of class
} // End of namespace
