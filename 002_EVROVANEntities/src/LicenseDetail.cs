/*
 * Serializable set of optional license attributes: a nullable width, height, dpi and ratio, plus a
 * phrase and two abbreviation strings.
 */
using System;

namespace EVROVAN.Entities
{
    [Serializable()]
    public class LicenseDetail 
    {
        #region Members
		
		/// <summary>
		/// The nullable numbers let callers tell an absent value, null, from an explicit zero.
		/// </summary>
		private double? _Width;
		
		public double? Width {
			get { return _Width; }
			set { _Width = value; }
		}

		private double? _Height;
		
		public double? Height {
			get { return _Height; }
			set { _Height = value; }
		}

		private int? _Dpi;
		
		public int? Dpi {
			get { return _Dpi; }
			set { _Dpi = value; }
		}

		private string _Phrase;
		
		public string Phrase {
			get { return _Phrase; }
			set { _Phrase = value; }
		}

		private string _DisplayAbbreviation;
		
		public string DisplayAbbreviation {
			get { return _DisplayAbbreviation; }
			set { _DisplayAbbreviation = value; }
		}

		/// <summary>
		/// Kept as a separate field beside DisplayAbbreviation; neither value is derived from the
		/// other.
		/// </summary>
		private string _DisplayAbbreviationLocal;
		
		public string DisplayAbbreviationLocal {
			get { return _DisplayAbbreviationLocal; }
			set { _DisplayAbbreviationLocal = value; }
		}

		private double? _Ratio;
		
		public double? Ratio {
			get { return _Ratio; }
			set { _Ratio = value; }
		}
        #endregion
        
    }
}
