/*
 * Provides helpers for the partner mapping class that turn JsonObject fields into destination
 * member values for AutoMapper configuration. Map* methods bind a member to a lambda that reads
 * one key. Resolve* methods pass a Parse* function to ResolveUsing, and those functions convert
 * strings to doubles using the invariant culture. MapImages and MapHomeImages map each nested
 * JsonObject through the static Mapper, so the JsonObject-to-Image and JsonObject-to-HomeImage
 * maps must be configured before they are enumerated.
 */
namespace EVROVAN.Services.Implementations.Rest
{
	using EVROVAN.Entities;
	using EVROVAN.Json;
	using AutoMapper;
	using System;
	using System.Collections.Generic;
	using System.Linq;
	using EVROVAN.Utilities;
	using System.Globalization;

	sealed partial class PartnerServiceMapping
	{
		/// <summary>
		/// Parses with the invariant culture, so "1.5" gives 1.5 under any thread culture. If
		/// "ratio" comes back null, double.Parse throws instead of returning a default.
		/// </summary>
		private static object ParseRatio(JsonObject json)
		{
			string value = json.GetValue<string>("ratio", null);
			return double.Parse(value, CultureInfo.InvariantCulture);
		}

		private static void MapPhrase(IMemberConfigurationExpression<JsonObject> member)
		{
			member.MapFrom(m => m.GetValue<string>("phrase", null));
		}

		private static void ResolveHeight(IMemberConfigurationExpression<JsonObject> member)
		{
			member.ResolveUsing(ParseHeight);
		}

		/// <summary>
		/// Reads "height" as a string parsed to double, while MapHeight reads the same key as an
		/// int with a default of 0.
		/// </summary>
		private static object ParseHeight(JsonObject json)
		{
			string value = json.GetValue<string>("height", null);
			return double.Parse(value, CultureInfo.InvariantCulture);
		}

		private static void ResolveDpi(IMemberConfigurationExpression<JsonObject> member)
		{
			member.ResolveUsing(ParseDpi);
		}

		/// <summary>
		/// Returns the boxed int only when "dpi" is present and null otherwise. MapWidth and
		/// MapHeight instead fall back to 0.
		/// </summary>
		private static object ParseDpi(JsonObject json)
		{
			if (json.ContainsKey("dpi"))
				return json.GetValue<int>("dpi",default(int));
			else
				return null;
		}

		private static void MapDimensionsLocal(IMemberConfigurationExpression<JsonObject> member)
		{
			member.MapFrom(m => m.GetValue<string>("dimensions_local", null));
		}

		private static void MapDimensions(IMemberConfigurationExpression<JsonObject> member)
		{
			member.MapFrom(m => m.GetValue<string>("dimensions", null));
		}
		private static IEnumerable<Image> MapImages(JsonObject json)
		{
			// OfType skips values that are not JsonObject. The query is lazy, so every enumeration
			// maps the images again.
			return from c in json.Values.OfType<JsonObject>() select MapImage(c);
		}

		private static Image MapImage(JsonObject json)
		{
			return Mapper.Map<JsonObject, Image>(json);
		}

		private static void MapHtmlTag(IMemberConfigurationExpression<JsonObject> member)
		{
			member.MapFrom(m => m.GetValue<string>("htmltag", null));
		}

		private static void MapWidth(IMemberConfigurationExpression<JsonObject> member)
		{
			member.MapFrom(m => m.GetValue<int>("width", 0));
		}

		private static void MapHeight(IMemberConfigurationExpression<JsonObject> member)
		{
			member.MapFrom(m => m.GetValue<int>("height", 0));
		}

		private static void MapUrl(IMemberConfigurationExpression<JsonObject> member)
		{
			// The raw "url" value goes through WebHelper.ClearHtml before it is assigned.
			// MapHomeImageUrl and MapSource follow the same pattern.
			member.MapFrom(m => WebHelper.ClearHtml(m.GetValue<string>("url", null)));
		}
		private static IEnumerable<HomeImage> MapHomeImages(JsonObject json)
		{
			return from c in json.Values.OfType<JsonObject>() select MapHomeImage(c);
		}
		private static HomeImage MapHomeImage(JsonObject json)
		{
			return Mapper.Map<JsonObject, HomeImage>(json);
		}

		private static void MapId(IMemberConfigurationExpression<JsonObject> member)
		{
			member.MapFrom(m => m.GetValue<int>("id", default(int)));
		}

		private static void MapHomeImageUrl(IMemberConfigurationExpression<JsonObject> member)
		{
			member.MapFrom(m => WebHelper.ClearHtml(m.GetValue<string>("url", null)));
		}

		private static void MapSource(IMemberConfigurationExpression<JsonObject> member)
		{
			member.MapFrom(m => WebHelper.ClearHtml(m.GetValue<string>("src", null)));
		}

		private static void MapPreferredVideoFormat(IMemberConfigurationExpression<JsonObject> member)
		{
			member.MapFrom(m => m.GetValue<string>("preferred_video_format", null));
		}

		private static void ResolveLocalizedCredits(IMemberConfigurationExpression<JsonObject> member)
		{
			member.ResolveUsing(ParseLocalizedCredits);
		}

		private static object ParseLocalizedCredits(JsonObject json)
		{
			// Commas are replaced with dots before the invariant parse, so "12,5" becomes 12.5.
			var value = json.GetValue<string>("nb_credits_localized", null);
			value = value.Replace(",", ".");
			return double.Parse(value, CultureInfo.InvariantCulture);
		}

		private static void ResolveCredits(IMemberConfigurationExpression<JsonObject> member)
		{
			member.ResolveUsing(ParseCredits);
		}

		private static object ParseCredits(JsonObject json)
		{
			// Unlike the localized value, "nb_credits" is parsed as is, so it must already use a
			// dot as its decimal separator.
			string value = json.GetValue<string>("nb_credits", null);
			return double.Parse(value, CultureInfo.InvariantCulture);
		}

		private static void MapFirstName(IMemberConfigurationExpression<JsonObject> member)
		{
			member.MapFrom(m => m.GetValue<string>("firstname", null));
		}
	}
}
