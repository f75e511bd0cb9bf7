/*
 * Builds a load sheet PDF for the controller's current flight. The constructor stores its inputs
 * and, when the flight specification has an aircraft, runs Init. Init fixes the output path,
 * collects header and footer text items and mass rows, builds four load distribution groups, and
 * hands them with the image stream to LoadSheetPage. ExportToPdf later renders that page. Every
 * displayed mass passes through FormatMassValue, which converts it to the aircraft's weight unit
 * (pounds when none is given) and rounds to whole units.
 */
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.FlightPlanning.Exceptions;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASUnits.ASMass;
using ASConfiguration;
using ConfigurationUtilities;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using VB.SelnoTix.Foundation.ASPDFCreator;
using System.Linq;

namespace SelnoTix.FlightPlanning.LoadManifest
{
	class LoadSheetCreator
	{
		static SelnoTix.Utility.ASErrorHandling.ASLog s_Log = SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(LoadSheetCreator));
		/// <summary>
		/// Fallback returned by GetMassUnit when the aircraft, its type or the type's weight unit
		/// is missing.
		/// </summary>
		private static readonly IMassUnit s_DefaultMassUnit = new Pound();

		private readonly EAircraft m_Aircraft;

		private readonly Domain.ASFlight.FlightSpecification.EFlightSpecification m_Flight;
		private readonly CFlightDataController m_FlightDataController;
		private readonly EFlightLog m_FlightLog;

		private readonly Stream m_ImageStream;

		/// <summary>
		/// Set only when the aircraft is an EAircraft. GetZeroFuelCG uses it for its zero fuel
		/// amount, while displayed masses use GetMassUnit instead.
		/// </summary>
		private readonly IMassUnit m_WeightUnit;

		/// <summary>
		/// These four fields are filled only by Init, so they stay null when the constructor skips
		/// it.
		/// </summary>
		private List<LoadSheetMassItem> m_MassItems;
		private String m_OutputFilePath;
		private List<LoadSheetBasicItem> m_TxtItems;
		private LoadSheetPage m_ceTePdfPage;

		/// <summary>
		/// Any failure during construction is wrapped in NorveTiaException. Init runs only
		/// when the controller has a flight specification with an aircraft; otherwise m_ceTePdfPage
		/// stays null and ExportToPdf would throw a NullReferenceException that its catch handles.
		/// </summary>
		public LoadSheetCreator(CFlightDataController controller, EFlightLog flightLog, Stream imageStream)
		{
			try
			{
				m_ImageStream = imageStream;
				m_FlightDataController = controller;
				m_FlightLog = flightLog;
				if (m_FlightDataController.FlightSpec != null)
				{
					m_Flight = m_FlightDataController.FlightSpec;

					if (m_Flight.Aircraft != null)
					{
						// A non-EAircraft aircraft leaves m_Aircraft null, yet Init still runs and
						// InitializeBaseItems dereferences m_Aircraft, so such a flight ends in
						// NorveTiaException.
						m_Aircraft = m_Flight.Aircraft as EAircraft;
						if (m_Aircraft != null)
						{
							m_WeightUnit = m_Aircraft.Type.WeightUnit;
						}
						Init();
					}
				}
			}
			catch (Exception ex)
			{
				throw new NorveTiaException("LoadSheedCreator failed", ex);
			}
		}

		private void Init()
		{
			// The path must be set first: the page initializer below reads m_OutputFilePath, and
			// SetOutputFilePath also publishes it on the controller.
			SetOutputFilePath();
			InitializeBaseItems();
			InitializeMassItems();

			// The page receives the text items, the mass rows and the distribution groups built by
			// the calls above, in the order crew, pax, cargo, fuel.
			m_ceTePdfPage = new LoadSheetPage(m_ImageStream, m_TxtItems, m_MassItems, GetLoadDistributionCollectionList())
			{
				LisenceKey = String.Empty,
				OutputFilePath = m_OutputFilePath
			};

			// The layout version is read from the configuration of the controller's user, not the
			// flight specification's user.
			m_ceTePdfPage.LayoutVersion =
				ConfigurationHelper.GetConfiguration(m_FlightDataController.User)
					.DocumentLayouts.LoadSheetLayoutVersion;
		}

