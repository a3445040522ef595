/*
 * Static catalog of integer language codes exposed as read-only properties; the private
 * constructor prevents instances.
 */
using System;

namespace EVROVAN.Entities
{
    [Serializable()]
    public sealed class Languages
	{
        #region Constructors
		private Languages ()
		{
		}
        #endregion

		public static int French {
			get { return 1; }
		}

		/// <summary>
		/// SearchRequest uses EnglishUS, code 2, as its default LanguageID.
		/// </summary>
		public static int EnglishUS {
			get { return 2; }
		}

		public static int EnglishUK {
			get { return 3; }
		}

		public static int German {
			get { return 4; }
		}

		public static int Spanish {
			get { return 5; }
		}

		public static int Italian {
			get { return 6; }
		}

		public static int PortuguesePT {
			get { return 7; }
		}

		public static int PortugueseBR {
			get { return 8; }
		}

		public static int Japanese {
			get { return 9; }
		}

		/// <summary>
		/// The codes skip 10, going from Japanese at 9 to Polish at 11, so they cannot be treated
		/// as a dense range.
		/// </summary>
		public static int Polish {
			get { return 11; }
		}

		public static int Russian {
			get { return 12; }
		}

		public static int Chinese {
			get { return 13; }
		}

		public static int Turkish {
			get { return 14; }
		}

		public static int Korean {
			get { return 15; }
		}
	}
}
