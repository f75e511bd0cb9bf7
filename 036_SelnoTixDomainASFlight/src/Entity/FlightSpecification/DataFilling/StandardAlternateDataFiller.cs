/*
 * Pre-stage filler that recalculates standard alternates through the user's standard alternate
 * manager. Every exception is caught here. Each failure is turned into a DataLoadError event with
 * a fixed message and a debug log entry, so a failed recalculation does not stop filling.
 */
using System;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.StandardAlternate;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASErrorHandling;


namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
    public class StandardAlternateDataFiller : FlightDataFillerBase 
    {
        private global::ASInterfaces.UserInterfaces.IUser m_User;
        /// <summary>
        /// One logger per class, shared by all catch blocks.
        /// </summary>
        private ASLog m_log = ASLogManager.Instance.GetLogger(typeof(StandardAlternateDataFiller));

        public StandardAlternateDataFiller(global::ASInterfaces.UserInterfaces.IUser user)
        {
            m_User = user;
            FunctionType = FillerFunctionTypes.Pre;
        }

        public bool AutoSetFlightLevel { get; set; }

        #region IFlightDataFiller Members

        public override void FillData(IEFlightSpecification iFlightSpec, IFlightLog flightLog)
        {
            try
            {
                // The two extra arguments are passed as null.
                ASConfiguration.EApplication.UserInstance(m_User).StandardAlternateManager.Recalculate(iFlightSpec, null, null);
            }
            catch (MStandardAlternateInvalidDataException dataException)
            {
                // The specific exception types are caught before Exception, so invalid data and
                // missing data each get their own message. Any other exception falls through to
                // the general handler.
                this.OnDataLoadError(FillerDataTypes.StandardAlternate, "Standard alternate file contains invalid data. No standard alternates will be available");
                m_log.Debug("Found invalid stdalt data", dataException);
            }
            catch (MStandardAlternateDataNotFoundException notFoundException)
            {
                this.OnDataLoadError(FillerDataTypes.StandardAlternate, "Unable to locate standard alternate data. No standard alternates will be available");
                m_log.Debug("Unable to locate stdalt data", notFoundException);
            }
            catch (Exception ex)
            {
                // Any other failure is reported with a general message, and the exception itself
                // goes only to the debug log.
                this.OnDataLoadError(FillerDataTypes.StandardAlternate, "An unknown error occurred while reading standard alternate data");
                m_log.Debug("Unkonwn error while reading stdalt data", ex);
            }
        }
        #endregion
    }
}
