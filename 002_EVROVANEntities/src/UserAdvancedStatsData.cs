/*
 * Serializable statistics block holding a sequence of UserAdvancedStatsDetail entries and a
 * ToBeGenerated flag.
 */
using System;
using System.Collections.Generic;

namespace EVROVAN.Entities
{
    [Serializable()]
    public class UserAdvancedStatsData
    {
        #region Members
        private IEnumerable<UserAdvancedStatsDetail> _Details;

        public IEnumerable<UserAdvancedStatsDetail> Details
        {
            get { return _Details; }
            set { _Details = value; }
        }
        /// <summary>
        /// Defaults to false, while Details stays null until it is assigned.
        /// </summary>
        private bool _ToBeGenerated;

        public bool ToBeGenerated
        {
            get { return _ToBeGenerated; }
            set { _ToBeGenerated = value; }
        }
        #endregion
    }
}
