namespace SelnoTix.Domain.ASFlight.Entity.FlightATCItem18
{
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0")]
	[global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
	[global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
	public class ATCItem18ResourceTexts
	{
		private static global::System.Resources.ResourceManager resourceMan;
		private static global::System.Globalization.CultureInfo resourceCulture;

		[global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
		internal ATCItem18ResourceTexts()
		{
		}

		[global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
		public static global::System.Resources.ResourceManager ResourceManager
		{
			get
			{
				if ((resourceMan == null))
				{
					global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("SelnoTix.Domain.ASFlight.Entity.FlightATCItem18.ATCItem18ResourceTexts", typeof(ATCItem18ResourceTexts).Assembly);
					resourceMan = temp;
				}
				return resourceMan;
			}
		}

		[global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
		public static global::System.Globalization.CultureInfo Culture
		{
			get
			{
				return resourceCulture;
			}
			set
			{
				resourceCulture = value;
			}
		}
		
		/// <summary>
		///   Looks up a localized string similar to Item18Validation is needed.
		/// </summary>
		public static string NoValidationPerformed
		{
			get
			{
				return ResourceManager.GetString("NoValidationPerformed", resourceCulture);
			}
		}
		
		/// <summary>
		///   Looks up a localized string similar to One or more fields are invalid. Please validate them.
		/// </summary>
		public static string SomeATCItem18FieldsAreInvalid
		{
			get
			{
				return ResourceManager.GetString("SomeATCItem18FieldsAreInvalid", resourceCulture);
			}
		}
				
		/// <summary>
		///   Looks up a localized string similar to STS Keyword is invalid. &quot;{0}&quot; is not an available choice.
		/// </summary>
		public static string STSKeywordInvalid_Message {
			get {
				return ResourceManager.GetString("STSKeywordInvalid_Message", resourceCulture);
			}
		}
		
		/// <summary>
		///   Looks up a localized string similar to STS Keyword is empty. Please fill it in.
		/// </summary>
		public static string STSKeywordIsEmpty_Message {
			get {
				return ResourceManager.GetString("STSKeywordIsEmpty_Message", resourceCulture);
			}
		}
		
		/// <summary>
		///   Looks up a localized string similar to STS Keyword can only be specified once. Please remove one instance of the keyword.
		/// </summary>
		public static string STSKeywordMultipleTimes_Message {
			get {
				return ResourceManager.GetString("STSKeywordMultipleTimes_Message", resourceCulture);
			}
		}
	}
}
