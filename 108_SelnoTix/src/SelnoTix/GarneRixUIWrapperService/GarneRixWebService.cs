/*
 * Opens the GarneRix UI for a flight and stores what it returns. The request is validated and init
 * values are fetched from the runway analysis web service. Those values and the request are
 * translated into an AllaNorUIIn XML document, which is passed to AdInterface. The AllaNorUIOut
 * reply is then deserialized, translated into the response and its airport results are written
 * back through the same web service. Every web service proxy is built per call from the request's
 * user credentials. Request, reply and error texts go to the service log on background tasks, and
 * failures become an invalid response instead of an exception.
 */
using GarneRixUIWrapperService.Translators;
using GarneRixWebService;
using GarneRixWebService.Interfaces;
using GarneRixWebService.RunwayAnalysisGarneRixServiceReference;
using SelnoTix.UIWrapperService.DataContracts;
using SelnoTix.UIWrapperService.Translators;
using log4net;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.ServiceModel;
using System.Xml;
using System.Xml.Serialization;
using AirportCalculationResult = GarneRixWebService.RunwayAnalysisGarneRixServiceReference.AirportCalculationResult;
using Weight = GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Weight;
using Pressure = GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Pressure;
using Speed = GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Speed;
using WeatherConditions = GarneRixWebService.RunwayAnalysisGarneRixServiceReference.WeatherConditions;

namespace SelnoTix.GarneRixUIWrapperService
{
  public class CallUIService : ICallUIService
  {
    private static readonly ILog log = LogManager.GetLogger(typeof(CallUIService));
    /// <summary>
    /// Read once per instance from app settings; int.Parse throws if the setting is missing or not
    /// an integer, so the instance cannot be built without it. The value is the total number of
    /// attempts, not the number of extra retries.
    /// </summary>
    private int numberOfTryOnCommunicationException = int.Parse(ConfigurationManager.AppSettings["NumberOfTryOnCommunicationException"]);

    public UIWrapperService.DataContracts.OpenUIResponse OpenGarneRixUI(UIWrapperService.DataContracts.OpenUIRequest req)
    {
      log.Debug("In OpenGarneRixUI");

      try
      {
        log.Debug("RegisterRunwayAnalysisGarneRixService");
        // Runs before the first proxy is requested in this call.
        WebServiceFactoryFacade.RegisterRunwayAnalysisGarneRixService(null);

        Validator.Validate(req);

        // Failures here arrive wrapped in a plain Exception, except TimeoutException, which is
        // rethrown as is and lands in the timeout branch below.
        AdvancedInitResponse wsResult = CallWebService(req);

        AllaNorUIIn garneRixRequestObject =
          TranslateOpenUI.TranslateRequest(req, wsResult.FlightPlanAnalysisId, wsResult.AirlineIcao,
            wsResult.GarneRixSystemCode);

        string garneRixRequestContent = PrepareRequestXmlString(garneRixRequestObject);

        
        // One id shared by the request and reply log entries so they can be matched; error entries
        // use Guid.Empty instead.
        var transactiongroup = Guid.NewGuid();
        // ServiceLog returns at once, so the two ReqResp entries are written on separate tasks and
        // may arrive in either order.
        ServiceLog(req, "ReqResp",transactiongroup, garneRixRequestContent);

        var strMessage = new ValneMex.AdInterface().Execute(garneRixRequestContent);

        ServiceLog(req, "ReqResp",transactiongroup, strMessage);

        OpenUIResponse retval =
          TranslateOpenUI.TranslateResponse(MakeUpResult(strMessage)
            );

        // Persists the airport results only when the translated response is valid; if this throws,
        // the caller gets an invalid response even though the UI already answered.
        CallWebService(retval,req);

        return retval;
      }
      catch (ValidatorException e)
      {
        log.Fatal(e);
        ServiceLog(req,"Error",Guid.Empty,e.Message);
        return new UIWrapperService.DataContracts.OpenUIResponse
        {
          IsValid = false,
          Error = e.Message
        };
      }
      catch (InvalideResultFormatException exr)
      {
        ServiceLog(req,"Error",Guid.Empty,exr.Message);
        return new UIWrapperService.DataContracts.OpenUIResponse
        {
          IsValid = false,
          Error = exr.Message
        };
      }
      catch (InvalidOperationException ex)
      {
        // XmlSerializer.Deserialize throws InvalidOperationException for XML it cannot read, so
        // this branch mostly covers replies that pass the root check in MakeUpResult but do not
        // match AllaNorUIOut.
        const string operationMessage = "Error: Output from GarneRix UI not recognised";
        log.Debug(operationMessage);
        log.Fatal( ex);
        ServiceLog(req,"Error",Guid.Empty,ex.Message);
        return new UIWrapperService.DataContracts.OpenUIResponse
        {
          IsValid = false,
          Error = operationMessage
        };
      }
      catch (TimeoutException ex)
      {
        const string timeOutMessage = "Error: Timeout waiting for GarneRix UI";
        log.Debug(timeOutMessage);
        log.Fatal( ex);
        ServiceLog(req,"Error",Guid.Empty,ex.Message);
        return new UIWrapperService.DataContracts.OpenUIResponse
        {
          IsValid = false,
          Error = timeOutMessage
        };
      }
      catch (Exception ex)
      {
        // The full exception, with stack trace, is logged only when it wraps an inner one, as the
        // errors from CallWebService and PrepareRequestXmlString do.
        log.Fatal(ex.Message);
        if (ex.InnerException != null)
          log.Fatal( ex);
        ServiceLog(req,"Error",Guid.Empty,ex.Message);
        return new UIWrapperService.DataContracts.OpenUIResponse
        {
          IsValid = false,
          Error = ex.Message
        };
      }
    }



