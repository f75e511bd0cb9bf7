/*
 * Runs one flight calculation record through input validation, FLT data preparation and the
 * calculation function the record carries, then writes the flight log, decision, times or any
 * caught exception back onto that same record. PerformCalculation first derives a landing mass and
 * validates the input. It then builds and sanitizes the FLT data and hashes the sanitized text.
 * For Main calculations the hash is compared with the last invoked Main calculation kept for the
 * record's creator module, and a matching result is reused instead of calling the function again.
 * RemoveAllCalculationsCreatedByModule drops a module's cached entry, and timers opened at the
 * start are closed in the finally block.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.WelnoRex;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
  public class PPSEXECalculationPerformer : IPPSEXECalculationPerformer
  {
    /// <summary>
    /// Keep track of all previous MainCalculations, so that if a new Request comes that has Flight data and route equal to a previous request, the older calculation can be re-used
    /// instead of calculating the Flight again. The calculation will have the CreatorModuleGuid and this must also match.
    /// </summary>
    private Dictionary<Guid, IPPSEXECalculation> _previousMainCalculations;

    private ICalculationInputDataValidator CalculationInputDataValidator { get; }
    /// <summary>
    /// The validator is called on every PerformCalculation run, before any FLT data is built.
    /// </summary>
    public PPSEXECalculationPerformer(ICalculationInputDataValidator calculationInputDataValidator)
    {
      CalculationInputDataValidator = calculationInputDataValidator;
      _previousMainCalculations = new Dictionary<Guid, IPPSEXECalculation>();
    }

    /// <summary>
    /// Perform the calculation identified by the calculation parameter.
    /// Exceptions are caught and recorded in the calculation record.
    /// This method should never throw anything.
    /// The calculation input and output is recorded in the calculation record.
    /// The calculation record is return regardless of any exceptions.
    /// </summary>
    /// <param name="calculation"></param>
    /// <returns>The input calculation record, complete with output flightlog or exception.</returns>
    public IPPSEXECalculation PerformCalculation(IPPSEXECalculation calculation)
    {
      // Kept in a variable because the Main Stop call in the finally block must pass the same text
      // that the Start call used.
      var perfIdentifyer = "Perform main calculation of flight";
      if (calculation.Input.CalculationType.Equals(EFlightCalculationType.Main))
      {
        PerformanceReportLogger.Start(calculation.Input.FlightSpecification.Gufi,
          PerformanceActionType.PerformMainCalculation, perfIdentifyer);
      }
      if (calculation.Input.CalculationType.Equals(EFlightCalculationType.ForceCalculation))
      {
        PerformanceReportLogger.Start(calculation.Input.FlightSpecification.Gufi,
          PerformanceActionType.PerformForceCalculation, "Perform force calculation of flight - <Recalculate> button");
      }

      // Reset so that a record is returned with the decision still NotSet if it fails before the
      // switch or if its calculation function throws.
      calculation.CalculationDecision = EPPSEXECalculationDecision.NotSet;
      calculation.BeginTime = DateTime.Now;
      try
      {
        // Derived before validation because the validator checks it together with the
        // specification, route and calculation type.
        var landingMassForCalculation = GetLandingMassForCalculation(calculation.Input.FlightSpecification);
        // Primary validation for broad PPS result reasons (multi-reason).
        var calculationInputDataValidationResult = CalculationInputDataValidator.ValidatePPSExeCalculationInput(calculation.Input.FlightSpecification,
          calculation.Input.FlightRoute, calculation.Input.CalculationType, landingMassForCalculation);
        if (!calculationInputDataValidationResult.IsValid)
        {
          // The error code is stored on the input before throwing, so the caller can read the
          // reason from the record while the catch below keeps the exception.
          calculation.Input.InputDataValidationErrorCode = calculationInputDataValidationResult.ValidationErrorCode;
          throw new PPSFlightCalculatorAdapterException("Input data for PPS calculation is not valid: " + calculationInputDataValidationResult.ValidationError);
        }

        calculation.Input.FLTFileData =
            PPSEXECalculationDataHelperLocator.PPSEXECalculationDataHelper.GetFLTFileData(
                calculation.Input.FlightSpecification, calculation.Input.FlightRoute, calculation.Input.CalculationType, Guid.Empty);
        calculation.SanitizedFLTFileText = PPSEXECalculationDataHelperLocator.PPSEXECalculationDataHelper.SanitizeFLTDataAsText(calculation.Input.FLTFileData);
        // This hash is the only value FindMatchInPreviousMain compares, so two Main requests whose
        // sanitized FLT text gives the same hash count as the same flight.
        calculation.SanitizedFLTHashCode = calculation.SanitizedFLTFileText.GetHashCode();

        switch (calculation.Input.CalculationType)
        {
          case EFlightCalculationType.ForceCalculation:
            ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4310 FORCE: Invoking flight:{calculation.Input.FlightSpecification.Gufi} {calculation.Input.CalculationType}");
            calculation.Output.FlightLog = calculation.CalculationFunction(calculation.Input.FlightSpecification, calculation.Input.FlightRoute, calculation.Input.CalculationType);
            calculation.Output.CalculationGuid = calculation.Output.FlightLog.CalcGuid;
            calculation.CalculationDecision = EPPSEXECalculationDecision.Invoked;
            break;
          case EFlightCalculationType.DispatchCalculation:
            ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4310 DISPATCH: Invoking flight:{calculation.Input.FlightSpecification.Gufi} {calculation.Input.CalculationType}");
            calculation.Output.FlightLog = calculation.CalculationFunction(calculation.Input.FlightSpecification, calculation.Input.FlightRoute, calculation.Input.CalculationType);
            calculation.Output.CalculationGuid = calculation.Output.FlightLog.CalcGuid;
            calculation.CalculationDecision = EPPSEXECalculationDecision.Invoked;
            break;
          case EFlightCalculationType.Main:
            // A null placeholder is added for a module seen for the first time, so the indexer on
            // the next line never throws for a missing key and FindMatchInPreviousMain returns
            // null.
            if (!_previousMainCalculations.ContainsKey(calculation.CreatorModuleGuid))
            {
              _previousMainCalculations.Add(calculation.CreatorModuleGuid, null);
            }
            var previousCalc = FindMatchInPreviousMain(calculation, _previousMainCalculations[calculation.CreatorModuleGuid]);
            // Reuse requires a previous flight log and no recorded exception; otherwise the
            // function is invoked again and the new record replaces the cached one.
            if (previousCalc?.Output.FlightLog != null && previousCalc.Exception == null)
            {
              // The reuse timer is started and stopped under its own identifier, so perfIdentifyer
              // keeps the text that the Main start call used.
              var reuseIdentifyer = "Perform main calculation of flight - Reusing previous result";
              PerformanceReportLogger.Start(calculation.Input.FlightSpecification.Gufi,
                PerformanceActionType.ReusePreviousResult, reuseIdentifyer);

              ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4310 MAIN: Reusing previous result:{calculation.Input.FlightSpecification.Gufi} {calculation.Input.CalculationType}");
              // The reused record shares the previous flight log object and its CalcGuid, and
              // CompleteTime is not set on this path.
              calculation.Output.FlightLog = previousCalc.Output.FlightLog;
              calculation.Output.CalculationGuid = previousCalc.Output.FlightLog.CalcGuid;
              calculation.CalculationDecision = EPPSEXECalculationDecision.ReusedResult;
              PerformanceReportLogger.Stop(calculation.Input.FlightSpecification.Gufi,
                PerformanceActionType.ReusePreviousResult, reuseIdentifyer);
            }
            else
            {
              ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4310 MAIN: Invoking flight:{calculation.Input.FlightSpecification.Gufi} {calculation.Input.CalculationType}");
              calculation.Output.FlightLog = calculation.CalculationFunction(calculation.Input.FlightSpecification, calculation.Input.FlightRoute, calculation.Input.CalculationType);
              calculation.Output.CalculationGuid = calculation.Output.FlightLog.CalcGuid;
              calculation.CalculationDecision = EPPSEXECalculationDecision.Invoked;
              calculation.CompleteTime = DateTime.Now;

              // Only invoked Main calculations are cached. If CalculationFunction throws, control
              // leaves before this line, so the module's previous entry stays in place.
              _previousMainCalculations[calculation.CreatorModuleGuid] = calculation;
            }

            break;
          case EFlightCalculationType.RouteCompareSimple:
          case EFlightCalculationType.PDPBaselineCalculation:
          case EFlightCalculationType.PDPPointCandidateCalculation:
            // These types are never reused or cached, and unlike the other branches they do not
            // copy CalculationGuid from the flight log.
            ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4310 COMPARE: Invoking flight:{calculation.Input.FlightSpecification.Gufi} {calculation.Input.CalculationType}");
            calculation.Output.FlightLog = calculation.CalculationFunction(
              calculation.Input.FlightSpecification, calculation.Input.FlightRoute, calculation.Input.CalculationType);
            calculation.CalculationDecision = EPPSEXECalculationDecision.Invoked;
            calculation.CompleteTime = DateTime.Now;
            break;
        }
      }
      catch (Exception e)
      {
        // Any exception, including the validation failure above, is stored rather than rethrown,
        // so the caller always gets the record back.
        calculation.Exception = e;
      }
      finally
      {
        // Runs whether the calculation was invoked, reused or failed, so the Main or Force timer
        // started at the top is always stopped. The three child Main actions are stopped here as
        // well, each with a null identifier.
        if (calculation.Input.CalculationType.Equals(EFlightCalculationType.Main))
        {
          PerformanceReportLogger.Stop(calculation.Input.FlightSpecification.Gufi,
            PerformanceActionType.PerformMainCalculation, perfIdentifyer);
          // Stop all children
          PerformanceReportLogger.Stop(calculation.Input.FlightSpecification.Gufi, PerformanceActionType.PerformMainCalculationPPSExeCalculationRunner, null);
          PerformanceReportLogger.Stop(calculation.Input.FlightSpecification.Gufi, PerformanceActionType.PerformMainCalculationFlightCharacteristicCalculation, null);
          PerformanceReportLogger.Stop(calculation.Input.FlightSpecification.Gufi, PerformanceActionType.PerformMainCalculationEvaluateFlightConsole, null); 
        }
        if (calculation.Input.CalculationType.Equals(EFlightCalculationType.ForceCalculation))
        {
          PerformanceReportLogger.Stop(calculation.Input.FlightSpecification.Gufi,
            PerformanceActionType.PerformForceCalculation, null);
        }

      }
      return calculation;
    }

    /// <summary>
    /// Prefers the last calculated landing mass when it is present and greater than zero, and
    /// otherwise falls back to the landing mass limit.
    /// </summary>
    private static ASMass GetLandingMassForCalculation(
        IEFlightSpecification flightSpecification)
    {
      // Example: with a limit of 70 t and a last calculated mass of 64.5 t the result is 64.5 t;
      // with a last calculated mass that is null or zero the result stays at 70 t.
      var result = flightSpecification.LandingMassLimit;
      var candidate = flightSpecification.LastCalculatedLandingMass;
      if (candidate != null && candidate > ASMass.Zero)
      {
        result = candidate;
      }
      return result;
    }

    /// <summary>
    /// Returns the previous main calculation if its sanitized flight data matches that of the argument calculation.
    /// </summary>
    /// <param name="calculation"></param>
    /// <param name="previousMainCalculation"></param>
    /// <returns></returns>
    public IPPSEXECalculation FindMatchInPreviousMain(IPPSEXECalculation calculation, IPPSEXECalculation previousMainCalculation)
    {
      // A null previous entry comes from the placeholder that PerformCalculation adds, for a
      // module that has no invoked Main calculation yet.
      if (previousMainCalculation == null)
      {
        return null;
      }

      // Only the stored hash codes are compared; the sanitized text, route and specification
      // themselves are not.
      if (calculation.SanitizedFLTHashCode == previousMainCalculation.SanitizedFLTHashCode)
      {
        return previousMainCalculation;
      }
      return null;
    }

    /// <summary>
    /// Returns 1 when the module had a cached calculation, and 0 when it had only the null
    /// placeholder or no entry. The key is removed whenever it exists, so the module's next Main
    /// call finds no result to reuse.
    /// </summary>
    public int RemoveAllCalculationsCreatedByModule(Guid moduleGuid)
    {
      int result = 0;
      if (_previousMainCalculations.ContainsKey(moduleGuid))
      {
        if (_previousMainCalculations[moduleGuid] != null)
        {
          result++;
        }
        _previousMainCalculations.Remove(moduleGuid);
      }
      return result;
    }
  }
}
