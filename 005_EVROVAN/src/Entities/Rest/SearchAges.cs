/*
 * Maps the entity search-age filter to the short code the REST search takes, such as "1w" for
 * OneWeek or "6m" for SixMonths. Only static members exist, and the private constructor prevents
 * instances.
 */
using System;
using EVROVAN.Entities;

namespace EVROVAN.Entities.Rest
{
    [Serializable()]
    public sealed class SearchAges
    {
        private SearchAges()
        {
        }

        public static string FromEntityAge(SearchResultsAge order)
        {
            switch (order)
            {
                case SearchResultsAge.OneWeek:
                    return OneWeek;
                case SearchResultsAge.OneMonth:
                    return OneMonth;
                case SearchResultsAge.SixMonths:
                    return SixMonths;
                case SearchResultsAge.OneYear:
                    return OneYear;
                case SearchResultsAge.TwoYears:
                    return TwoYears;
                // Any value without its own case returns "all", the same string the All property
                // gives. This includes members added to the enum later.
                default:
                    return All;
            }
        }

        public static string OneWeek
        {
            get { return "1w"; }
        }

        public static string OneMonth
        {
            get { return "1m"; }
        }

        public static string SixMonths
        {
            get { return "6m"; }
        }

        public static string OneYear
        {
            get { return "1y"; }
        }

        public static string TwoYears
        {
            get { return "2y"; }
        }

        public static string All
        {
            get { return "all"; }
        }
    }
}