    #region Privtae mbrs

    /// <summary>
    /// Fire-and-forget: the task is never awaited, so logging cannot delay or fail the UI call; any
    /// error, including a missing FlightSpecification or User in req, is only written to the local
    /// log.
    /// </summary>
    private void ServiceLog(     UIWrapperService.DataContracts.OpenUIRequest req, string type, Guid link,string msg)
    {
      System.Threading.Tasks.Task.Run(
        () =>
          {

            try
            {
              
              
              string userName = req.FlightSpecification.User.UserName;
              string password = req.FlightSpecification.User.Password;

              using (
                IRunwayAnalysisGarneRixService proxy =
                  WebServiceFactoryFacade.GetRunwayAnalysisGarneRixService(userName, password))
              {
                //ServiceLog
                Guid gufiLog = req.FlightSpecification.FlightSpecGuid;
                string icao = req.FlightSpecification.User.Account.AccountICAO;
                // LogLink ties entries of one request/reply pair together through the shared Guid.
                LogRequest lr = new LogRequest {Gufi = gufiLog, Icao = icao, LogType = type, Message = msg, LogLink = link};

                bool isOk = proxy.AddLogMessages(lr);
                if (!isOk)
                {
                  log.Debug("Service logging did not succeed");
                }
              }
            }
            catch (Exception e)
            {
              log.Error("Cannot write to web service log");
              log.Error(e.ToString());
            }
          });
    }

    private string PrepareRequestXmlString(AllaNorUIIn garneRixRequestContent)
    {
      try
      {
        // The serializer is built from the runtime type, so a subclass of AllaNorUIIn is written
        // with its own members.
        var serializer = new XmlSerializer(garneRixRequestContent.GetType());
        var strWriter = new StringWriter();
        
        // The XML declaration is left out, so the string starts directly with the root element.
        serializer.Serialize(XmlWriter.Create(strWriter,new XmlWriterSettings(){OmitXmlDeclaration = true,Indent = true}), garneRixRequestContent);
        var xml = strWriter.ToString();
        log.DebugFormat("xml: {0}", xml);

        return xml;
      }
      catch (Exception e)
      {
        // Wrapping turns a serializer InvalidOperationException into a plain Exception, so the
        // caller reports it through the general branch, not the "not recognised" one.
        throw new Exception("Not able to serilize AllaNorUIIn to string", e);
      }
    }

