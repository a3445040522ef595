/*
 * Serializable user entity holding only the inherited int Id and Name.
 */
using System;

namespace EVROVAN.Entities
{
    [Serializable()]
    public class User : EntityBase<int>
    {
        #region Constructors
        
        #endregion
    }
}
