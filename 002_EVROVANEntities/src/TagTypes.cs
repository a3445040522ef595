/*
 * Maps TagType values to fixed strings: Searched gives "Searched", and every other value,
 * including any undefined one, falls to the default case and gives "Used".
 */
using System;

namespace EVROVAN.Entities
{
    [Serializable()]
    public sealed class TagTypes
	{
        #region Constructors
		private TagTypes ()
		{
			// Ne fais rien
		}
        #endregion

		public static string GetTypeString(TagType type)
		{
			switch (type) {
				case TagType.Searched:
				return Searched;
				default:
				return Used;
			}

		}
        #region Getters
		
		public static string Used {
			get { return "Used"; }
		}
		
		public static string Searched {
			get { return "Searched"; }
		}
        #endregion
	}
}
