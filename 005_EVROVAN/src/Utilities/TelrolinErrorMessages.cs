using System;
using System.Collections.Generic;

namespace EVROVAN.Utilities
{
    /// <summary>
    ///   Error Messages
    /// </summary>
    internal sealed class TelrolinErrorMessages
    {
        private static Dictionary<string, string> _Messages;
        private static string _DefaultMessage;

        /// <summary>
        /// Initializes a new instance of the <see cref="TelrolinErrorMessages"/> class.
        /// </summary>
        private TelrolinErrorMessages()
        {
        }

        /// <summary>
        /// Initializes the <see cref="TelrolinErrorMessages"/> class.
        /// </summary>
        static TelrolinErrorMessages()
        {
            _DefaultMessage = "Internal error";

            _Messages = new Dictionary<string, string>();

            _Messages.Add("1", "Service currently unavailable ");
            _Messages.Add("2", "Failed to parse request");

            // Authentification
            _Messages.Add("10", " Missing API Key");
            _Messages.Add("11", "Invalid API Key");

            // Method
            _Messages.Add("31", "Invalid Method");
            _Messages.Add("32", "Method not Available");

            // Media id
            _Messages.Add("100", "Missing Media ID");
            _Messages.Add("101", "Invalid Media ID");

            // Language id
            _Messages.Add("2001", "Invalid Language ID");

            // Thumbnail size
            _Messages.Add("2101", "Invalid Thumbnail Size");

            // Category
            _Messages.Add("301", "Invalid Category ID");

            // Tag type
            _Messages.Add("5001", "Invalid Tag Type");

            // Color
            _Messages.Add("601", "Invalid Color ID");

            // Login
            _Messages.Add("4000", "Login Failed");
            _Messages.Add("4001", "Invalid User");
            _Messages.Add("4002", "Bad Login or Password");

            // Session token
            _Messages.Add("020", "Missing Session Token");
            _Messages.Add("021", "Invalid Session Token");

            // Gallery
            _Messages.Add("2401", "Invalid Gallery ID");
            _Messages.Add("2301", "Invalid Gallery Name");
            _Messages.Add("10000", "Unknown Gallery ID");

            // Content
            _Messages.Add("2402", "Unknown media ID ");
        }

        /// <summary>
        /// Gets the message by error code.
        /// </summary>
        /// <param name="errorCode">The error code.</param>
        public static string GetMessageByErrorCode(string errorCode)
        {
            // If the code exists, return the corresponding message
            if (_Messages.ContainsKey(errorCode))
            {
                return _Messages[errorCode];
            }
            
            // Otherwise return the default message
            return _DefaultMessage;
        }

        /// <summary>
        /// Gets the default message.
        /// </summary>
        public static string GetDefaultMessage()
        {
            return _DefaultMessage;
        }
    }
}
