/*
 * Declares an internal sealed partial class with a private constructor.
 */
using EVROVAN.Entities;
using AutoMapper;

namespace EVROVAN.Services.Implementations.Rest
{
    internal sealed partial class PartnerServiceMapping
    {
        /// <summary>
        /// Private, so only code inside the class can call it.
        /// </summary>
        private PartnerServiceMapping()
        {
        }


    }
}
