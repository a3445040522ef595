/*
 * Abstract serializable base holding an Id of type T and a Name; the derived classes shown choose
 * T as either int or string.
 */
using System;

namespace EVROVAN.Entities
{
    [Serializable()]
    public abstract class EntityBase <T> 
        where T : IComparable
    {
        #region Members
		private T _Id;
		
		public T Id {
			get { return _Id; }
			set { _Id = value; }
		}
		private string _Name;
		
		public string Name {
			get { return _Name; }
			set { _Name = value; }
		}
        #endregion
    }
}
