/*
 * Turns loosely typed JSON objects from a partner REST service into Category, Tag, Gallery, Color
 * and Country entities. Each collection method takes the object values of a JSON container and
 * passes each one to the static AutoMapper Mapper. The member methods supply per-property rules,
 * in AutoMapper's member-option form, that read one named key with a fallback value. Gallery type
 * and thumbnail need branching, so they use resolver functions instead of a single key read.
 */
using AutoMapper;
using EVROVAN.Entities;
using EVROVAN.Json;
using EVROVAN.Utilities;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace EVROVAN.Services.Implementations.Rest
{

    internal sealed partial class PartnerServiceMapping
    {
        private static IEnumerable<Category> MapCategories(JsonObject source)
        {
            // The container's keys are dropped, and only values that are JsonObject are mapped;
            // other value kinds are skipped. Select is deferred, so each Mapper call runs only
            // when the caller enumerates the result, and an empty container yields an empty
            // sequence.
            return source.Values.OfType<JsonObject>().Select(MapCategory);
        }

        private static Category MapCategory(JsonObject item)
        {
            return Mapper.Map<JsonObject, Category>(item);
        }

        private static void MapCategorySubCategoryCount(IMemberConfigurationExpression<JsonObject> option)
        {
            // A missing key falls back to 0, so an absent count cannot be told apart from a real
            // zero.
            option.MapFrom(a => a.GetValue<int>("nb_sub_categories", 0));
        }

        private static void MapCategoryName(IMemberConfigurationExpression<JsonObject> option)
        {
            option.MapFrom(a => a.GetValue<string>("name", null));
        }

        private static void MapCategoryId(IMemberConfigurationExpression<JsonObject> option)
        {
            option.MapFrom(a => a.GetValue<int>("id", 0));
        }

        private static IEnumerable<Tag> MapTags(JsonObject source)
        {
            return source.Values.OfType<JsonObject>().Select(MapTag);
        }

        private static Tag MapTag(JsonObject item)
        {
            return Mapper.Map<JsonObject, Tag>(item);
        }

        private static void MapTagPopularity(IMemberConfigurationExpression<JsonObject> option)
        {
            option.MapFrom(a => a.GetValue<int>("popularity", 0));
        }

        private static void MapTagName(IMemberConfigurationExpression<JsonObject> option)
        {
            option.MapFrom(a => a.GetValue<string>("name", null));
        }

        private static IEnumerable<Gallery> MapGalleries(JsonObject source)
        {
            return source.Values.OfType<JsonObject>().Select(MapGallery);
        }

        private static Gallery MapGallery(JsonObject item)
        {
            return Mapper.Map<JsonObject, Gallery>(item);
        }

        private static void MapGalleryType(IMemberConfigurationExpression<JsonObject> option)
        {
            // The resolver returns object, so it can give either a boxed GalleryType or, for the
            // thumbnail, null.
            option.ResolveUsing(new Func<JsonObject, object>(ResolveGalleryType));
        }

        private static object ResolveGalleryType(JsonObject source)
        {
            // Without this check, a missing "state" would read as the fallback 0 and become
            // Public. With it, a missing key gives Unknown.
            if (source.ContainsKey("state"))
            {
                // Only 0 and 1 are recognised: state 1 gives Private, while any other value, for
                // example 2 or -1, falls through to Unknown.
                switch (source.GetValue<int>("state", 0))
                {
                    case 0:
                        return GalleryType.Public;
                    case 1:
                        return GalleryType.Private;
                }
            }
            return GalleryType.Unknown;
        }

        private static void MapGalleryThumbnail(IMemberConfigurationExpression<JsonObject> option)
        {
            option.ResolveUsing(new Func<JsonObject, object>(ResolveGalleryThumbnail));
        }

        private static object ResolveGalleryThumbnail(JsonObject source)
        {
            string[] keys = new string[]
            {
                "thumbnail_height",
                "thumbnail_html_tag",
                "thumbnail_url",
                "thumbnail_width"
            };
            // The thumbnail is built if at least one of the four keys is present; any keys still
            // missing take their fallbacks. For example, with only "thumbnail_url" present, Height
            // and Width are 0. If none of the keys are present, the result is null rather than an
            // empty Image.
            if (source.ContainsOneOfKey(keys))
            {
                Image thumbnail = new Image();
                thumbnail.Height = source.GetValue<int>("thumbnail_height", 0);
                // Only the two string fields pass through WebHelper.ClearHtml; the numeric sizes
                // are stored as read.
                thumbnail.HtmlTag = WebHelper.ClearHtml(source.GetValue<string>("thumbnail_html_tag", null));
                thumbnail.Url = WebHelper.ClearHtml(source.GetValue<string>("thumbnail_url", null));
                thumbnail.Width = source.GetValue<int>("thumbnail_width", 0);
                return thumbnail;
            }
            return null;
        }

        private static void MapGalleryMediaCount(IMemberConfigurationExpression<JsonObject> option)
        {
            option.MapFrom(a => a.GetValue<int>("nb_media", 0));
        }

        private static void MapGalleryName(IMemberConfigurationExpression<JsonObject> option)
        {
            option.MapFrom(a => a.GetValue<string>("name", null));
        }

        private static void MapGalleryId(IMemberConfigurationExpression<JsonObject> option)
        {
            // Gallery ids are read as strings, as are Country ids, while Category and Color ids
            // are read as ints with a fallback of 0.
            option.MapFrom(a => a.GetValue<string>("id", null));
        }

        private static IEnumerable<Color> MapColors(JsonObject source)
        {
            // Unlike the other collection methods, this one reads its items from the "colors"
            // child rather than from the object itself.
            JsonObject colors = source.GetValue<JsonObject>("colors", null);
            if (colors != null)
            {
                return colors.Values.OfType<JsonObject>().Select(MapColor);
            }
            // A missing "colors" key gives null, not an empty sequence, so callers must check for
            // null before enumerating.
            return null;
        }

        private static Color MapColor(JsonObject item)
        {
            return Mapper.Map<JsonObject, Color>(item);
        }

        private static void MapColorName(IMemberConfigurationExpression<JsonObject> option)
        {
            option.MapFrom(a => a.GetValue<string>("name", null));
        }

        private static void MapColorId(IMemberConfigurationExpression<JsonObject> option)
        {
            option.MapFrom(a => a.GetValue<int>("id", 0));
        }

        private static IEnumerable<Country> MapCountries(JsonObject source)
        {
            return source.Values.OfType<JsonObject>().Select(MapCountry);
        }

        private static Country MapCountry(JsonObject item)
        {
            return Mapper.Map<JsonObject, Country>(item);
        }

        private static void MapCountryName(IMemberConfigurationExpression<JsonObject> option)
        {
            option.MapFrom(a => a.GetValue<string>("name", null));
        }

        private static void MapCountryId(IMemberConfigurationExpression<JsonObject> option)
        {
            option.MapFrom(a => a.GetValue<string>("id", null));
        }
    }
}
