/*
 * Serializable color entity holding only the inherited int Id and Name.
 */
using System;

namespace EVROVAN.Entities
{
    [Serializable()]
    public class Color : EntityBase<int>
    {
        #region Constructors
        
        #endregion
    }
}
