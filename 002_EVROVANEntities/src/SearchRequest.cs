/*
 * Serializable search query made of a language, a words string, optional nullable ids that narrow
 * the results, and settings for ordering, paging, thumbnail size, detail level and filters. The
 * constructor fixes the starting values, so a new request asks for 32 results from offset 0 in
 * EnglishUS, with Size110 thumbnails, Base detail and no filters.
 */
using System;


namespace EVROVAN.Entities
{
    [Serializable()]
    public class SearchRequest
    {
        #region Properties
        /// <summary>
        /// Meant to hold one of the codes from Languages, but any int is accepted and nothing here
        /// checks it against that list.
        /// </summary>
        private int _LanguageID;

        public int LanguageID
        {
            get { return _LanguageID; }
            set { _LanguageID = value; }
        }
        private string _Words;

        public string Words
        {
            get { return _Words; }
            set { _Words = value; }
        }
        /// <summary>
        /// Each nullable id means no narrowing while it is null; the constructor sets all of them
        /// to null explicitly.
        /// </summary>
        private int? _CreatorId;

        public int? CreatorId
        {
            get { return _CreatorId; }
            set { _CreatorId = value; }
        }
        private int? _RepresentativeCategoryId;

        public int? RepresentativeCategoryId
        {
            get { return _RepresentativeCategoryId; }
            set { _RepresentativeCategoryId = value; }
        }
        private int? _ConceptualCategoryId;

        public int? ConceptualCategoryId
        {
            get { return _ConceptualCategoryId; }
            set { _ConceptualCategoryId = value; }
        }
        /// <summary>
        /// GalleryId is a string to match Gallery's string Id; ColorName is a name rather than
        /// Color's int Id, and both start null because the constructor leaves them unset.
        /// </summary>
        private string _GalleryId;

        public string GalleryId
        {
            get { return _GalleryId; }
            set { _GalleryId = value; }
        }
        private string _ColorName;

        public string ColorName
        {
            get { return _ColorName; }
            set { _ColorName = value; }
        }
        private int? _CountryId;

        public int? CountryId
        {
            get { return _CountryId; }
            set { _CountryId = value; }
        }
        private int? _MediaId;

        public int? MediaId
        {
            get { return _MediaId; }
            set { _MediaId = value; }
        }
        private int? _ModelId;

        public int? ModelId
        {
            get { return _ModelId; }
            set { _ModelId = value; }
        }
        private int? _SerieId;

        public int? SerieId
        {
            get { return _SerieId; }
            set { _SerieId = value; }
        }
        private int? _SimiliaId;

        public int? SimiliaId
        {
            get { return _SimiliaId; }
            set { _SimiliaId = value; }
        }
        /// <summary>
        /// The constructor does not set this value, so it holds the enum's zero member until it is
        /// assigned.
        /// </summary>
        private SearchResultsOrder _ResultsOrderCriteria;

        public SearchResultsOrder ResultsOrderCriteria
        {
            get { return _ResultsOrderCriteria; }
            set { _ResultsOrderCriteria = value; }
        }
        private int _MaximumResult;

        /// <summary>
        /// Defaults to 32, and Offset defaults to 0; neither is range-checked here, so negative or
        /// zero values pass through unchanged.
        /// </summary>
        public int MaximumResult
        {
            get { return _MaximumResult; }
            set { _MaximumResult = value; }
        }
        private int _Offset;

        public int Offset
        {
            get { return _Offset; }
            set { _Offset = value; }
        }
        private SearchThumbnailSize _ThumbnailSize;

        public SearchThumbnailSize ThumbnailSize
        {
            get { return _ThumbnailSize; }
            set { _ThumbnailSize = value; }
        }
        private SearchDetailLevel _DetailLevel;

        public SearchDetailLevel DetailLevel
        {
            get { return _DetailLevel; }
            set { _DetailLevel = value; }
        }
        private SearchFilters _Filters;

        /// <summary>
        /// Null by default, so code that reads Filters must handle null or assign a new
        /// SearchFilters to get its All defaults.
        /// </summary>
        public SearchFilters Filters
        {
            get { return _Filters; }
            set { _Filters = value; }
        }
        #endregion

        #region Constructors
        public SearchRequest()
        {
            LanguageID = Languages.EnglishUS;
            CreatorId = null;
            RepresentativeCategoryId = null;
            ConceptualCategoryId = null;
            CountryId = null;
            MediaId = null;
            ModelId = null;
            SerieId = null;
            SimiliaId = null;
            MaximumResult = 32;
            Offset = 0;
            ThumbnailSize = SearchThumbnailSize.Size110;
            DetailLevel = SearchDetailLevel.Base;
            Filters = null;
        }
        #endregion
    }
}
