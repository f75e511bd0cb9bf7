/*
 * Holds a fixed array of 24 country strings, filled from a semicolon-separated string and joined
 * back into one. It can also render the entries one per line, each in double quotes.
 */
using System;
using System.Text;
using System.Xml.Serialization ;


namespace SelnoTix.Foundation.ConfigurationsFoundation
{
	public class FPPSStamDataCountriesCollection
	{
		private string[] m_Countries ;

		public FPPSStamDataCountriesCollection()
		{
			// There are always 24 slots; entries stay null until the parsing constructor fills
			// them.
			m_Countries = new string[24] ;
		}

		public FPPSStamDataCountriesCollection(string countriesList) : this()
		{
			StringBuilder workBuilder = new StringBuilder() ;
			// Only the first character of FieldSeparator is used for splitting.
			string[] splitr = countriesList.Split(FieldSeparator.ToCharArray()[0]) ;

			if(splitr == null )
			{
				for(int i = 57 ; i <= 80 ; i++ )
					m_Countries[i-57] = "" ;
			}
			else
			{
				// Fields fill slots in order from 0; a list with fewer than 24 fields leaves the
				// remaining slots null.
				int index = 0 ;
				foreach (string item in splitr)
				{
					if (item == null)
					{
						m_Countries[index] = "" ;
					}
					else
					{
						m_Countries[index] = item ;
					}
					
					index++ ;
				}
			}
		}

		public static string FieldSeparator
		{
			get { return ";" ; }
		}

		public string[] Countries
		{
			get { return m_Countries; }
		}

		public override string ToString()
		{
			StringBuilder workBuilder = new StringBuilder() ;
			bool first = true ;
			
			// Null entries add nothing, so 24 slots always give 23 separators, as in "DK;SE;;".
			foreach(string item in m_Countries)
			{
				if(first)
				{
					workBuilder.Append(item) ;
					first = false ;
				}
				else
					workBuilder.AppendFormat("{0}{1}",FieldSeparator,item) ;
			}

			return workBuilder.ToString() ;
		}

		public string ToPPSStamDataSetting()
		{
			StringBuilder workBuilder = new StringBuilder() ;
			string quote = "\"" ;
			string lineTerminator = "\r\n";
			
			foreach(string item in m_Countries)
			{
				// Only the first entry lacks the CRLF prefix, since every entry adds at least its
				// two quotes; DK and SE give "DK" CRLF "SE", each in quotes.
				if(workBuilder.Length == 0 )
				{
					workBuilder.AppendFormat("{1}{0}{1}",item,quote) ;
				}
				else
					workBuilder.AppendFormat("{2}{1}{0}{1}",item,quote,lineTerminator) ;
			}

			return workBuilder.ToString() ;
		}
	}
}
