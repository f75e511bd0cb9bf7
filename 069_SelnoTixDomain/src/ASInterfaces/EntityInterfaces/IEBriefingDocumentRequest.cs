using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// The request being expressed to the domain wishing to print briefing docs.
	/// </summary>
	public interface IEBriefingDocumentRequest
	{
		/// <summary>
		/// Documents to produce; MergeDocuments asks for them in one output.
		/// </summary>
		ICollection<IEBriefingDocumentSpecification> DocumentSpecifications { get; set; }

		bool MergeDocuments { get; set; }
	}
}
