/*
 * Checks whether an account is licensed for country border intersection and runs that calculation
 * on a remote service. CalculateBorderIntersections first builds a request through RequestFactory.
 * It sends the request to a service resolved from the WebServiceFactory container, copies the
 * proxy response into the service-layer response type, and then translates it into a
 * BorderIntersectionResult using the flight specification and flight log. Each failure is logged
 * and rethrown. Only invalid-request faults are caught at the top; they go to the caller's
 * callback and give a null result.
 */
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.BorderIntersection.Entity;
using SelnoTix.Domain.BorderIntersection.Managers.Translation;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.Services;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASErrorHandling.Log;
using ASInterfaces.UserInterfaces;
using PPSCodeVerify;
using System;
using Unity;
using WebServiceFactory = SelnoTix.Foundation.ASWebServices.WebServiceFactory;

namespace SelnoTix.Domain.BorderIntersection.Managers
{
    public sealed class BorderIntersectionManager
    {
        /// <summary>
        /// Only static members exist, so the private constructor keeps the class from being
        /// instantiated.
        /// </summary>
        private BorderIntersectionManager() { }

        /// <summary>
        /// A null user, or a user with no current account, counts as unlicensed instead of
        /// throwing.
        /// </summary>
        public static bool IsLicensed(IUser user)
        {
            if (user == null || user.CurrentAccount == null)
                return false;

            return IsLicensed(user.CurrentAccount);
        }

        public static bool IsLicensed(IAccount account)
        {
            // Reads the CountryBorderIntersection flag of a Verify built from the account name; a
            // null account returns false before any Verify is created.
            return (account != null && new Verify(account.Name).CountryBorderIntersection);
        }

        /// <summary>
        /// Returns null when the service gives no response or rejects the request. On a rejection,
        /// the fault's ErrorMessage is wrapped in a plain Exception and passed to the callback,
        /// which may be null. Communication, timeout and other exceptions are not caught here and
        /// reach the caller.
        /// </summary>
        public static BorderIntersectionResult CalculateBorderIntersections(User user, EFlightSpecification flightSpecification, EFlightLog flightLog, BorderIntersectionParameters borderIntersectionParameters,
            Action<Exception> onCalculateBorderItersectionException)
        {
            BorderIntersectionResult borderItersectionResult = null;

            try
            {
                var response = TryCalculateBorderIntersections(Managers.RequestFactory.CreateBorderIntersectionRequest(user, flightSpecification, borderIntersectionParameters));

                if (response != null)
                    borderItersectionResult = response.TranslateToBorderIntersectionResult(flightSpecification, flightLog);
            }
            catch (System.ServiceModel.FaultException<InvalidRequestFault> bipe)
            {
                onCalculateBorderItersectionException?.Invoke(new Exception(bipe.Detail.ErrorMessage));
            }

            return borderItersectionResult;
        }

        /// <summary>
        /// Each catch logs a warning and rethrows with the original stack. The invalid-request
        /// fault comes before CommunicationException because FaultException derives from it, and C#
        /// requires the more specific catch first.
        /// </summary>
        private static IBorderIntersectionResponse TryCalculateBorderIntersections(BorderIntersectionRequest borderIntersectionRequest)
        {
            try
            {
                Foundation.ASWebServices.BorderIntersectionServiceReference.BorderIntersectionResponse response = null;

                // The service factory is resolved from the Unity container on every call, so its
                // registration must exist before the first calculation.
                response = WebServiceFactory.WebServiceFactoryContainer.WebServiceFactories.Resolve<IBorderIntersectionServiceFactory>().GetBorderIntersectionService().CalculateBorderIntersection(borderIntersectionRequest);

                return ConvertResponse(response);
            }
            catch (System.ServiceModel.FaultException<InvalidRequestFault> bipe)
            {
                _log.Warning("Failed to calculate BorderIntersection", bipe);
                throw;
            }
            catch (System.ServiceModel.CommunicationException ce)
            {
                _log.Warning("Failed to calculate BorderIntersection", ce);
                throw;
            }
            catch (TimeoutException te)
            {
                _log.Warning("Failed to calculate BorderIntersection", te);
                throw;
            }
            catch (Exception e)
            {
                _log.Warning("Failed to calculate BorderIntersection", e);
                throw;
            }
        }

        /// <summary>
        /// Copies the points, success flag and converted error into the Services response type. A
        /// null response stays null, which CalculateBorderIntersections turns into a null result.
        /// </summary>
        private static IBorderIntersectionResponse ConvertResponse(Foundation.ASWebServices.BorderIntersectionServiceReference.BorderIntersectionResponse response)
        {
            if (response == null)
                return null;

            return new SelnoTix.Foundation.ASWebServices.Services.BorderIntersectionResponse { IntersectionPoints = response.IntersectionPoints, Error = ConvertError(response.Error), Success = response.Success };
        }

        /// <summary>
        /// A missing error maps to null; otherwise the code and text are copied into an ASError.
        /// </summary>
        private static ASError ConvertError(Foundation.ASWebServices.BorderIntersectionServiceReference.Error error)
        {
            if (error == null)
                return null;

            return new ASError { ErrorCode = error.ErrorCode, ErrorText = error.ErrorText };
        }

        private static ASLog _log = ASLogManager.Instance.GetLogger(typeof(BorderIntersectionManager));
    }
}
