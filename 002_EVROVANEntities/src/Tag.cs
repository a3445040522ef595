/*
 * Serializable tag holding a name and an integer popularity; unlike the EntityBase types, it has
 * no Id.
 */
using System;

namespace EVROVAN.Entities
{
    [Serializable()]
    public class Tag
	{
        #region Members
		
		private string _Name;
		
		public string Name {
			get { return _Name; }
			set { _Name = value; }
		}

		private int _Popularity;
		
		public int Popularity {
			get { return _Popularity; }
			set { _Popularity = value; }
		}
        #endregion
        
    }
}
