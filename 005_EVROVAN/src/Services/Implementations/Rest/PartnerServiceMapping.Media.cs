/*
 * Private static helpers of PartnerServiceMapping that set up AutoMapper member mappings, reading
 * fields of a parsed JsonObject into media, category, license and user entities. Most helpers take
 * the member configuration options and register either a MapFrom expression or a ResolveUsing
 * lambda. Most resolvers return null when their source key is missing, so the destination member
 * ends up null rather than a made-up value. Nested lists go back through the static Mapper, so
 * maps from JsonObject to Media, Category, License and LicenseDetail must be registered there
 * before these resolvers run.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using AutoMapper;
using EVROVAN.Entities;
using EVROVAN.Json;
using EVROVAN.Utilities;

namespace EVROVAN.Services.Implementations.Rest
{
    internal sealed partial class PartnerServiceMapping
    {
        private static IEnumerable<Media> MapMediaList(IEnumerable<JsonObject> items)
        {
            // Select is deferred: each item is mapped only when the result is enumerated, and
            // mapped again on every new enumeration.
            return items.Select(item => Mapper.Map<JsonObject, Media>(item));
        }

        private static void MapKeywords(IMemberConfigurationExpression<JsonObject> options)
        {
            // keywords arrives in two shapes, a single comma-separated string or a list of objects
            // that each carry a "name", and both become a sequence of strings.
            options.ResolveUsing(json =>
            {
                if (json.ContainsKey("keywords"))
                {
                    var value = json["keywords"];
                    if (value is string)
                    {
                        var text = (string) value;
                        // Split keeps surrounding spaces and empty pieces: "sea, sun," gives
                        // "sea", " sun" and "".
                        return text.Split(',');
                    }
                    if (value is IEnumerable<JsonObject>)
                    {
                        var keywords = (IEnumerable<JsonObject>) value;
                        // A keyword object with no "name" yields a null entry rather than being
                        // skipped.
                        return keywords.Select(keyword => keyword.GetValue<string>("name", null));
                    }
                    // A present keywords value of any other type gives null, the same result as a
                    // missing key.
                    return null;
                }
                return null;
            });
        }

        private static void MapHasReleases(IMemberConfigurationExpression<JsonObject> options)
        {
            options.ResolveUsing(json =>
            {
                // -1 marks a missing key, so a missing flag gives null while 0 gives false and any
                // other number, such as 2, gives true; a stored -1 also reads as missing.
                var flag = json.GetValue("has_releases", -1);
                if (flag != -1)
                {
                    return flag != 0;
                }
                return null;
            });
        }

        private static void MapAvailableForSubscription(IMemberConfigurationExpression<JsonObject> options)
        {
            options.ResolveUsing(json =>
            {
                var flag = json.GetValue("available_for_subscription", -1);
                if (flag != -1)
                {
                    return flag != 0;
                }
                return null;
            });
        }

        private static void MapMediaHeight(IMemberConfigurationExpression<JsonObject> options)
        {
            options.ResolveUsing(json =>
            {
                var height = json.GetValue("height", -1);
                // Only positive sizes are kept: a missing height (default -1) and a height of 0
                // both give null.
                if (height > 0)
                    return height;
                return null;
            });
        }

        private static void MapMediaWidth(IMemberConfigurationExpression<JsonObject> options)
        {
            options.ResolveUsing(json =>
            {
                var width = json.GetValue("width", -1);
                // Same rule as the height: 0, negatives and a missing width all give null.
                if (width > 0)
                    return width;
                return null;
            });
        }

        private static void MapCountry(IMemberConfigurationExpression<JsonObject> options)
        {
            options.ResolveUsing(json =>
            {
                // A Country is built as soon as this check passes, so a missing country_id leaves
                // Id at the -1 default and a missing country_name leaves Name null.
                if (json.ContainsOneOfKey(new[] { "country_id", "country_name" }))
                {
                    var id = json.GetValue("country_id", -1);
                    var name = json.GetValue<string>("country_name", null);
                    return new Country
                    {
                        Id = id,
                        Name = name
                    };
                }
                return null;
            });
        }

        private static void MapRepresentativeSubCategories(IMemberConfigurationExpression<JsonObject> options)
        {
            options.ResolveUsing(json =>
            {
                // cat1_hierarchy is read once for the null check and again for the mapping; each
                // element goes through the JsonObject to Category map, deferred until the result
                // is enumerated.
                if (json.GetValue<IEnumerable<JsonObject>>("cat1_hierarchy", null) != null)
                {
                    return json.GetValue<IEnumerable<JsonObject>>("cat1_hierarchy", null)
                        .Select(item => Mapper.Map<JsonObject, Category>(item));
                }
                return null;
            });
        }

        private static void MapConceptualSubCategories(IMemberConfigurationExpression<JsonObject> options)
        {
            options.ResolveUsing(json =>
            {
                // Same scheme as the representative categories, reading cat2_hierarchy instead of
                // cat1_hierarchy.
                if (json.GetValue<IEnumerable<JsonObject>>("cat2_hierarchy", null) != null)
                {
                    return json.GetValue<IEnumerable<JsonObject>>("cat2_hierarchy", null)
                        .Select(item => Mapper.Map<JsonObject, Category>(item));
                }
                return null;
            });
        }

        private static void MapCreationDate(IMemberConfigurationExpression<JsonObject> options)
        {
            options.ResolveUsing(json =>
            {
                if (json.ContainsKey("creation_date"))
                {
                    var text = json.GetValue<string>("creation_date", null);
                    // Anything after the first '.' is dropped: "2014-3-05 12:00:00.123" leaves
                    // "2014-3-05 12:00:00" for the parse.
                    var parts = text.Split('.');
                    // "M" accepts a one- or two-digit month but "dd" needs a two-digit day; text
                    // in any other layout makes ParseExact throw FormatException, and the result
                    // has DateTimeKind.Unspecified.
                    return DateTime.ParseExact(parts[0], "yyyy-M-dd HH:mm:ss", CultureInfo.InvariantCulture);
                }
                return null;
            });
        }

        private static void MapDownloads(IMemberConfigurationExpression<JsonObject> options)
        {
            options.ResolveUsing(json =>
            {
                // Key presence decides the result: a missing count maps to null, not 0.
                if (json.ContainsKey("nb_downloads"))
                    return json.GetValue("nb_downloads", 0);
                return null;
            });
        }

        private static void MapViews(IMemberConfigurationExpression<JsonObject> options)
        {
            options.ResolveUsing(json =>
            {
                if (json.ContainsKey("nb_views"))
                    return json.GetValue("nb_views", 0);
                return null;
            });
        }

        private static void MapAffiliationLink(IMemberConfigurationExpression<JsonObject> options)
        {
            // No presence check here: a missing affiliation_link hands null to ClearHtml.
            options.MapFrom(json => WebHelper.ClearHtml(json.GetValue<string>("affiliation_link", null)));
        }

        private static void MapThumbnail400(IMemberConfigurationExpression<JsonObject> options)
        {
            options.ResolveUsing(json =>
            {
                // The Image is built when this check passes; a size that is absent stays -1, and
                // an absent URL hands null to ClearHtml.
                if (json.ContainsOneOfKey(new[] { "thumbnail_400_url", "thumbnail_400_height", "thumbnail_400_width" }))
                {
                    return new Image
                    {
                        Height = json.GetValue("thumbnail_400_height", -1),
                        Url = WebHelper.ClearHtml(json.GetValue<string>("thumbnail_400_url", null)),
                        Width = json.GetValue("thumbnail_400_width", -1)
                    };
                }
                return null;
            });
        }

        private static void MapThumbnail30(IMemberConfigurationExpression<JsonObject> options)
        {
            options.ResolveUsing(json =>
            {
                // Same construction as the 400 thumbnail, using the thumbnail_30_ keys.
                if (json.ContainsOneOfKey(new[] { "thumbnail_30_url", "thumbnail_30_height", "thumbnail_30_width" }))
                {
                    return new Image
                    {
                        Height = json.GetValue("thumbnail_30_height", -1),
                        Url = WebHelper.ClearHtml(json.GetValue<string>("thumbnail_30_url", null)),
                        Width = json.GetValue("thumbnail_30_width", -1)
                    };
                }
                return null;
            });
        }

        private static void MapThumbnail110(IMemberConfigurationExpression<JsonObject> options)
        {
            options.ResolveUsing(json =>
            {
                // Same construction as the 400 thumbnail, using the thumbnail_110_ keys.
                if (json.ContainsOneOfKey(new[] { "thumbnail_110_url", "thumbnail_110_height", "thumbnail_110_width" }))
                {
                    return new Image
                    {
                        Height = json.GetValue("thumbnail_110_height", -1),
                        Url = WebHelper.ClearHtml(json.GetValue<string>("thumbnail_110_url", null)),
                        Width = json.GetValue("thumbnail_110_width", -1)
                    };
                }
                return null;
            });
        }

        private static void MapThumbnail(IMemberConfigurationExpression<JsonObject> options)
        {
            options.ResolveUsing(json =>
            {
                // Unlike the sized thumbnails, the default thumbnail also carries an HTML tag,
                // which is passed through ClearHtml like the URL.
                if (json.ContainsOneOfKey(new[] { "thumbnail_url", "thumbnail_height", "thumbnail_html_tag", "thumbnail_width" }))
                {
                    return new Image
                    {
                        Height = json.GetValue("thumbnail_height", -1),
                        HtmlTag = WebHelper.ClearHtml(json.GetValue<string>("thumbnail_html_tag", null)),
                        Url = WebHelper.ClearHtml(json.GetValue<string>("thumbnail_url", null)),
                        Width = json.GetValue("thumbnail_width", -1)
                    };
                }
                return null;
            });
        }

        private static void MapMediaTypeId(IMemberConfigurationExpression<JsonObject> options)
        {
            options.ResolveUsing(json =>
            {
                // A missing media_type_id gives null, so a missing type can be told apart from a
                // type of 0.
                if (json.ContainsKey("media_type_id"))
                    return json.GetValue("media_type_id", 0);

                return null;
            });
        }

        private static void MapMediaLicenses(IMemberConfigurationExpression<JsonObject> options)
        {
            options.ResolveUsing(json =>
            {
                if (json.GetValue<IEnumerable<JsonObject>>("licenses", null) != null)
                {
                    // ToList makes the License objects concrete; with a deferred Select, every
                    // enumeration would build fresh licenses and lose the Detail set in the loop
                    // below.
                    var licenses = json.GetValue<IEnumerable<JsonObject>>("licenses", null)
                        .Select(item => Mapper.Map<JsonObject, License>(item))
                        .ToList();

                    if (json.ContainsKey("licenses_details"))
                    {
                        var details = json.GetValue<JsonObject>("licenses_details", null);

                        foreach (var license in licenses)
                        {
                            // licenses_details is keyed by license name; a license with no
                            // matching entry keeps its Detail unset.
                            var detail = details.GetValue<JsonObject>(license.Name, null);

                            if (detail != null)
                                license.Detail = Mapper.Map<JsonObject, LicenseDetail>(detail);
                        }
                    }

                    return licenses;
                }
                return null;
            });
        }

        private static void MapCreator(IMemberConfigurationExpression<JsonObject> options)
        {
            // Unlike the other resolvers, this one never returns null: a User is created even when
            // both creator fields are missing.
            options.ResolveUsing(json => ParseCreator(json));
        }

        private static User ParseCreator(JsonObject json)
        {
            // Missing fields fall back to Id 0 and Name null.
            return new User
            {
                Id = json.GetValue("creator_id", 0),
                Name = json.GetValue<string>("creator_name", null)
            };
        }

        private static void MapTitle(IMemberConfigurationExpression<JsonObject> options)
        {
            options.MapFrom(json => json.GetValue<string>("title", null));
        }

        private static void MapMediaId(IMemberConfigurationExpression<JsonObject> options)
        {
            // A missing id maps to 0.
            options.MapFrom(json => json.GetValue("id", 0));
        }

        private static IEnumerable<License> MapLicenses(JsonObject json)
        {
            // Every value of the object that is itself a JsonObject becomes a License, in the
            // order Values yields them; values of other types are skipped, and mapping is deferred
            // until enumeration.
            return json.Values.OfType<JsonObject>().Select(item => Mapper.Map<JsonObject, License>(item));
        }

        private static void MapPrice(IMemberConfigurationExpression<JsonObject> options)
        {
            options.MapFrom(json => json.GetValue("price", 0));
        }

        private static void MapLicenseName(IMemberConfigurationExpression<JsonObject> options)
        {
            options.MapFrom(json => json.GetValue<string>("name", null));
        }

        private static void ResolveWidth(IMemberConfigurationExpression<JsonObject> options)
        {
            options.ResolveUsing(json =>
            {
                // Width arrives as text; a missing width passes null to double.Parse, which throws
                // ArgumentNullException and fails the mapping.
                var width = json.GetValue<string>("width", null);
                // The invariant culture reads "12.5" as 12.5, and because its default style allows
                // thousands separators, "1,5" reads as 15.
                return double.Parse(width, CultureInfo.InvariantCulture);
            });
        }

        private static void ResolveRatio(IMemberConfigurationExpression<JsonObject> options)
        {
            // All of the ratio work is left to ParseRatio.
            options.ResolveUsing(json => ParseRatio(json));
        }
    }
}
