/*
 * Turns a flags value of requested result columns into the array of column-name strings the REST
 * search takes. The class also holds those names as static read-only properties. FromEntityColumns
 * tests each flag in a fixed sequence and appends the matching property's string, always starting
 * with nb_results. The class has only static members and a private constructor, so it is never
 * instantiated.
 */
using System;
using System.Collections.Generic;
using EVROVAN.Entities;

namespace EVROVAN.Entities.Rest
{
    [Serializable()]
    public sealed class SearchResultColumns
    {
        private SearchResultColumns()
        {
        }

        /// <summary>
        /// Builds the list in the order of the checks below, not the enum's declaration order, so
        /// reordering these ifs changes the order of names in the returned array. For example,
        /// order = Id | Title gives ["nb_results", "id", "title"]: the Id check adds "id" and the
        /// later Title check adds "title".
        /// </summary>
        public static string[] FromEntityColumns(SearchResultsColumns order)
        {
            // nb_results is added unconditionally, so the result is never empty and its first
            // element is nb_results whatever flags are passed.
            var nresults = new List<String>()
                               {
                                   SearchResultColumns.NbResults
                               };
            // Each check is independent. HasFlag is true when every bit of the named member is set
            // in order, so combined flags add every matching name, once per check. A member whose
            // value is zero would pass HasFlag for any input.
            if (order.HasFlag(SearchResultsColumns.AffiliationLink))
                nresults.Add(SearchResultColumns.AffiliationLink);
            if (order.HasFlag(SearchResultsColumns.AvailableForSubscription))
                nresults.Add(SearchResultColumns.AvailableForSubscription);
            if (order.HasFlag(SearchResultsColumns.Cat2))
                nresults.Add(SearchResultColumns.Cat2);
            if (order.HasFlag(SearchResultsColumns.Cat2Hierarchy))
                nresults.Add(SearchResultColumns.Cat2Hierarchy);
            if (order.HasFlag(SearchResultsColumns.CreationDate))
                nresults.Add(SearchResultColumns.CreationDate);
            if (order.HasFlag(SearchResultsColumns.CreatorId))
                nresults.Add(SearchResultColumns.CreatorId);
            if (order.HasFlag(SearchResultsColumns.CreatorName))
                nresults.Add(SearchResultColumns.CreatorName);
            if (order.HasFlag(SearchResultsColumns.FlvUrl))
                nresults.Add(SearchResultColumns.FlvUrl);
            if (order.HasFlag(SearchResultsColumns.Id))
                nresults.Add(SearchResultColumns.Id);
            if (order.HasFlag(SearchResultsColumns.Keywords))
                nresults.Add(SearchResultColumns.Keywords);
            if (order.HasFlag(SearchResultsColumns.Licenses))
                nresults.Add(SearchResultColumns.Licenses);
            if (order.HasFlag(SearchResultsColumns.MediaTypeId))
                nresults.Add(SearchResultColumns.MediaTypeId);
            // The entity members are spelled NBDownloads and NBViews, while the properties use
            // NbDownloads and NbViews. The strings returned are nb_downloads and nb_views.
            if (order.HasFlag(SearchResultsColumns.NBDownloads))
                nresults.Add(SearchResultColumns.NbDownloads);
            if (order.HasFlag(SearchResultsColumns.NBViews))
                nresults.Add(SearchResultColumns.NbViews);
            if (order.HasFlag(SearchResultsColumns.Cat1))
                nresults.Add(SearchResultColumns.Cat1);
            if (order.HasFlag(SearchResultsColumns.Cat1Hierarchy))
                nresults.Add(SearchResultColumns.Cat1Hierarchy);
            if (order.HasFlag(SearchResultsColumns.Thumbnail110Height))
                nresults.Add(SearchResultColumns.Thumbnail110Height);
            // Within each sized group the names are added as Height, Url, Width. The 110 group is
            // checked before the 30 group, and the 400 group comes last.
            if (order.HasFlag(SearchResultsColumns.Thumbnail110Url))
                nresults.Add(SearchResultColumns.Thumbnail110Url);
            if (order.HasFlag(SearchResultsColumns.Thumbnail110Width))
                nresults.Add(SearchResultColumns.Thumbnail110Width);
            if (order.HasFlag(SearchResultsColumns.Thumbnail30Height))
                nresults.Add(SearchResultColumns.Thumbnail30Height);
            if (order.HasFlag(SearchResultsColumns.Thumbnail30Url))
                nresults.Add(SearchResultColumns.Thumbnail30Url);
            if (order.HasFlag(SearchResultsColumns.Thumbnail30Width))
                nresults.Add(SearchResultColumns.Thumbnail30Width);
            if (order.HasFlag(SearchResultsColumns.Thumbnail400Height))
                nresults.Add(SearchResultColumns.Thumbnail400Height);
            if (order.HasFlag(SearchResultsColumns.Thumbnail400Url))
                nresults.Add(SearchResultColumns.Thumbnail400Url);
            if (order.HasFlag(SearchResultsColumns.Thumbnail400Width))
                nresults.Add(SearchResultColumns.Thumbnail400Width);
            if (order.HasFlag(SearchResultsColumns.ThumbnailHeight))
                nresults.Add(SearchResultColumns.ThumbnailHeight);
            if (order.HasFlag(SearchResultsColumns.ThumbnailHtmlTag))
                nresults.Add(SearchResultColumns.ThumbnailHtmlTag);
            if (order.HasFlag(SearchResultsColumns.ThumbnailUrl))
                nresults.Add(SearchResultColumns.ThumbnailUrl);
            if (order.HasFlag(SearchResultsColumns.ThumbnailWidth))
                nresults.Add(SearchResultColumns.ThumbnailWidth);
            if (order.HasFlag(SearchResultsColumns.Title))
                nresults.Add(SearchResultColumns.Title);
            // ToArray copies the list, so each call hands back a fresh array and the local list is
            // discarded.
            return nresults.ToArray();
        }

