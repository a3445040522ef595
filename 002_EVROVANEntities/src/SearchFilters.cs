/*
 * Serializable set of search filter options. The constructor gives each option its least
 * restrictive value: All for the enum filters, false for the three flags, and null for MaxXPrice.
 * SearchRequest.Filters starts null, so these defaults only take effect once a SearchFilters is
 * created and attached to a request.
 */
using System;

namespace EVROVAN.Entities
{
    [Serializable()]
    public class SearchFilters
    {
        #region Members
        private SearchResultsContentType _ContentType;

        public SearchResultsContentType ContentType
        {
            get { return _ContentType; }
            set { _ContentType = value; }
        }
        private bool _Offensive;

        public bool Offensive
        {
            get { return _Offensive; }
            set { _Offensive = value; }
        }
        private bool _IsolatedContents;

        public bool IsolatedContents
        {
            get { return _IsolatedContents; }
            set { _IsolatedContents = value; }
        }
        private bool _PanoramicImages;

        public bool PanoramicImages
        {
            get { return _PanoramicImages; }
            set { _PanoramicImages = value; }
        }
        private SearchResultsLicense _Licenses;

        public SearchResultsLicense Licenses
        {
            get { return _Licenses; }
            set { _Licenses = value; }
        }
        private SearchOrientation _Orientation;

        public SearchOrientation Orientation
        {
            get { return _Orientation; }
            set { _Orientation = value; }
        }
        private SearchResultsAge _Age;

        public SearchResultsAge Age
        {
            get { return _Age; }
            set { _Age = value; }
        }
        private SearchVideoDuration _VideoDuration;

        public SearchVideoDuration VideoDuration
        {
            get { return _VideoDuration; }
            set { _VideoDuration = value; }
        }
        /// <summary>
        /// MaxXSPrice is an enum limit, while MaxXPrice is a separate nullable int; both are kept,
        /// and a null MaxXPrice means no value was given.
        /// </summary>
        private SearchXSPrice _MaxXSPrice;

        public SearchXSPrice MaxXSPrice
        {
            get { return _MaxXSPrice; }
            set { _MaxXSPrice = value; }
        }
        private int? _MaxXPrice;

        public int? MaxXPrice
        {
            get { return _MaxXPrice; }
            set { _MaxXPrice = value; }
        }
        #endregion

        #region Contsructors
        public SearchFilters()
        {
            ContentType = SearchResultsContentType.All;
            // The false and null assignments equal the runtime defaults, so removing them changes
            // nothing, but the enum assignments matter unless All is the zero member of each enum.
            Offensive = false;
            IsolatedContents = false;
            PanoramicImages = false;
            Licenses = SearchResultsLicense.All;
            Orientation = SearchOrientation.All;
            Age = SearchResultsAge.All;
            VideoDuration = SearchVideoDuration.All;
            MaxXSPrice = SearchXSPrice.All;
            MaxXPrice = null;
        }
        #endregion
    }
}