		private void InitializeBaseItems()
		{
			// Each item pairs an ItemID with a label and a Location that places it in the header,
			// the footer or the footer text part of the page.
			m_TxtItems = new List<LoadSheetBasicItem>();

			m_TxtItems.Add(new LoadSheetBasicItem
			{
				ItemID = "AcftID",
				ItemValue = m_Aircraft.Name + " " + m_Aircraft.Type.Model,
				UserFriendlyText = "Aircraft",
				Location = MBDocumentPart.DocumentHeader
			});

			m_TxtItems.Add(new LoadSheetBasicItem
			{
				ItemID = "FlightID",
				ItemValue = m_Flight.FLTNumber,
				UserFriendlyText = "Flight Number",
				Location = MBDocumentPart.DocumentHeader
			});

			m_TxtItems.Add(new LoadSheetBasicItem
			{
				ItemID = "DepApt",
				ItemValue = m_Flight.DepartureAirport.Identifier,
				UserFriendlyText = "Departure Airport",
				Location = MBDocumentPart.DocumentHeader
			});

			m_TxtItems.Add(new LoadSheetBasicItem
			{
				ItemID = "DestApt",
				ItemValue = m_Flight.DestinationAirport.Identifier,
				UserFriendlyText = "Destination Airport",
				Location = MBDocumentPart.DocumentHeader
			});

			// The departure time is written day-month-year with 24-hour time and no seconds.
			m_TxtItems.Add(new LoadSheetBasicItem
			{
				ItemID = "STD",
				ItemValue = m_Flight.DepartureTime.ToString("dd-MM-yyyy HH:mm"),
				UserFriendlyText = "STD",
				Location = MBDocumentPart.DocumentHeader
			});

			// The pilot in command appears twice, as PIC in the header and as Commander in the
			// footer. GetPIC gives a single space when no PIC is set.
			m_TxtItems.Add(new LoadSheetBasicItem
			{
				ItemID = "PIC",
				ItemValue = GetPIC(),
				UserFriendlyText = "Commander",
				Location = MBDocumentPart.DocumentHeader
			});

			m_TxtItems.Add(new LoadSheetBasicItem
			{
				ItemID = "Commander",
				ItemValue = GetPIC(),
				UserFriendlyText = "Commander",
				Location = MBDocumentPart.DocumentFooter
			});

			m_TxtItems.Add(new LoadSheetBasicItem
			{
				ItemID = "Signature",
				ItemValue = "_______________________",
				UserFriendlyText = "Signature",
				Location = MBDocumentPart.DocumentFooter
			});

			m_TxtItems.Add(new LoadSheetBasicItem
			{
				ItemID = "Dispatcher",
				ItemValue = GetDispatcher(),
				UserFriendlyText = "Dispatcher",
				Location = MBDocumentPart.DocumentFooterTxt
			});

		}

