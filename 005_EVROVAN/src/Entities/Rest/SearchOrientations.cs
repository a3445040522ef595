/*
 * Converts the entity orientation filter into the lowercase string the REST search takes.
 * Instances cannot be created, so only the static members are used.
 */
using System;
using EVROVAN.Entities;

namespace EVROVAN.Entities.Rest
{
    [Serializable()]
    public sealed class SearchOrientations
    {
        private SearchOrientations()
        {
        }

        public static string FromEntityOrientation(SearchOrientation order)
        {
            switch (order)
            {
                case SearchOrientation.Horizontal:
                    return Horizontal;
                case SearchOrientation.Vertical:
                    return Vertical;
                // Anything other than exactly Horizontal or Vertical, including a combined or
                // unknown value, yields "all".
                default:
                    return All;
            }
        }

        public static string Horizontal
        {
            get { return "horizontal"; }
        }

        public static string Vertical
        {
            get { return "vertical"; }
        }

        public static string All
        {
            get { return "all"; }
        }
    }
}
