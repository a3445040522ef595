/*
 * Maps the entity sort order to the string key the REST search takes for ordering results. Only
 * static members exist, and the private constructor prevents instances.
 */
using System;
using EVROVAN.Entities;

namespace EVROVAN.Entities.Rest
{
    [Serializable()]
    public sealed class SearchResultsOrder
    {
        private SearchResultsOrder()
        {
        }

        /// <summary>
        /// The entity enum is written with its full namespace because, inside
        /// EVROVAN.Entities.Rest, the bare name SearchResultsOrder refers to this class.
        /// </summary>
        public static string FromEntityOrder(EVROVAN.Entities.SearchResultsOrder order)
        {
            switch (order)
            {
                case EVROVAN.Entities.SearchResultsOrder.Relevance:
                    return Relevance;
                case EVROVAN.Entities.SearchResultsOrder.Price1:
                    return Price1;
                case EVROVAN.Entities.SearchResultsOrder.Creation:
                    return Creation;
                case EVROVAN.Entities.SearchResultsOrder.NbViews:
                    return NbViews;
                case EVROVAN.Entities.SearchResultsOrder.NbDownloads:
                    return NbDownloads;
                // Unlisted values fall back to nb_views, the same key the NbViews case returns,
                // rather than to relevance.
                default:
                    return NbViews;
            }
        }

        public static string Relevance
        {
            get { return "relevance"; }
        }

        public static string Price1
        {
            get { return "price_1"; }
        }

        public static string Creation
        {
            get { return "creation"; }
        }

        public static string NbViews
        {
            get { return "nb_views"; }
        }

        public static string NbDownloads
        {
            get { return "nb_downloads"; }
        }
    }
}
