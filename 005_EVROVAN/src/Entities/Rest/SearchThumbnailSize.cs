/*
 * Converts the entity search thumbnail size into the integer size the REST layer uses. The static
 * properties hold 30, 110 and 400, and the class cannot be instantiated.
 */
using System;

namespace EVROVAN.Entities.Rest
{
    [Serializable()]
    public sealed class SearchThumbnailSize
    {
        private SearchThumbnailSize()
        {
        }

        public static int FromEntitySize(EVROVAN.Entities.SearchThumbnailSize size)
        {
            switch (size)
            {
                case EVROVAN.Entities.SearchThumbnailSize.Size30:
                    return Size30;
                case EVROVAN.Entities.SearchThumbnailSize.Size110:
                    return Size110;
                // Every value other than Size30 and Size110 returns 400.
                default:
                    return Size400;
            }
        }

        public static int Size30
        {
            get { return 30; }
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
