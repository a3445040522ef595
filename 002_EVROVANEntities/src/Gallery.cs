/*
 * Serializable gallery entity keyed by a string Id, holding an image count, a thumbnail Image and
 * a GalleryType.
 */
using System;

namespace EVROVAN.Entities
{
    [Serializable()]
    public class Gallery : EntityBase<string>
    {
        #region Members

        private int _NumberOfImages;

        public int NumberOfImages
        {
            get { return _NumberOfImages; }
            set { _NumberOfImages = value; }
        }

        private Image _Thumbnail;

        public Image Thumbnail
        {
            get { return _Thumbnail; }
            set { _Thumbnail = value; }
        }

        private GalleryType _Type;

        public GalleryType Type
        {
            get { return _Type; }
            set { _Type = value; }
        }
        #endregion

        #region Constructors

        public Gallery()
        {
            // Sets Unknown explicitly instead of leaving the enum's zero member, so a gallery that
            // is never filled in reads as Unknown.
            Type = GalleryType.Unknown;
        }
        #endregion
    }
}
