/*
 * Serializable category entity keyed by an int Id, adding a count of subcategories to the
 * inherited Id and Name.
 */
using System;

namespace EVROVAN.Entities
{
    [Serializable()]
    public class Category : EntityBase<int>
    {
        #region Constructors
        
        #endregion
		
        #region Accessors		

		private int _NumberOfSubCategory;
		
		public int NumberOfSubCategory {
			get { return _NumberOfSubCategory; }
			set { _NumberOfSubCategory = value; }
		}
        #endregion
    }
}
