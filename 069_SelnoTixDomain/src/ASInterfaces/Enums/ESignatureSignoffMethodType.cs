namespace SelnoTix.Domain.ASInterfaces.Enums
{
    public enum ESignatureSignoffMethodType
    {
        /// <summary>
        /// NotSet is the default value 0, distinct from MethodUnknown.
        /// </summary>
        NotSet = 0 ,
        
        //unknown method
        MethodUnknown = 1 ,
        
        //signoff, revision or FDPL via SignoffHelper, called by ProtocolFlightAgenda and FlightBriefing
        UploadWithSignature = 2 ,
        
        //signoff, revision or FDPL via SignoffHelper, called by RecalcWH and SignoffWH
        //UploadWithoutSignature is the ONLY signed/send trigger by the server
        UploadWithoutSignature = 3,
        // the captain's signature file (ASFlight's flight log PDF), as FlightPlanning's dispatch uploads with it
        CaptainSignatureType = UploadWithSignature,
        Daytime = 5,
        AutoSignature,
        PPS,
        // FlightPlanning's dispatch: signature shown, neither option chosen yet
        UploadedWithSignatureButPilotNotReady = MethodUnknown,
        UploadedWithSignature = UploadWithSignature,
        UploadedWithoutSignature = UploadWithoutSignature,
    }
}