        /// <summary>
        /// No flag drives this name; FromEntityColumns puts it first in every result.
        /// </summary>
        public static string NbResults
        {
            get { return "nb_results"; }
        }

        public static string Id
        {
            get { return "id"; }
        }

        public static string Title
        {
            get { return "title"; }
        }

        public static string CreatorName
        {
            get { return "creator_name"; }
        }

        public static string CreatorId
        {
            get { return "creator_id"; }
        }

        /// <summary>
        /// These are the unsized thumbnail columns. The sized variants below embed 30, 110 or 400,
        /// the same values SearchThumbnailSize returns.
        /// </summary>
        public static string ThumbnailUrl
        {
            get { return "thumbnail_url"; }
        }

        public static string ThumbnailHtmlTag
        {
            get { return "thumbnail_html_tag"; }
        }

        public static string ThumbnailWidth
        {
            get { return "thumbnail_width"; }
        }

        public static string ThumbnailHeight
        {
            get { return "thumbnail_height"; }
        }

        public static string AffiliationLink
        {
            get { return "affiliation_link"; }
        }

        public static string Thumbnail30Url
        {
            get { return "thumbnail_30_url"; }
        }

        public static string Thumbnail30Width
        {
            get { return "thumbnail_30_width"; }
        }

        public static string Thumbnail30Height
        {
            get { return "thumbnail_30_height"; }
        }

        public static string Thumbnail110Url
        {
            get { return "thumbnail_110_url"; }
        }

        public static string Thumbnail110Width
        {
            get { return "thumbnail_110_width"; }
        }

        public static string Thumbnail110Height
        {
            get { return "thumbnail_110_height"; }
        }

        public static string Thumbnail400Url
        {
            get { return "thumbnail_400_url"; }
        }

        public static string Thumbnail400Width
        {
            get { return "thumbnail_400_width"; }
        }

        public static string Thumbnail400Height
        {
            get { return "thumbnail_400_height"; }
        }

        public static string FlvUrl
        {
            get { return "flv_url"; }
        }

        public static string MediaTypeId
        {
            get { return "media_type_id"; }
        }

        /// <summary>
        /// FromEntityColumns checks Cat2 and Cat2Hierarchy before Cat1 and Cat1Hierarchy. When both
        /// pairs are requested, the cat2 names come before the cat1 names in the array.
        /// </summary>
        public static string Cat1
        {
            get { return "cat1"; }
        }

        public static string Cat1Hierarchy
        {
            get { return "cat1_hierarchy"; }
        }

        public static string Cat2
        {
            get { return "cat2"; }
        }

        public static string Cat2Hierarchy
        {
            get { return "cat2_hierarchy"; }
        }

        /// <summary>
        /// This is the same string as SearchResultsOrder.NbViews, so the column name and the sort
        /// key for views are identical. NbDownloads below likewise matches its sort key.
        /// </summary>
        public static string NbViews
        {
            get { return "nb_views"; }
        }

        public static string NbDownloads
        {
            get { return "nb_downloads"; }
        }

        public static string CreationDate
        {
            get { return "creation_date"; }
        }

        public static string Keywords
        {
            get { return "keywords"; }
        }

        public static string Licenses
        {
            get { return "licenses"; }
        }

        public static string AvailableForSubscription
        {
            get { return "available_for_subscription"; }
        }
    }
}
