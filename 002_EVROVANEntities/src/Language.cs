/*
 * Serializable language entity holding only the inherited int Id and Name.
 */
using System;

namespace EVROVAN.Entities
{
    [Serializable()]
    public class Language : EntityBase<int>
    {
        #region Constructors
        
        #endregion
    }
}
