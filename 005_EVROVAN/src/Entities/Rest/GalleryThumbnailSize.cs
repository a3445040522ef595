/*
 * Converts the entity gallery thumbnail size into the integer size the REST layer uses, returning
 * 110, 160 or 400. The class has only static members and cannot be instantiated.
 */
using System;

namespace EVROVAN.Entities.Rest
{
    [Serializable()]
    public sealed class GalleryThumbnailSize
    {
        private GalleryThumbnailSize()
        {
        }

        public static int FromEntitySize(Entities.GalleryThumbnailSize size)
        {
            switch (size)
            {
                case Entities.GalleryThumbnailSize.Size110:
                    return Size110;
                case Entities.GalleryThumbnailSize.Size160:
                    return Size160;
                // Any value other than Size110 or Size160 returns 400.
                default:
                    return Size400;
            }
        }

        public static int Size160
        {
            get { return 160; }
        }

        public static int Size110
        {
            get { return 110; }
        }

        public static int Size400
        {
            get { return 400; }
        }

    }
}
