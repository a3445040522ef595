/*
 * Serializable currency entity keyed by a string Id rather than an int, adding a symbol string to
 * the inherited Name.
 */
using System;

namespace EVROVAN.Entities
{
    [Serializable()]
    public class Currency : EntityBase<string>
    {
        #region Members
        private string _Simbol;

        public string Simbol
        {
            get { return _Simbol; }
            set { _Simbol = value; }
        }
        #endregion
    }
}