		private void InitializeMassItems()
		{
			m_MassItems = new List<LoadSheetMassItem>();
			// The DOM row uses a basic operating clone of the controller's aircraft state, so its
			// weight and CG come from that clone, not from the loaded state.
			EAircraftState acftState = m_FlightDataController.AircraftState.CreateBasicOperatingClone();

			// Rows are added in sheet order: DOM, load, ballast fuel, ZFM, actual fuel, ramp,
			// taxi, takeoff, trip, landing. CG values are rounded to two decimals, e.g. 23.456
			// becomes 23.46. They are turned into text with the current culture's decimal
			// separator.
			m_MassItems.Add(new LoadSheetMassItem
			{
				ItemID = "DOM",
				LimitValue = string.Empty,
				ActualValue = FormatMassValue(acftState.CalculateTotalWeight()).ToString(),
				CgValue = Math.Round(acftState.CalculateCenterOfGravity().BaseValue, 2).ToString(),
				UserFriendlyText = "Dry Operating Mass",
				LmcValue = string.Empty,
				CgLmcValue = string.Empty
			});

			m_MassItems.Add(new LoadSheetMassItem
			{
				ItemID = "Load",
				LimitValue = FormatMassValue(m_FlightDataController.AircraftTrafficLoadLimit).ToString(),
				ActualValue = FormatMassValue(m_FlightDataController.AircraftTrafficLoad).ToString(),
				CgValue = string.Empty,
				UserFriendlyText = "Load",
				LmcValue = string.Empty,
				CgLmcValue = string.Empty
			});

			m_MassItems.Add(new LoadSheetMassItem
			{
				ItemID = "BalFuel",
				ActualValue = FormatMassValue(m_FlightDataController.AircraftTotalBallastFuel).ToString(),
				LimitValue = string.Empty,
				CgValue = string.Empty,
				UserFriendlyText = "Ballast Fuel",
				LmcValue = string.Empty,
				CgLmcValue = string.Empty
			});

			// The ZFM CG comes from GetZeroFuelCG, which takes it from the flight log's ramp state
			// emptied of fuel.
			m_MassItems.Add(new LoadSheetMassItem
			{
				ItemID = "ZFM",
				ActualValue = FormatMassValue(m_FlightDataController.AircraftZeroFuelMass).ToString(),
				LimitValue = FormatMassValue(m_FlightDataController.AircraftZeroFuelMassLimit).ToString(),
				CgValue = GetZeroFuelCG().ToString(),
				UserFriendlyText = "Zero Fuel Mass",
				LmcValue = string.Empty,
				CgLmcValue = string.Empty
			});

			// The fuel limit is the total tank capacity of the controller's aircraft state.
			m_MassItems.Add(new LoadSheetMassItem
			{
				ItemID = "Actual Fuel",
				ActualValue = FormatMassValue(m_FlightDataController.AircraftActualFuel).ToString(),
				LimitValue = FormatMassValue(m_FlightDataController.AircraftState.Structure.FuelTankList.TotalFuelCapacity()).ToString(),
				CgValue = string.Empty,
				UserFriendlyText = "Actual Fuel",
				LmcValue = string.Empty,
				CgLmcValue = string.Empty
			});

			// In the ramp, takeoff and landing rows the masses come from the controller, but the
			// CG values come from the matching flight log states.
			m_MassItems.Add(new LoadSheetMassItem
			{
				ItemID = "RM",
				ActualValue = FormatMassValue(m_FlightDataController.AircraftRampMass).ToString(),
				LimitValue = FormatMassValue(m_FlightDataController.AircraftRampMassLimit).ToString(),
				CgValue = Math.Round(m_FlightLog.AircraftRampState.CalculateCenterOfGravity().BaseValue, 2).ToString(),
				UserFriendlyText = "Ramp Mass",
				LmcValue = string.Empty,
				CgLmcValue = string.Empty
			});

			m_MassItems.Add(new LoadSheetMassItem
			{
				ItemID = "Taxi",
				ActualValue = FormatMassValue(m_FlightDataController.AircraftTaxiFuel).ToString(),
				LimitValue = string.Empty,
				CgValue = string.Empty,
				UserFriendlyText = "Taxi Fuel",
				LmcValue = string.Empty,
				CgLmcValue = string.Empty
			});

			m_MassItems.Add(new LoadSheetMassItem
			{
				ItemID = "TOM",
				ActualValue = FormatMassValue(m_FlightDataController.AircraftTakeOffMass).ToString(),
				LimitValue = FormatMassValue(m_FlightDataController.TakeOffMassLimit).ToString(),
				CgValue = Math.Round(m_FlightLog.AircraftTakeoffState.CalculateCenterOfGravity().BaseValue, 2).ToString(),
				UserFriendlyText = "Take-Off Mass",
				LmcValue = string.Empty,
				CgLmcValue = string.Empty
			});

			m_MassItems.Add(new LoadSheetMassItem
			{
				ItemID = "Trip",
				ActualValue = FormatMassValue(m_FlightDataController.AircraftTripFuel).ToString(),
				LimitValue = string.Empty,
				CgValue = string.Empty,
				UserFriendlyText = "Trip Fuel",
				LmcValue = string.Empty,
				CgLmcValue = string.Empty
			});

			m_MassItems.Add(new LoadSheetMassItem
			{
				ItemID = "LM",
				ActualValue = FormatMassValue(m_FlightDataController.AircraftLandingMass).ToString(),
				LimitValue = FormatMassValue(m_FlightDataController.LandingMassLimit).ToString(),
				CgValue = Math.Round(m_FlightLog.AircraftLandingState.CalculateCenterOfGravity().BaseValue, 2).ToString(),
				UserFriendlyText = "Landing Mass",
				LmcValue = string.Empty,
				CgLmcValue = string.Empty
			});
		}