    private AdvancedInitResponse CallWebService(UIWrapperService.DataContracts.OpenUIRequest req)
    {
      //Call web service
      int numberOfTriesOnCommunicationException = 0;
      // Loops until the call returns or an exception escapes. With the setting at 3, failures one
      // and two sleep 100 ms and retry, and the third throws; with 0 or 1 the first failure
      // throws.
      do
      {
        try
        {
          string userName = req.FlightSpecification.User.UserName;
          string password = req.FlightSpecification.User.Password;

          using (IRunwayAnalysisGarneRixService proxy = WebServiceFactoryFacade.GetRunwayAnalysisGarneRixService(userName, password))
          {
            Guid gufi = req.FlightSpecification.FlightSpecGuid;

            StatusRequest sr = new StatusRequest {FlightSpecGuid = gufi};

            return proxy.GetValuesInitilzeGarneRixUI(sr);
          }
        }
        catch (CommunicationException ce)
        {
          numberOfTriesOnCommunicationException++;

          if (numberOfTryOnCommunicationException > numberOfTriesOnCommunicationException)
          {
            log.InfoFormat("CommunicationException. Try number {0} out of {1}",
              numberOfTriesOnCommunicationException, numberOfTryOnCommunicationException);
            System.Threading.Thread.Sleep(100);
          }
          else
          {
            log.InfoFormat("CommunicationException. Try number {0} out of {1}",
              numberOfTriesOnCommunicationException, numberOfTryOnCommunicationException);
            // CommunicationException has to be caught before the general catch below, or it would
            // be wrapped on the first attempt and never retried.
            throw new Exception("It is not possible to communicat with SELNOTIX web service.", ce);
          }
        }
        catch (TimeoutException)
        {
          log.Error("There was an timeout on connecting to SELNOTIX web service.");
          throw;
        }
        catch (Exception e)
        {
          throw new Exception("Failed the attempt to initialize with data from SELNOTIX web server", e);
        }
      } while (true);
    }

    /// <summary>
    /// Same retry scheme as the init call, but the loop ends through break after a successful save
    /// or when there is nothing to save.
    /// </summary>
    private void CallWebService(UIWrapperService.DataContracts.OpenUIResponse retval,UIWrapperService.DataContracts.OpenUIRequest req)
    {
      int numberOfTriesOnCommunicationException = 0;

      do
      {
        try
        {
          // An invalid response stores nothing and falls straight through to break.
          if (retval.IsValid)
          {
            string userName = req.FlightSpecification.User.UserName;
            string password = req.FlightSpecification.User.Password;

            using (IRunwayAnalysisGarneRixService proxy = WebServiceFactoryFacade.GetRunwayAnalysisGarneRixService(userName, password))
            {
              Guid gufi = req.FlightSpecification.FlightSpecGuid;
              AirportCalculationResult[] airportCalculationResult =
                GetAirportResultList(retval.CalculationResult.AirportList).ToArray();

              AdvancedResultRequest ar = new AdvancedResultRequest
              {
                FlightSpecGuid = gufi,
                ProviderType = "GarneRix",
                AirportResultList = airportCalculationResult
              };

              proxy.SetCalculationResult(ar);
            }
          }
          // Without this break a successful save would repeat forever, since the loop condition is
          // always true.
          break;
        }
        catch (CommunicationException ce)
        {
          numberOfTriesOnCommunicationException++;

          if (numberOfTryOnCommunicationException > numberOfTriesOnCommunicationException)
          {
            log.InfoFormat("CommunicationException. Try number {0} out of {1}",
              numberOfTriesOnCommunicationException, numberOfTryOnCommunicationException);
            System.Threading.Thread.Sleep(100);
          }
          else
          {
            log.InfoFormat("CommunicationException. Try number {0} out of {1}",
              numberOfTriesOnCommunicationException, numberOfTryOnCommunicationException);
            throw new Exception("It is not possible to communicat with SELNOTIX web service.", ce);
          }
        }
        catch (TimeoutException)
        {
          log.Error("There was an timeout on connecting to SELNOTIX web service.");
          throw;
        }
        catch (Exception e)
        {
          throw new Exception("Failed the attept to persist solutionIDs on SELNOTIX web server", e);
        }
      } while (true);
    }

