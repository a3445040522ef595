/*
 * Serializable media entity keyed by an int Id that gathers creator, thumbnails, licenses, counts,
 * keywords, categories, origin and dimensions. Most fields are nullable or reference types, so an
 * instance can be partly filled, and readers must treat null as not supplied. Sequences are stored
 * as the assigned IEnumerable reference without copying, unlike TelrolinData.Languages, which
 * copies into its own list.
 */
using System;
using System.Collections.Generic;

namespace EVROVAN.Entities
{
    [Serializable()]
    public class Media : EntityBase<int>
    {
        #region Members
        /// <summary>
        /// Creator is a User entity, so only its int Id and Name are available through it.
        /// </summary>
        private User _Creator;

        public User Creator
        {
            get { return _Creator; }
            set { _Creator = value; }
        }

        private Image _Thumbnail;

        public Image Thumbnail
        {
            get { return _Thumbnail; }
            set { _Thumbnail = value; }
        }

        /// <summary>
        /// Thumbnail, Thumbnail30, Thumbnail110 and Thumbnail400 are independent fields; setting
        /// one leaves the others untouched and possibly null.
        /// </summary>
        private Image _Thumbnail30;

        public Image Thumbnail30
        {
            get { return _Thumbnail30; }
            set { _Thumbnail30 = value; }
        }

        private Image _Thumbnail110;

        public Image Thumbnail110
        {
            get { return _Thumbnail110; }
            set { _Thumbnail110 = value; }
        }

        private Image _Thumbnail400;

        public Image Thumbnail400
        {
            get { return _Thumbnail400; }
            set { _Thumbnail400 = value; }
        }

        /// <summary>
        /// The assigned sequence is kept by reference, so it may be null and may reflect later
        /// changes made to its source.
        /// </summary>
        private IEnumerable<License> _Licenses;

        public IEnumerable<License> Licenses
        {
            get { return _Licenses; }
            set { _Licenses = value; }
        }

        /// <summary>
        /// Views and Downloads are nullable, so a missing count stays distinguishable from a real
        /// zero.
        /// </summary>
        private int? _Views;

        public int? Views
        {
            get { return _Views; }
            set { _Views = value; }
        }

        private int? _Downloads;

        public int? Downloads
        {
            get { return _Downloads; }
            set { _Downloads = value; }
        }

        private IEnumerable<string> _Keywords;

        public IEnumerable<string> Keywords
        {
            get { return _Keywords; }
            set { _Keywords = value; }
        }

        /// <summary>
        /// Each classification pairs a main Category with a sequence of subcategories; the
        /// conceptual and representative pairs are independent and line up with SearchRequest's
        /// ConceptualCategoryId and RepresentativeCategoryId.
        /// </summary>
        private Category _ConceptualCategory;

        public Category ConceptualCategory
        {
            get { return _ConceptualCategory; }
            set { _ConceptualCategory = value; }
        }

        private IEnumerable<Category> _ConceptualSubCategories;

        public IEnumerable<Category> ConceptualSubCategories
        {
            get { return _ConceptualSubCategories; }
            set { _ConceptualSubCategories = value; }
        }

        private Category _RepresentativeCategory;

        public Category RepresentativeCategory
        {
            get { return _RepresentativeCategory; }
            set { _RepresentativeCategory = value; }
        }

        private IEnumerable<Category> _RepresentativeSubCategories;

        public IEnumerable<Category> RepresentativeSubCategories
        {
            get { return _RepresentativeSubCategories; }
            set { _RepresentativeSubCategories = value; }
        }

        /// <summary>
        /// A raw nullable int rather than an enum, so any value can be stored, including null.
        /// </summary>
        private int? _MediaTypeId;

        public int? MediaTypeId
        {
            get { return _MediaTypeId; }
            set { _MediaTypeId = value; }
        }

        private DateTime? _CreationDate;

        public DateTime? CreationDate
        {
            get { return _CreationDate; }
            set { _CreationDate = value; }
        }

        private string _AffiliationLink;

        public string AffiliationLink
        {
            get { return _AffiliationLink; }
            set { _AffiliationLink = value; }
        }

        private Country _Country;

        public Country Country
        {
            get { return _Country; }
            set { _Country = value; }
        }

        /// <summary>
        /// These dimensions are separate from the Width and Height of any thumbnail Image and may
        /// differ from them.
        /// </summary>
        private int? _Width;

        public int? Width
        {
            get { return _Width; }
            set { _Width = value; }
        }

        private int? _Height;

        public int? Height
        {
            get { return _Height; }
            set { _Height = value; }
        }

        /// <summary>
        /// Nullable booleans give three states: true, false, or null for unknown.
        /// </summary>
        private bool? _HasReleases;

        public bool? HasReleases
        {
            get { return _HasReleases; }
            set { _HasReleases = value; }
        }

        private bool? _AvailableForSubscription;

        public bool? AvailableForSubscription
        {
            get { return _AvailableForSubscription; }
            set { _AvailableForSubscription = value; }
        }
        #endregion
    }
}
