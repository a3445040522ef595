/*
 * Serializable country entity holding only the inherited int Id and Name.
 */
using System;

namespace EVROVAN.Entities
{
    [Serializable()]
    public class Country : EntityBase<int>
    {
        #region Constructors
        
        #endregion
    }
}
