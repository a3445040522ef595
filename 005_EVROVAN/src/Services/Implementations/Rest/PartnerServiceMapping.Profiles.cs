/*
 * Two AutoMapper profiles turn partner JsonObjects into user entities. The user profile reads flat
 * keys into User, building Language and Currency only when one of their keys is present. The stats
 * profile maps a tuple of JSON, requested stats type and time range to UserAdvancedStats, filling
 * only the members that match the requested type, or all four for SNAPSHOTS. Each filled member is
 * produced through the second map in the same profile via the static Mapper, so both maps must be
 * registered before any stats mapping runs.
 */
#region References

using EVROVAN.Json;
using EVROVAN.Entities;
using EVROVAN.Constants;

using System;
using System.Linq;
using System.Linq.Expressions;

using AutoMapper;
using System.Globalization;

#endregion

namespace EVROVAN.Services.Implementations.Rest
{
    internal sealed partial class PartnerServiceMapping
    {
        #region Mappers

        #region User

        /// <summary>
        /// Mapper from JsonObject to Entities.User
        /// </summary>
        public class JsonObjectToUserProfile : Profile
        {
            /// <summary>
            /// The name under which AutoMapper registers this profile's maps.
            /// </summary>
            public override string ProfileName
            {
                get { return "01_JsonObject_To_Entities.User"; }
            }

            /// <summary>
            /// AutoMapper calls Configure once, when the profile is added to its configuration; the
            /// maps exist only from then on.
            /// </summary>
            protected override void Configure()
            {
                this.CreateMap<JsonObject, User>()
                    .ForMember(x => x.LastName, a => a.MapFrom(o => o.GetValue<string>(JsonKeys.User.LAST_NAME, null)))
                    .ForMember(x => x.Language, a => a.ResolveUsing(o =>
                    {
                        // The Language is built when this check passes; a missing id falls back to
                        // 0 and a missing name to null.
                        if (o.ContainsOneOfKey(JsonKeys.User.LANGUAGE_ID, JsonKeys.User.LANGUAGE_NAME))
                            return new Language() { Id = o.GetValue(JsonKeys.User.LANGUAGE_ID, 0), Name = o.GetValue<string>(JsonKeys.User.LANGUAGE_NAME, null) };
                        return null;
                    }))
                    .ForMember(x => x.Id, a => a.MapFrom(o => o.GetValue(JsonKeys.User.ID, 0)))
                    .ForMember(x => x.HasSubscription, a => a.MapFrom(o => o.GetValue(JsonKeys.User.HAS_SUBSCRIPTION, false)))
                    .ForMember(x => x.Currency, a => a.ResolveUsing(o =>
                    {
                        // Currency is built only when a name or a symbol is present; otherwise it
                        // stays null.
                        if (o.ContainsOneOfKey(JsonKeys.User.CURRENCY_NAME, JsonKeys.User.CURRENCY_SIMBOL))
                        {
                            var symbol = o.GetValue<string>(JsonKeys.User.CURRENCY_SIMBOL, null);
                            var name = o.GetValue<string>(JsonKeys.User.CURRENCY_NAME, null);
                            return new Currency() { Simbol = symbol, Name = name };
                        }
                        return null;
                    }))
                    .ForMember(x => x.Credits, a => a.ResolveUsing(o =>
                    {
                        // Credits come as text: "12.5" parses to 12.5 under the invariant culture,
                        // and a missing value makes double.Parse throw ArgumentNullException.
                        var unresolvedCredits = o.GetValue<string>(JsonKeys.User.CREDIT_VALUE, null);
                        return double.Parse(unresolvedCredits, CultureInfo.InvariantCulture);
                    }))
                    .ForMember(x => x.RankingRelative, a => a.MapFrom(o => o.GetValue(JsonKeys.User.RANKING_RELATIVE, 0)))
                    .ForMember(x => x.RankingAbsolute, a => a.MapFrom(o => o.GetValue(JsonKeys.User.RANKING_ABSOLUTE, 0)))
                    .ForMember(x => x.ItemsUploaded, a => a.MapFrom(o => o.GetValue(JsonKeys.User.NUMBER_OF_MEDIA_UPLOADED, 0)))
                    .ForMember(x => x.ItemsSold, a => a.MapFrom(o => o.GetValue(JsonKeys.User.NUMBER_OF_MEDIA_SOLD, 0)))
                    .ForMember(x => x.ItemsPurchased, a => a.MapFrom(o => o.GetValue(JsonKeys.User.NUMBER_OF_MEDIA_PURCHASED, 0)))
                    .ForMember(x => x.ItemsAccepted, a => a.MapFrom(o => o.GetValue(JsonKeys.User.NUMBER_OF_MEDIA_ACCEPTED, 0)));
            }
        }

        #endregion

        #region UserAdvancedStatsData