		/// <summary>
		/// Exports the load sheet to a PDF.
		/// </summary>
		public void ExportToPdf()
		{
			try
			{
				// Any exception here is caught. The user gets a warning to close open PDFs and the
				// exception is logged, so the caller receives no exception from this method.
				m_ceTePdfPage.ProcessDocumentCreation();
			}
			catch (Exception e)
			{
				CErrorController.CInfoErrorController.Instance.SendMessage(
					CErrorController.CInfoErrorController.ErrorLevel.UserWarning,
					"Loadsheet creation failed. Please close all currently open PDF documents and try again");
				s_Log.Warning("Unkown error while creating load sheet PDF", e);
			}
		}

		private List<LoadDistributionItemCollection> GetLoadDistributionCollectionList()
		{
			// The list order crew, pax, cargo, fuel matches the DisplayOrder values 0 to 3 that
			// each builder sets.
			var loadDistributionCollectionList = new List<LoadDistributionItemCollection>();

			loadDistributionCollectionList.Add(GetCrewCollection());
			loadDistributionCollectionList.Add(GetPaxCollection());
			loadDistributionCollectionList.Add(GetCargoCollection());
			loadDistributionCollectionList.Add(GetFuelTankCollection());

			return loadDistributionCollectionList;
		}

		private LoadDistributionItemCollection GetPaxCollection()
		{
			var paxCollection = new LoadDistributionItemCollection();
			paxCollection.CollectionID = "PAX";
			paxCollection.AllItems = new List<LoadDistributionItem>();

			// Passenger and crew compartments are read from the flight specification's aircraft
			// state, not from a flight log.
			var aircraftStructure = m_Flight.AircraftState.Structure as EStructure;

			int totalSeats = 0;

			// If the structure or the compartment list is not of the expected type, the collection
			// stays empty, TotalAmount becomes "0" and TotalMass is left unset.
			if (aircraftStructure != null)
			{
				var paxCompartmentList = aircraftStructure.PaxCompartmentList as EPaxCompartmentList;

				if (paxCompartmentList != null)
				{
					foreach (EPaxCompartment paxCompartment in paxCompartmentList)
					{
						paxCollection.AllItems.Add(new LoadDistributionItem
						{
							ItemID = paxCompartment.Specification.Identifier,
							MassValue = FormatMassValue(paxCompartment.calculateWeight()).ToString(),
							Amount = paxCompartment.PaxLoad.OccupiedSeats().ToString(CultureInfo.InvariantCulture)
						});

						// This sums the occupied seats across compartments, e.g. compartments with
						// 12 and 8 occupied seats give TotalAmount "20".
						totalSeats += paxCompartment.PaxLoad.OccupiedSeats();
					}
				}
			}

			paxCollection.TotalAmount = totalSeats.ToString();

			if (aircraftStructure != null)
			{
				var paxCompartmentList = aircraftStructure.PaxCompartmentList as EPaxCompartmentList;

				if (paxCompartmentList != null)
				{
					paxCollection.TotalMass = FormatMassValue(paxCompartmentList.TotalWeight).ToString();
				}
			}

			paxCollection.DisplayOrder = 1;

			return paxCollection;
		}

		private LoadDistributionItemCollection GetCrewCollection()
		{
			var crewCollection = new LoadDistributionItemCollection();
			crewCollection.CollectionID = "CREW";
			crewCollection.AllItems = new List<LoadDistributionItem>();

			var aircraftStructure = m_Flight.AircraftState.Structure as EStructure;

			if (aircraftStructure != null)
			{
				var crewCompartmentList = aircraftStructure.CrewCompartmentList as ECrewCompartmentList;

				if (crewCompartmentList != null)
				{
					foreach (ECrewCompartment crewCompartment in crewCompartmentList)
					{
						crewCollection.AllItems.Add(new LoadDistributionItem
						{
							ItemID = crewCompartment.Specification.Identifier,
							MassValue = FormatMassValue(crewCompartment.calculateWeight()).ToString(),
							Amount = ""
						});
					}
				}

				// TotalAmount is assigned only when the structure is an EStructure. Crew rows
				// carry no count, so both Amount and TotalAmount are empty.
				crewCollection.TotalAmount = "";

				if (crewCompartmentList != null)
				{
					crewCollection.TotalMass = FormatMassValue(crewCompartmentList.TotalWeight).ToString();
				}
			}

			crewCollection.DisplayOrder = 0;

			return crewCollection;
		}

