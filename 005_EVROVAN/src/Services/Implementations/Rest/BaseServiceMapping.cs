/*
 * Registers AutoMapper maps that turn parsed JsonObject dictionaries into TelrolinException,
 * Error, TelrolinData and Language objects. All maps are stored on the static Mapper, so
 * DefineMapping must run before any Mapper.Map call for these type pairs. The exception and error
 * maps read the same "code" key and take their message from TelrolinErrorMessages. The data and
 * language maps read fixed keys and fall back to defaults.
 */
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using AutoMapper;
using EVROVAN.Entities;
using EVROVAN.Exceptions;
using EVROVAN.Json;
using EVROVAN.Utilities;

namespace EVROVAN.Services.Implementations.Rest
{
    internal sealed class BaseServiceMapping
    {
        /// <summary>
        /// Private so the class is used only through its static DefineMapping.
        /// </summary>
        private BaseServiceMapping()
        {
        }

        internal static void DefineMapping()
        {
            // The code is copied as text, or left empty when the key is absent. The message is
            // looked up from that code, and the default message is used only when there is no code
            // at all.
            Mapper.CreateMap<JsonObject, TelrolinException>()
                .ForMember(a => a.Code, x => { x.ResolveUsing(a =>
                    {
                        if (a.ContainsKey("code"))
                        {
                            return a["code"].ToString();
                        }
                        return "";
                    });
                })
                .ForMember(a => a.Message, x => {
                    x.ResolveUsing(a =>
                    {
                        if (a.ContainsKey("code"))
                        {
                            return TelrolinErrorMessages.GetMessageByErrorCode(a["code"].ToString());
                        }
                        return TelrolinErrorMessages.GetDefaultMessage();
                    });
                });



            // Same rules as the exception map, so an Error and a TelrolinException built from one
            // object carry the same code and message.
            Mapper.CreateMap<JsonObject, Error>()
                .ForMember(a => a.Code, x =>
                {
                    x.ResolveUsing(a =>
                    {
                        if (a.ContainsKey("code"))
                        {
                            return a["code"].ToString();
                        }
                        return "";
                    });
                }).ForMember(a => a.Message, x =>
                {
                    x.ResolveUsing(a =>
                    {
                        if(a.ContainsKey("code"))
                        {
                            return TelrolinErrorMessages.GetMessageByErrorCode(a["code"].ToString());
                        }
                        return TelrolinErrorMessages.GetDefaultMessage();
                    });
                });

            // A missing "nb_media" gives 0. Languages receives the nested "languages" JsonObject,
            // or null when the key is absent.
            Mapper.CreateMap<JsonObject, TelrolinData>()
                .ForMember(
                    a => a.NumberOfMedia,
                    x =>
                    x.MapFrom(
                        a =>
                        a.GetValue<int>("nb_media", 0)))
                .ForMember(
                    a => a.Languages,
                    x =>
                    x.MapFrom(
                        a =>
                        a.GetValue<JsonObject>("languages", null)));

            Mapper.CreateMap<JsonObject, IEnumerable<Language>>()
                .ConvertUsing(a =>
                {
                    // Reads a "languages" key inside the object being converted. With none, the
                    // result is null rather than an empty sequence.
                    var languages = a.GetValue<JsonObject>("languages", null);
                    if (languages == null)
                    {
                        return null;
                    }
                    // Keeps only values that are themselves JsonObjects. Select is deferred, so
                    // each Language is mapped when the sequence is enumerated, not here.
                    return languages.Values.OfType<JsonObject>().Select(c => Mapper.Map<JsonObject, Language>(c));
                });

            // A missing name stays null and a missing id becomes 0.
            Mapper.CreateMap<JsonObject, Language>()
                .ForMember(
                    a => a.Name,
                    x =>
                    x.MapFrom(
                        a =>
                        a.GetValue<string>("name", null)))
                .ForMember(
                    a => a.Id,
                    x =>
                    x.MapFrom(
                        a =>
                        a.GetValue<int>("id", 0)));
        }
    }
}
