/*
 * Serializable image entry keyed by an int Id, carrying two separate strings, Url and Src,
 * alongside the inherited Name.
 */
using System;

namespace EVROVAN.Entities
{
    [Serializable()]
    public class HomeImage : EntityBase<int>
    {
        #region Members

        private string _Url;

        public string Url
        {
            get { return _Url; }
            set { _Url = value; }
        }

        private string _Src;

        public string Src
        {
            get { return _Src; }
            set { _Src = value; }
        }
        #endregion
    }
}
