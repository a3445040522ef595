/*
 * Serializable license option, not an EntityBase, pairing a name and an integer price with a
 * LicenseDetail; Media holds a sequence of these.
 */
using System;

namespace EVROVAN.Entities
{
    [Serializable()]
    public class License
    {
        #region Members

        private string _Name;

        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }

        private int _Price;

        public int Price
        {
            get { return _Price; }
            set { _Price = value; }
        }

        private LicenseDetail _Detail;

        public LicenseDetail Detail
        {
            get { return _Detail; }
            set { _Detail = value; }
        }
        #endregion
    }
}
