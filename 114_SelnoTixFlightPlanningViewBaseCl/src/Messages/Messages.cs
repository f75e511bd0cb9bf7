/*
 * Message types passed between flight-planning views, most of them IMessage implementations with
 * untyped Data and Sender properties. The change messages expose a MessageId that always returns
 * their own string constant and ignore any assignment to it. Most of them also read Data as an
 * empty string, so only their type and id carry meaning. CloseMessage and the two Open messages do
 * not implement IMessage and carry only a MessageResult. Where Data holds a value, receivers must
 * cast it back to the type the sender stored; NextPageMessage, for example, stores a boxed
 * GuideItemTypes.
 */
using SelnoTix.FlightPlanningViewBaseClasses.Interface;

namespace SelnoTix.FlightPlanningViewBaseClasses.Messages
{
	/// <summary>
	/// Not an IMessage: it holds only the MessageResult given to the constructor, and Result can
	/// still be reassigned afterwards.
	/// </summary>
	public class CloseMessage
	{
		public CloseMessage(MessageResult result)
		{
			Result = result;
		}

		public MessageResult Result { get; set; }
	}

	/// <summary>
	/// This class and the three after it have no constructor and no id constant, so Data and Sender
	/// stay null until the sender assigns them.
	/// </summary>
	public class FlightPlanningRequestDefaultPerspectiveMessage : IMessage
	{
		public object Data { get; set; }
		public object Sender { get; set; }
	}

	public class FlightPlanningSaveSummaryViewZoomMessage : IMessage
	{
		public object Data { get; set; }
		public object Sender { get; set; }
	}

	public class FlightPlanningSaveViewStateMessage : IMessage
	{
		public object Data { get; set; }
		public object Sender { get; set; }
	}

	public class FlightPlanningSetPerspectiveMessage : IMessage
	{
		public object Data { get; set; }
		public object Sender { get; set; }
	}

	public class LocalCrewChangedMessage : IMessage
	{
		public const string LOCALCREW_CHANGED_MSG = "LocalCrewChanged";
		public object Data { get; set; }
		/// <summary>
		/// The getter always returns the constant and the empty setter drops assignments, so the id
		/// cannot change.
		/// </summary>
		public string MessageId { get { return LOCALCREW_CHANGED_MSG; } set { } }
		/// <summary>
		/// Extra slot beside Data, set only by the sender; it stays null if the sender never sets
		/// it.
		/// </summary>
		public object OldData { get; set; }
		public object Sender { get; set; }
	}

	public class NextPageMessage : IMessage
	{
		/// <summary>
		/// The enum value is boxed into Data, so a receiver must unbox it as Enums.GuideItemTypes.
		/// Sender remains null unless it is set later.
		/// </summary>
		public NextPageMessage(Enums.GuideItemTypes currentGuideIndex)
		{
			Data = currentGuideIndex;
		}

		public object Data { get; set; }
		public object Sender { get; set; }
	}

	/// <summary>
	/// Carries only a MessageResult and has no constructor, so Result holds its type's default
	/// until it is assigned.
	/// </summary>
	public class OpenRiskAssessmentMessage
	{
		public MessageResult Result { get; set; }
	}

	/// <summary>
	/// Same shape as OpenRiskAssessmentMessage: a lone Result that holds its default until it is
	/// set.
	/// </summary>
	public class OpenRunwayAnalysisWebMessage
	{
		public MessageResult Result { get; set; }
	}

	public class RequestFlightPlanningViewStateMessage : IMessage
	{
		public object Data { get; set; }
		public object Sender { get; set; }
	}

	public class RouteSelectorCompareRouteResolvedMessage : IMessage
	{
		public const string ROUTESELECTORCOMPAREROUTE_RESOLVED_MSG = "RouteSelectorCompareRouteResolved";

		/// <summary>
		/// Backing field for Data; the constructor seeds it and the Data setter can replace it.
		/// </summary>
		private object m_RouteData;

		public RouteSelectorCompareRouteResolvedMessage(object data)
		{
			m_RouteData = data;
		}

		public object Data
		{
			get => m_RouteData;
			set => m_RouteData = value;
		}

		public string MessageId
		{
			get => ROUTESELECTORCOMPAREROUTE_RESOLVED_MSG;
			set { }
		}

		public object Sender { get; set; }
	}

	public class FlightPlanningCargoChangedMessage : IMessage
	{
		public const string FLIGHTPLANNINGCARGO_CHANGED_MSG = "FlightPlanningCargoChanged";
		/// <summary>
		/// Data always reads as an empty string and assignments to it are ignored, so this message
		/// carries no payload. The other flight-planning and mass-and-balance change messages
		/// below, except the flight-log one, follow the same pattern.
		/// </summary>
		public object Data { get { return ""; } set { } }
		public string MessageId { get { return FLIGHTPLANNINGCARGO_CHANGED_MSG; } set { } }
		public object Sender { get; set; }
	}