		private LoadDistributionItemCollection GetFuelTankCollection()
		{
			var fuelCollection = new LoadDistributionItemCollection();
			fuelCollection.CollectionID = "FUEL";
			fuelCollection.AllItems = new List<LoadDistributionItem>();

			// Fuel tanks are read from m_FlightLog's ramp state, so the amounts shown are the fuel
			// at ramp.
			var aircraftStructure = m_FlightLog.AircraftRampState.Structure as EStructure;

			if (aircraftStructure != null)
			{
				var fuelTankList = aircraftStructure.FuelTankList as EFuelTankList;

				if (fuelTankList != null)
				{
					foreach (EFuelTank fuelTank in fuelTankList)
					{
						string itemId = fuelTank.Specification.Identifier;
						string massValue = FormatMassValue(fuelTank.CurrentFuelAmount).ToString();
						string amount = "";

						// A ballast tank gets " (Bal)" appended to its identifier, e.g. "T1"
						// becomes "T1 (Bal)". Its Amount shows the ballast amount, while MassValue
						// still holds CurrentFuelAmount.
						if (fuelTank.FuelTankSpecification.BallastTank)
						{
							itemId += " (Bal)";
							amount = FormatMassValue(fuelTank.CurrentBallastAmount).ToString();
						}

						fuelCollection.AllItems.Add(new LoadDistributionItem
						{
							ItemID = itemId,
							MassValue = massValue,
							Amount = amount
						});
					}
				}
			}

			// The list is read again straight from the ramp structure without the EStructure
			// check. TotalMass is therefore set whenever that structure's FuelTankList is an
			// EFuelTankList.
			var fuelTankList2 = m_FlightLog.AircraftRampState.Structure.FuelTankList as EFuelTankList;
			fuelCollection.TotalAmount = "";

			if (fuelTankList2 != null)
			{
				fuelCollection.TotalMass = FormatMassValue(fuelTankList2.TotalFuelWeight()).ToString();
			}

			fuelCollection.DisplayOrder = 3;

			return fuelCollection;
		}

		private LoadDistributionItemCollection GetCargoCollection()
		{
			var cargoCollection = new LoadDistributionItemCollection();
			cargoCollection.CollectionID = "PAYLOAD";
			cargoCollection.AllItems = new List<LoadDistributionItem>();

			ECargoCompartmentList cargoCompartmentList = null;

			// Cargo comes from the controller's FlightLog ramp state when one exists, and from the
			// flight specification's aircraft state otherwise. This check uses the controller's
			// FlightLog, not m_FlightLog.
			if (m_FlightDataController.FlightLog == null)
			{
				cargoCompartmentList = m_Flight.AircraftState.Structure.CargoCompartmentList as ECargoCompartmentList;
			}
			else
			{
				cargoCompartmentList =
					m_FlightDataController.FlightLog.AircraftRampState.Structure.CargoCompartmentList as
						ECargoCompartmentList;
			}

			if (cargoCompartmentList != null)
			{
				foreach (ECargoCompartment cargoCompartment in cargoCompartmentList)
				{
					cargoCollection.AllItems.Add(new LoadDistributionItem
					{
						ItemID = cargoCompartment.Specification.Identifier,
						MassValue = FormatMassValue(cargoCompartment.calculateWeight()).ToString(),
						Amount = ""
					});
				}
			}

			cargoCollection.TotalAmount = "";

			if (cargoCompartmentList != null)
			{
				cargoCollection.TotalMass = FormatMassValue(cargoCompartmentList.TotalWeight).ToString();
			}

			cargoCollection.DisplayOrder = 2;

			return cargoCollection;
		}