        /// <summary>
        /// Mapper from JsonObject to Entities.UserAdvancedStatsData according to the requested stats
        /// </summary>
        public class JsonObjectToUserAdvancedStatsDataProfile : Profile
        {
            public override string ProfileName
            {
                get { return "02_JsonObject_To_Entities.UserAdvancedStatsData"; }
            }

            protected override void Configure()
            {
                // Each member below is filled only when the requested type (Item2) matches it, or
                // for SNAPSHOTS; for example, a CREDITS request fills CreditsEarned and leaves the
                // other three null.
                this.CreateMap<Tuple<JsonObject, UserStatsType, UserStatsTimeRange>, UserAdvancedStats>()
                    // Map Times Viewed
                    .ForMember(x => x.TimesViewed, a => a.ResolveUsing(o =>
                    {
                        switch (o.Item2)
                        {
                            // A snapshot response nests one object per statistic, so the
                            // sub-object under its key becomes Item1 of a new tuple; Item2 and
                            // Item3 are carried over so the data map sees the same request.
                            case UserStatsType.SNAPSHOTS: return Mapper.Map<Tuple<JsonObject, UserStatsType, UserStatsTimeRange>, UserAdvancedStatsData>(new Tuple<JsonObject, UserStatsType, UserStatsTimeRange>((JsonObject)o.Item1[JsonKeys.MemberStats.API_MEMBER_VIEWED_PHOTOS], o.Item2, o.Item3));
                            // For a single-statistic request the whole response already is that
                            // statistic, so the tuple is mapped unchanged.
                            case UserStatsType.TIMES_VIEWED: return Mapper.Map<Tuple<JsonObject, UserStatsType, UserStatsTimeRange>, UserAdvancedStatsData>(o);
                            default: return null;
                        }
                    }))
                    // Map Credits Earned
                    .ForMember(x => x.CreditsEarned, a => a.ResolveUsing(o =>
                    {
                        switch (o.Item2)
                        {
                            // Same scheme as TimesViewed: the earned-credits sub-object for
                            // snapshots, the whole response for a CREDITS request.
                            case UserStatsType.SNAPSHOTS: return Mapper.Map<Tuple<JsonObject, UserStatsType, UserStatsTimeRange>, UserAdvancedStatsData>(new Tuple<JsonObject, UserStatsType, UserStatsTimeRange>((JsonObject)o.Item1[JsonKeys.MemberStats.API_MEMBER_EARNED_CREDITS], o.Item2, o.Item3));
                            case UserStatsType.CREDITS: return Mapper.Map<Tuple<JsonObject, UserStatsType, UserStatsTimeRange>, UserAdvancedStatsData>(o);
                            default: return null;
                        }
                    }))
                    // Map Times Downloaded
                    .ForMember(x => x.TimesDownloaded, a => a.ResolveUsing(o =>
                    {
                        switch (o.Item2)
                        {
                            // Same scheme as TimesViewed, using the downloaded-photos sub-object
                            // for snapshots.
                            case UserStatsType.SNAPSHOTS: return Mapper.Map<Tuple<JsonObject, UserStatsType, UserStatsTimeRange>, UserAdvancedStatsData>(new Tuple<JsonObject, UserStatsType, UserStatsTimeRange>((JsonObject)o.Item1[JsonKeys.MemberStats.API_MEMBER_DOWNLOADED_PHOTOS], o.Item2, o.Item3));
                            case UserStatsType.TIMES_DOWNLOADED: return Mapper.Map<Tuple<JsonObject, UserStatsType, UserStatsTimeRange>, UserAdvancedStatsData>(o);
                            default: return null;
                        }
                    }))
                    // Map Credits Spent
                    .ForMember(x => x.CreditsSpent, a => a.ResolveUsing(o =>
                    {
                        switch (o.Item2)
                        {
                            // Same scheme as TimesViewed, using the bought-photos sub-object; a
                            // PURCHASES request maps the whole response.
                            case UserStatsType.SNAPSHOTS: return Mapper.Map<Tuple<JsonObject, UserStatsType, UserStatsTimeRange>, UserAdvancedStatsData>(new Tuple<JsonObject, UserStatsType, UserStatsTimeRange>((JsonObject)o.Item1[JsonKeys.MemberStats.API_MEMBER_BOUGHT_PHOTOS], o.Item2, o.Item3));
                            case UserStatsType.PURCHASES: return Mapper.Map<Tuple<JsonObject, UserStatsType, UserStatsTimeRange>, UserAdvancedStatsData>(o);
                            default: return null;
                        }
                    }));

                // Only ToBeGenerated is read here, from Item1, which is the nested sub-object in
                // the snapshot case; a missing key gives false.
                this.CreateMap<Tuple<JsonObject, UserStatsType, UserStatsTimeRange>, UserAdvancedStatsData>()
                    .ForMember(x => x.ToBeGenerated, a => a.MapFrom(o => o.Item1.GetValue(JsonKeys.User.TO_BE_GENERATED, false)));
            }
        }

        #endregion

        #endregion
    }
}