	public class FlightPlanningCrewChangedMessage : IMessage
	{
		public const string FLIGHTPLANNINGCREW_CHANGED_MSG = "FlightPlanningCrewChanged";
		public object Data { get { return ""; } set { } }
		public string MessageId { get { return FLIGHTPLANNINGCREW_CHANGED_MSG; } set { } }
		public object Sender { get; set; }
	}

	public class FlightPlanningFlightLogChangedMessage : IMessage
	{
		public const string FLIGHTPLANNINGFLIGHTLOG_CHANGED_MSG = "FlightPlanningFlightLogChanged";
		/// <summary>
		/// Unlike its sibling change messages, this one keeps a payload: the constructor stores the
		/// data here, and Data both reads it and replaces it.
		/// </summary>
		private object m_FlightLogData;
		public FlightPlanningFlightLogChangedMessage(object data)
		{
			m_FlightLogData = data;
		}
		public object Data
		{
			get => m_FlightLogData;
			set => m_FlightLogData = value;
		}
		public string MessageId { get { return FLIGHTPLANNINGFLIGHTLOG_CHANGED_MSG; } set { } }
		public object Sender { get; set; }
	}

	public class FlightPlanningFuelChangedMessage : IMessage
	{
		public const string FLIGHTPLANNINGFUEL_CHANGED_MSG = "FlightPlanningFuelChanged";
		public object Data { get { return ""; } set { } }
		public string MessageId { get { return FLIGHTPLANNINGFUEL_CHANGED_MSG; } set { } }
		public object Sender { get; set; }
	}

	public class FlightPlanningLuggageChangedMessage : IMessage
	{
		public const string FLIGHTPLANNINGLUGGAGE_CHANGED_MSG = "FlightPlanningLuggageChanged";
		public object Data { get { return ""; } set { } }
		public string MessageId { get { return FLIGHTPLANNINGLUGGAGE_CHANGED_MSG; } set { } }
		public object Sender { get; set; }
	}

	public class FlightPlanningPaxChangedMessage : IMessage
	{
		public const string FLIGHTPLANNINGPAX_CHANGED_MSG = "FlightPlanningPaxChanged";
		public object Data { get { return ""; } set { } }
		public string MessageId { get { return FLIGHTPLANNINGPAX_CHANGED_MSG; } set { } }
		public object Sender { get; set; }
	}

	/// <summary>
	/// The mass-and-balance messages differ from their flight-planning counterparts only by type
	/// and id string. A receiver has to tell them apart by type or MessageId, not by Data, which is
	/// always the empty string.
	/// </summary>
	public class MassAndBalanceCargoChangedMessage : IMessage
	{
		public const string MASSANDBALANCECARGO_CHANGED_MSG = "MassAndBalanceCargoChanged";
		public object Data { get { return ""; } set { } }
		public string MessageId { get { return MASSANDBALANCECARGO_CHANGED_MSG; } set { } }
		public object Sender { get; set; }
	}

	public class MassAndBalanceCrewChangedMessage : IMessage
	{
		public const string MASSANDBALANCECREW_CHANGED_MSG = "MassAndBalanceCrewChanged";
		public object Data { get { return ""; } set { } }
		public string MessageId { get { return MASSANDBALANCECREW_CHANGED_MSG; } set { } }
		public object Sender { get; set; }
	}
	public class MassAndBalanceFuelChangedMessage : IMessage
	{
		public const string MASSANDBALANCEFUEL_CHANGED_MSG = "MassAndBalanceFuelChanged";
		public object Data { get { return ""; } set { } }
		public string MessageId { get { return MASSANDBALANCEFUEL_CHANGED_MSG; } set { } }
		public object Sender { get; set; }
	}

	public class MassAndBalanceLuggageChangedMessage : IMessage
	{
		public const string MASSANDBALANCELUGGAGE_CHANGED_MSG = "MassAndBalanceLuggageChanged";
		public object Data { get { return ""; } set { } }
		public string MessageId { get { return MASSANDBALANCELUGGAGE_CHANGED_MSG; } set { } }
		public object Sender { get; set; }
	}

	public class MassAndBalancePaxChangedMessage : IMessage
	{
		public const string MASSANDBALANCEPAX_CHANGED_MSG = "MassAndBalancePaxChanged";
		public object Data { get { return ""; } set { } }
		public string MessageId { get { return MASSANDBALANCEPAX_CHANGED_MSG; } set { } }
		public object Sender { get; set; }
	}
}