		private String GetPIC()
		{
			// Falls back to a single space when the controller has no PIC. GetDispatcher follows
			// the same rule for DispatcherName.
			var names = " ";
			if (m_FlightDataController.PIC != null)
			{
				names = m_FlightDataController.PIC.FullName;
			}
			return names;
		}

		private String GetDispatcher()
		{
			var names = " ";
			if (m_FlightDataController.DispatcherName != null)
			{
				names = m_FlightDataController.DispatcherName;
			}
			return names;
		}

		/// <summary>
		/// Sets the output file path.
		/// </summary>
		private void SetOutputFilePath()
		{
			// The path is stored on the controller as LoadSheetFilePath here, before any PDF has
			// been written to it.
			m_OutputFilePath = Path.Combine(GetUploadDocumentsPath(), GetLoadSheetFileName());

			m_FlightDataController.LoadSheetFilePath = m_OutputFilePath;
		}

		/// <summary>
		/// Gets the path to the upload directory
		/// </summary>
		/// <returns></returns>
		private string GetUploadDocumentsPath()
		{
			string strPath = "";
			try
			{
				// The directory comes from the flight user's settings and is created if missing.
				// Any failure is rethrown as a plain Exception holding the original's text, which
				// the constructor then wraps in NorveTiaException.
				string strDir = EApplication.UserInstance(m_Flight.User).UserSettings.GetUserFriendlyOutputDir().Path;
				if (!Directory.Exists(strDir))
				{
					Directory.CreateDirectory(strDir);
				}

				strPath = strDir;
			}
			catch (Exception e)
			{
				throw new Exception(e.ToString());
			}

			return strPath;
		}

		/// <summary>
		/// Returns Loadsheet name
		/// </summary>
		/// <returns></returns>
		private string GetLoadSheetFileName()
		{
			// With no flight the name stays dummy.pdf. Otherwise it is "LoadSheet_Created", then
			// the local time as yyyyMMddHHmmss, then ".pdf".
			var loadSheetFileName = "dummy.pdf";

			if (m_Flight != null)
			{
				try
				{
					var strFilename = new StringBuilder();
					strFilename.Append("LoadSheet");
					strFilename.Append("_");
					strFilename.Append("Created");
					strFilename.Append(DateTime.Now.ToString("yyyyMMddHHmmss"));
					strFilename.Append(".pdf");
					loadSheetFileName = strFilename.ToString();
				}
				catch (Exception e)
				{
					throw new Exception(e.ToString());
				}
			}

			return loadSheetFileName;
		}

		//======================================
		// helper methods
		//======================================

		private Double GetZeroFuelCG()
		{
			// Asks the ramp state for a state whose fuel amount is zero in m_WeightUnit, then
			// returns that state's CG rounded to two decimals.
			return Math.Round(m_FlightLog.AircraftRampState.CreateSpecificFuelState(
					SelnoTix.Utility.ASUnits.ASMass.ASMass.Create(0, m_WeightUnit)).CalculateCenterOfGravity().BaseValue,
				2);
		}

		protected SelnoTix.Utility.ASUnits.ASMass.ASMass FormatMassValue(
			SelnoTix.Utility.ASUnits.ASMass.ASMass weight)
		{
			// Converts the mass into GetMassUnit's unit, rounds it to a whole number and wraps it
			// again as an ASMass in that unit, e.g. 1234.6 lb becomes 1235 lb. Math.Round sends an
			// exact .5 to the even neighbour, e.g. 1234.5 becomes 1234.
			return ASMass.Create(Math.Round(weight.In(GetMassUnit(), 0)), GetMassUnit());
		}

		/// <summary>
		/// If an aircraft is specified and the aircraft type  weight  unit is specified as well, this method will return the aircrafts weight unit value.
		/// If this condition is not fulfilled, s_DefaultMassUnit = new Pound() will be returned.
		/// </summary>
		/// <returns>Returns MassUnit</returns>
		protected IMassUnit GetMassUnit()
		{
			if (m_Aircraft != null && m_Aircraft.Type != null && m_Aircraft.Type.WeightUnit != null)
			{
				return m_Aircraft.Type.WeightUnit;
			}

			return s_DefaultMassUnit;
		}
	}
}
