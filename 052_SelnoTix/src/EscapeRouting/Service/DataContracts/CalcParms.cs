/*
 * Calculation parameters for the escape-routing service: a CalcType, a DriftDownMethod, a
 * DepressMandatory setting, and the integers MaxAltDistEngineInop and MaxAltDistDepress.
 */
using System;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.EscapeRouting.Service.DataContracts
{	
	[DataContract(Namespace = "SelnoTix.EscapeRouting.Service.DataContracts")]
	public class CalcParms
	{		
		[DataMember]
		public CalcType Type { get; set; }
		
		[DataMember]
		public DriftDownMethod Method { get; set; }
		
		[DataMember]
		public DepressMandatory IsDepressMandatory { get; set; }
		
		[DataMember]
		public int  MaxAltDistEngineInop { get; set; }

        [DataMember]
        public int MaxAltDistDepress { get; set; }
    }	
}