    /// <summary>
    /// Maps UI data contracts to the web service types field by field; airports must not be null.
    /// Enum units and Kind are sent as their names via ToString.
    /// </summary>
    private List<AirportCalculationResult> GetAirportResultList(List<UIWrapperService.DataContracts.AirportCalculationResult> airports)
    {
      List<AirportCalculationResult> result = new List<AirportCalculationResult>();

      foreach (UIWrapperService.DataContracts.AirportCalculationResult airport in airports)
      {
        AirportCalculationResult air = new AirportCalculationResult();

        air.AirportICAOId = airport.AirportICAOId;
        air.Flap = airport.Flap;
        air.Kind = airport.Kind.ToString();
        air.LimitCode = airport.LimitCode;

        // MaxWeight is always set, but left empty when the source has none, so the web service
        // never gets a null weight.
        air.MaxWeight = new Weight();
        if (airport.MaxWeight != null) {
            air.MaxWeight.Unit = airport.MaxWeight.Unit.ToString();
            air.MaxWeight.Value = airport.MaxWeight.Value;
        }
      
        air.Runway = airport.Runway;


        // A SolutionID of 0 counts as none and leaves the target unset; 42 is sent as "42".
        if (airport.SolutionID != 0)
        {
          air.SolutionID = airport.SolutionID.ToString();
        }

        if (airport.Weather != null)
        {
          // QNH and wind speed are each optional; a missing one stays null while the rest of the
          // weather is still copied.
          Pressure qnh = null;
          if (airport.Weather.QNH != null)
            qnh = new Pressure
                  {
                    Unit = airport.Weather.QNH.Unit.ToString(),
                    Value = airport.Weather.QNH.Value
                  };

          Speed windSpeed = null;
          if (airport.Weather.WindSpeed != null)
            windSpeed = new Speed
                        {
                          Unit = airport.Weather.WindSpeed.Unit.ToString(),
                          Value = airport.Weather.WindSpeed.Value
                        };

          air.Weather = new WeatherConditions
                        {
                          QNH = qnh,
                          WindDirection = airport.Weather.WindDirection,
                          WindSpeed = windSpeed,
                          WindComponent = airport.Weather.WindComponent
                        };
        }
        else
          log.Debug("No weather information");

        result.Add(air);
      }
      return result;
    }

    private AllaNorUIOut MakeUpResult(string garneRixStringResult)
    {
      //GarneRix and HF uses a different numberformat
      log.DebugFormat("garneRixStringResult: {0}", garneRixStringResult);
      // Only replies longer than 10 characters are checked for the root element; shorter ones go
      // to the deserializer and fail as InvalidOperationException.
      if (garneRixStringResult.Length > 10 && !garneRixStringResult.StartsWith("<AllaNorUIOut"))
      {
        // The whole raw reply becomes the exception message, and OpenGarneRixUI returns it to the
        // caller as the error text.
        throw new InvalideResultFormatException(garneRixStringResult);
      }

      // Every comma is replaced, not only decimal separators, so "12,5" becomes "12.5" and so does
      // any comma in text content.
      garneRixStringResult = garneRixStringResult.Replace(',', '.');

      AllaNorUIOut retval;
      var serializer = 
        new XmlSerializer(typeof (AllaNorUIOut));
      using (StringReader reader = new StringReader(garneRixStringResult))
      {
        // Throws InvalidOperationException when the text is not a readable AllaNorUIOut document.
        retval = (AllaNorUIOut) serializer.Deserialize(reader);
      }
      return retval;
    }
#endregion


    /// <summary>
    /// Check that the service is alive
    /// </summary>
    /// <returns></returns>
    public bool AliveGarneRixUI()
    {
      // Contacts no downstream service; it only shows that the host is answering.
      log.Debug("I am alive");
      return true;
    }

  }

  /// <summary>
  /// Thrown only by MakeUpResult when a reply longer than 10 characters does not start with the
  /// AllaNorUIOut root element.
  /// </summary>
  [Serializable]
  internal class InvalideResultFormatException : Exception
  {
    public InvalideResultFormatException()
    {
    }

    public InvalideResultFormatException(string message) :  base(message)
    {
    }

    public InvalideResultFormatException(string message, Exception innerException) : base(message, innerException)
    {
    }

    /// <summary>
    /// Serialization constructor to go with the Serializable attribute, so the exception can be
    /// rebuilt from serialized data.
    /// </summary>
    protected InvalideResultFormatException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
    {
    }
  }
}
