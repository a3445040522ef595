/*
 * Serializable container for four member statistics, covering bought, viewed and downloaded photos
 * and earned credits, each held as a separate UserAdvancedStatsData.
 */
using System;

namespace EVROVAN.Entities
{
    [Serializable()]
    public class UserAdvancedStats
    {
        #region Members
        /// <summary>
        /// No constructor assigns these fields, so all four start null until they are set, and
        /// readers must check each one before using it.
        /// </summary>
        private UserAdvancedStatsData _MemberBoughtPhotos;

        public UserAdvancedStatsData MemberBoughtPhotos
        {
            get { return _MemberBoughtPhotos; }
            set { _MemberBoughtPhotos = value; }
        }
        private UserAdvancedStatsData _MemberViewedPhotos;

        public UserAdvancedStatsData MemberViewedPhotos
        {
            get { return _MemberViewedPhotos; }
            set { _MemberViewedPhotos = value; }
        }

        private UserAdvancedStatsData _MemberDownloadedPhotos;

        public UserAdvancedStatsData MemberDownloadedPhotos
        {
            get { return _MemberDownloadedPhotos; }
            set { _MemberDownloadedPhotos = value; }
        }
        private UserAdvancedStatsData _MemberEarnedCredits;

        public UserAdvancedStatsData MemberEarnedCredits
        {
            get { return _MemberEarnedCredits; }
            set { _MemberEarnedCredits = value; }
        }
        #endregion
    }
}
