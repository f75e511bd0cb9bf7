/*
 * Builds lists of DocumentRecipient subclasses from the first table of a DataSet, one public
 * method per recipient kind. Each public method returns an empty list for a null or empty DataSet,
 * checked by IsDataSetNullOrEmpty. It skips items that are not DataRows and delegates each row to
 * a private factory. The factory reads that kind's column into SetData. Only the flight-number
 * conversion drops duplicates.
 */
using System.Collections.Generic;
using System.Data;
using System.Linq;

using UploadDocuments.ViewModel.DocumentRecipients;

namespace UploadDocuments.ViewModel.Converters
{
  public class RecipientConverter
  {
    /// <summary>
    /// Reads only the "Airport" column; a missing column throws rather than being skipped.
    /// </summary>
    public static List<DocumentRecipient> ConvertToAirportRecipients(DataSet airports)
    {
      var converted = new List<DocumentRecipient>();
      if (IsDataSetNullOrEmpty(airports))
      {
        return converted;
      }

      foreach (var dataObject in airports.Tables[0].Rows)
      {
        if (!(dataObject is DataRow airport))
          continue;
        var convertedRecipient = ConvertToAirportRecipient(airport);
        if (convertedRecipient != null)
        {
          converted.Add(convertedRecipient);
        }
      }
      return converted;
    }

    private static AirportDocumentRecipient ConvertToAirportRecipient(DataRow dataRow)
    {
      if (dataRow == null)
      {
        return null;
      }

      var result = new AirportDocumentRecipient();
      // ToString on a DBNull value gives an empty string, so a null cell becomes "" rather than
      // failing.
      result.SetData(dataRow["Airport"].ToString());

      return result;
    }

    public static List<DocumentRecipient> ConvertToAircraftTypeRecipients(DataSet aircraftTypes)
    {
      var converted = new List<DocumentRecipient>();
      if (IsDataSetNullOrEmpty(aircraftTypes))
      {
        return converted;
      }

      foreach (var dataObject in aircraftTypes.Tables[0].Rows)
      {
        if (!(dataObject is DataRow aircraftType))
          continue;
        var convertedRecipient = ConvertToAircraftTypeRecipient(aircraftType);
        if (convertedRecipient != null)
        {
          converted.Add(convertedRecipient);
        }
      }
      return converted;
    }

    private static AircraftTypeDocumentRecipient ConvertToAircraftTypeRecipient(DataRow dataRow)
    {
      if (dataRow == null)
      {
        return null;
      }

      var result = new AircraftTypeDocumentRecipient();
      // Aircraft type recipients take their value from the "AcftType" column.
      result.SetData(dataRow["AcftType"].ToString());

      return result;
    }

    /// <summary>
    /// Unlike the other converters, this one drops rows whose recipient is already in the list, so
    /// the output may be shorter than the row count.
    /// </summary>
    public static List<DocumentRecipient> ConvertToFlightNumberRecipients(DataSet flightNumbers)
    {
      var converted = new List<DocumentRecipient>();
      if (IsDataSetNullOrEmpty(flightNumbers))
      {
        return converted;
      }

      foreach (var dataObject in flightNumbers.Tables[0].Rows)
      {
        if (!(dataObject is DataRow data))
          continue;
        var convertedRecipient = ConvertToFlightNumberRecipient(data);
        // A candidate is dropped when an already-kept recipient's GetData() compares equal with
        // ==, so the first one wins; each check scans the list built so far.
        if (convertedRecipient == null || 
            converted.Any(r => r.GetData() == convertedRecipient.GetData()))
          continue;
        converted.Add(convertedRecipient);
      }
      return converted;
    }

    private static FlightNumberDocumentRecipient ConvertToFlightNumberRecipient(DataRow dataRow)
    {
      if (dataRow == null)
      {
        return null;
      }
      
      var result = new FlightNumberDocumentRecipient();
      // Flight numbers take their value from the "FlightLogID" column alone, without a departure
      // time.
      result.SetData(dataRow["FlightLogID"].ToString());

      return result;
    }

    public static List<DocumentRecipient> ConvertToSpecificFlightRecipients(DataSet specificFlights)
    {
      var converted = new List<DocumentRecipient>();
      if (IsDataSetNullOrEmpty(specificFlights))
      {
        return converted;
      }

      foreach (var dataObject in specificFlights.Tables[0].Rows)
      {
        if (!(dataObject is DataRow specificFlight))
          continue;
        var convertedRecipient = ConvertToSpecificFlightRecipient(specificFlight);
        if (convertedRecipient != null)
        {
          converted.Add(convertedRecipient);
        }
      }
      return converted;
    }

    /// <summary>
    /// Keeps one entry per row even when FlightLogID repeats, because the departure time tells such
    /// rows apart.
    /// </summary>
    private static SpecificFlightDocumentRecipient ConvertToSpecificFlightRecipient(DataRow dataRow)
    {
      if (dataRow == null)
      {
        return null;
      }

      var result = new SpecificFlightDocumentRecipient();
      result.SetData(dataRow["FlightLogID"].ToString());
      // The scheduled departure time is copied as text, unparsed.
      result.SetScheduledDepartureTime(dataRow["SchTimeDep"].ToString());

      return result;
    }

    public static List<DocumentRecipient> ConvertToSpecificAircraftTailNumberRecipients(DataSet specificAircraftTailNumbers)
    {
      var converted = new List<DocumentRecipient>();
      if (IsDataSetNullOrEmpty(specificAircraftTailNumbers))
      {
        return converted;
      }

      foreach (var dataObject in specificAircraftTailNumbers.Tables[0].Rows)
      {
        if (!(dataObject is DataRow specificAircraftTaiNumber))
          continue;
        var convertedRecipient = ConvertToSpecificAircraftTailNumberRecipient(specificAircraftTaiNumber);
        if (convertedRecipient != null)
        {
          converted.Add(convertedRecipient);
        }
      }
      return converted;
    }

    private static SpecificAircraftTailNumberDocumentRecipient ConvertToSpecificAircraftTailNumberRecipient(DataRow dataRow)
    {
      if (dataRow == null)
      {
        return null;
      }

      var result = new SpecificAircraftTailNumberDocumentRecipient();
      // Tail number recipients take their value from the "AcftRegNumber" column.
      result.SetData(dataRow["AcftRegNumber"].ToString());

      return result;
    }

    /// <summary>
    /// Returns true when there is no DataSet, no tables, no first table, or a first table with no
    /// rows. Later tables are never looked at.
    /// </summary>
    private static bool IsDataSetNullOrEmpty(DataSet dataset)
    {
      if (dataset == null)
      {
        return true;
      }

      if (dataset.Tables == null || dataset.Tables.Count == 0)
      {
        return true;
      }

      if (dataset.Tables[0] == null || dataset.Tables[0].Rows == null || dataset.Tables[0].Rows.Count == 0)
      {
        return true;
      }

      return false;
    }
  }
}
