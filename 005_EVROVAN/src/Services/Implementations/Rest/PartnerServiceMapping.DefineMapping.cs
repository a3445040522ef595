/*
 * Registers AutoMapper conversions from parsed JSON objects, and from tuples that carry JSON
 * together with a statistics type and time range, into the partner service's entity types. For
 * each entity, a single-object map ignores the listed members, so AutoMapper does not try to fill
 * them by matching names. Most entities also get a collection map whose conversion delegates to
 * the GetFrom overloads of this partial class. The maps live in the static Mapper configuration,
 * so DefineMapping has to run before any Mapper.Map call that uses one of these type pairs.
 */
namespace EVROVAN.Services.Implementations.Rest
{
    using System;
    using System.Collections.Generic;
    using AutoMapper;
    using EVROVAN.Entities;
    using EVROVAN.Json;

    internal sealed partial class PartnerServiceMapping
    {
        /// <summary>
        /// Adds every map to the process-wide static Mapper rather than to an instance, so all
        /// callers of Mapper share the result.
        /// </summary>
        internal static void DefineMapping()
        {
            // A single JSON object converts to a sequence by wrapping the GetFrom result in a
            // one-element array, so the sequence always holds exactly one item. The same pattern
            // repeats for tags, galleries, colors, countries, licenses, images, home images and
            // gallery themes.
            Mapper.CreateMap<JsonObject, IEnumerable<Category>>().ConvertUsing(o => new[] { GetFrom(o) });
            // Id, Name and NumberOfSubCategory are ignored, so a plain Mapper.Map from JSON leaves
            // them as the Category type initialises them.
            Mapper.CreateMap<JsonObject, Category>().ForMember(a => a.Id, c => c.Ignore()).ForMember(a => a.Name, c => c.Ignore()).ForMember(a => a.NumberOfSubCategory, c => c.Ignore());
            Mapper.CreateMap<JsonObject, IEnumerable<Tag>>().ConvertUsing(o => new[] { GetFrom(o) });
            Mapper.CreateMap<JsonObject, Tag>().ForMember(a => a.Name, c => c.Ignore()).ForMember(a => a.Popularity, c => c.Ignore());
            Mapper.CreateMap<JsonObject, IEnumerable<Gallery>>().ConvertUsing(o => new[] { GetFrom(o) });
            Mapper.CreateMap<JsonObject, Gallery>().ForMember(a => a.Id, c => c.Ignore()).ForMember(a => a.Name, c => c.Ignore()).ForMember(a => a.NumberOfImages, c => c.Ignore()).ForMember(a => a.Thumbnail, c => c.Ignore()).ForMember(a => a.Type, c => c.Ignore());
            Mapper.CreateMap<JsonObject, IEnumerable<Color>>().ConvertUsing(o => new[] { GetFrom(o) });
            Mapper.CreateMap<JsonObject, Color>().ForMember(a => a.Id, c => c.Ignore()).ForMember(a => a.Name, c => c.Ignore());
            Mapper.CreateMap<JsonObject, IEnumerable<Country>>().ConvertUsing(o => new[] { GetFrom(o) });
            Mapper.CreateMap<JsonObject, Country>().ForMember(a => a.Id, c => c.Ignore()).ForMember(a => a.Name, c => c.Ignore());
            // Media is the only map in this method whose source is a sequence of JSON objects; the
            // GetFrom method group is passed directly, so the whole sequence is converted in one
            // call instead of being wrapped as a single item.
            Mapper.CreateMap<IEnumerable<JsonObject>, IEnumerable<Media>>().ConvertUsing(GetFrom);
            Mapper.CreateMap<JsonObject, Media>().ForMember(a => a.Id, c => c.Ignore()).ForMember(a => a.Name, c => c.Ignore()).ForMember(a => a.Creator, c => c.Ignore()).ForMember(a => a.Licenses, c => c.Ignore()).ForMember(a => a.MediaTypeId, c => c.Ignore()).ForMember(a => a.Thumbnail, c => c.Ignore()).ForMember(a => a.Thumbnail110, c => c.Ignore()).ForMember(a => a.Thumbnail30, c => c.Ignore()).ForMember(a => a.Thumbnail400, c => c.Ignore()).ForMember(a => a.AffiliationLink, c => c.Ignore()).ForMember(a => a.Views, c => c.Ignore()).ForMember(a => a.Downloads, c => c.Ignore()).ForMember(a => a.CreationDate, c => c.Ignore()).ForMember(a => a.ConceptualCategory, c => c.Ignore()).ForMember(a => a.RepresentativeCategory, c => c.Ignore()).ForMember(a => a.ConceptualSubCategories, c => c.Ignore()).ForMember(a => a.RepresentativeSubCategories, c => c.Ignore()).ForMember(a => a.Country, c => c.Ignore()).ForMember(a => a.Width, c => c.Ignore()).ForMember(a => a.Height, c => c.Ignore()).ForMember(a => a.AvailableForSubscription, c => c.Ignore()).ForMember(a => a.HasReleases, c => c.Ignore()).ForMember(a => a.Keywords, c => c.Ignore());
            Mapper.CreateMap<JsonObject, IEnumerable<License>>().ConvertUsing(o => new[] { GetFrom(o) });
            Mapper.CreateMap<JsonObject, License>().ForMember(a => a.Name, c => c.Ignore()).ForMember(a => a.Price, c => c.Ignore());
            // LicenseDetail gets a single-object map only; no sequence conversion is registered
            // for it here.
            Mapper.CreateMap<JsonObject, LicenseDetail>().ForMember(a => a.DisplayAbbreviation, c => c.Ignore()).ForMember(a => a.DisplayAbbreviationLocal, c => c.Ignore()).ForMember(a => a.Dpi, c => c.Ignore()).ForMember(a => a.Height, c => c.Ignore()).ForMember(a => a.Phrase, c => c.Ignore()).ForMember(a => a.Ratio, c => c.Ignore()).ForMember(a => a.Width, c => c.Ignore());
            Mapper.CreateMap<JsonObject, IEnumerable<Image>>().ConvertUsing(o => new[] { GetFrom(o) });
            Mapper.CreateMap<JsonObject, Image>().ForMember(a => a.Url, c => c.Ignore()).ForMember(a => a.Height, c => c.Ignore()).ForMember(a => a.Width, c => c.Ignore()).ForMember(a => a.HtmlTag, c => c.Ignore());
            Mapper.CreateMap<JsonObject, IEnumerable<HomeImage>>().ConvertUsing(o => new[] { GetFrom(o) });
            Mapper.CreateMap<JsonObject, HomeImage>().ForMember(a => a.Src, c => c.Ignore()).ForMember(a => a.Url, c => c.Ignore()).ForMember(a => a.Id, c => c.Ignore());
            // UserData and UserStats on the next line also have single-object maps only, with the
            // listed members ignored.
            Mapper.CreateMap<JsonObject, UserData>().ForMember(a => a.CreditValue, c => c.Ignore()).ForMember(a => a.Currency, c => c.Ignore()).ForMember(a => a.HasSubscription, c => c.Ignore()).ForMember(a => a.Id, c => c.Ignore()).ForMember(a => a.Language, c => c.Ignore()).ForMember(a => a.LastName, c => c.Ignore()).ForMember(a => a.Name, c => c.Ignore()).ForMember(a => a.NumberOfCredits, c => c.Ignore()).ForMember(a => a.NumberOfCreditsLocalized, c => c.Ignore()).ForMember(a => a.PreferredVideoFormat, c => c.Ignore());
            Mapper.CreateMap<JsonObject, UserStats>().ForMember(a => a.MediaAccepted, c => c.Ignore()).ForMember(a => a.MediaPurchased, c => c.Ignore()).ForMember(a => a.MediaSold, c => c.Ignore()).ForMember(a => a.MediaUploaded, c => c.Ignore()).ForMember(a => a.RankingAbsolute, c => c.Ignore()).ForMember(a => a.RankingRelative, c => c.Ignore());
            // The tuple source exposes only Item1, Item2 and Item3, so name matching would find
            // nothing for these members; ignoring them leaves the listed counters unset by this
            // map.
            Mapper.CreateMap<Tuple<JsonObject, UserStatsType, UserStatsTimeRange>, UserAdvancedStats>().ForMember(a => a.MemberBoughtPhotos, b => b.Ignore()).ForMember(a => a.MemberDownloadedPhotos, c => c.Ignore()).ForMember(a => a.MemberEarnedCredits, c => c.Ignore()).ForMember(a => a.MemberViewedPhotos, c => c.Ignore());
            Mapper.CreateMap<Tuple<JsonObject, UserStatsType, UserStatsTimeRange>, UserAdvancedStatsData>().ForMember(a => a.ToBeGenerated, c => c.Ignore()).ForMember(a => a.Details, c => c.Ignore());
            // The detail list uses a converter type rather than a lambda, and AutoMapper creates
            // an instance of JsonObjectToEnumerableDetailsConverter to do the conversion from the
            // same tuple shape.
            Mapper.CreateMap<Tuple<JsonObject, UserStatsType, UserStatsTimeRange>, IEnumerable<UserAdvancedStatsDetail>>().ConvertUsing<JsonObjectToEnumerableDetailsConverter>();

            Mapper.CreateMap<JsonObject, IEnumerable<GalleryTheme>>().ConvertUsing(o => new[] { GetFrom(o) });
            // Galleries is ignored along with the other listed members, so the Gallery maps above
            // are not applied to a theme's galleries through this map.
            Mapper.CreateMap<JsonObject, GalleryTheme>().ForMember(a => a.Id, c => c.Ignore()).ForMember(a => a.Name, c => c.Ignore()).ForMember(a => a.Thumbnail, c => c.Ignore()).ForMember(a => a.Galleries, c => c.Ignore());
        }
    }
}
