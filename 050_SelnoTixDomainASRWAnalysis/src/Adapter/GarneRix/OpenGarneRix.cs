/*
 * Holds what a GarneRix UI session hands back, and the exception type the UI adapter turns into a
 * message box. The AdvancedRWAResponse masses stay null when no matching airport result arrives.
 * OpenGarneRixUIException marks failures in starting the companion process or connecting to it.
 */
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using System;
using System.Runtime.Serialization;



namespace SelnoTix.Domain.ASRWAnalysis.Adapter.GarneRix
{
    public class AdvancedRWAResponse
    {
        public ASMass MaxLandingWeight { get; set; }

        public ASMass MaxTakeoffWeight { get; set; }

        public ASMass Alt1MaxTakeoffWeight { get; set; }

        public ASMass Alt2MaxTakeoffWeight { get; set; }

        public bool UserCancelled { get; set; }

        public string Message { get; set; }
    }

    [Serializable]
    internal class OpenGarneRixUIException : Exception
    {
        public OpenGarneRixUIException()
        {
        }

        public OpenGarneRixUIException(string message) : base(message)
        {
        }

        public OpenGarneRixUIException(string message, Exception innerException) : base(message, innerException)
        {
        }

        protected OpenGarneRixUIException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }
    }
}
