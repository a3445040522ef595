using System.Linq;
using System.Text;

namespace EVROVAN.Utilities
{
    /// <summary>
    ///  Post Request Helper
    /// </summary>
    internal sealed class RequestPostHelper
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RequestPostHelper"/> class.
        /// </summary>
        private RequestPostHelper()
        {
        }

        /// <summary>
        /// Gets the login user post.
        /// </summary>
        /// <param name="username">The username.</param>
        /// <param name="password">The password.</param>
        public static string GetLoginUserPost(string username, string password)
        {
            StringBuilder query = new StringBuilder();
            query.AppendFormat("login={0}", System.Uri.EscapeDataString(username));
            query.AppendFormat("&pass={0}", System.Uri.EscapeDataString(password));
            return query.ToString();
        }

        /// <summary>
        /// Gets the logout user post.
        /// </summary>
        /// <param name="sessionId">The session id.</param>
        public static string GetLogoutUserPost(string sessionId)
        {
            StringBuilder query = new StringBuilder();
            query.AppendFormat("session_token={0}", System.Uri.EscapeDataString(sessionId));
            return query.ToString();
        }

        /// <summary>
        /// Creates the user gallery post.
        /// </summary>
        /// <param name="galleryName">Name of the gallery.</param>
        public static string CreateUserGalleryPost(string galleryName)
        {
            StringBuilder query = new StringBuilder();
            query.AppendFormat("name={0}", System.Uri.EscapeDataString(galleryName));
            return query.ToString();
        }

        /// <summary>
        /// Deletes the user gallery post.
        /// </summary>
        /// <param name="galleryId">The gallery id.</param>
        public static string DeleteUserGalleryPost(string galleryId)
        {
            StringBuilder query = new StringBuilder();
            query.AppendFormat("id={0}", System.Uri.EscapeDataString(galleryId));
            return query.ToString();
        }

        /// <summary>
        /// Adds to user gallery post.
        /// </summary>
        /// <param name="contentId">The content id.</param>
        /// <param name="galleryId">The gallery id.</param>
        public static string AddToUserGalleryPost(int contentId, string galleryId)
        {
            StringBuilder query = new StringBuilder();
            query.AppendFormat("content_id={0}", contentId);

            if (!string.IsNullOrEmpty(galleryId))
            {
                query.AppendFormat("&id={0}", System.Uri.EscapeDataString(galleryId));
            }

            return query.ToString();
        }

        /// <summary>
        /// Removes from user gallery post.
        /// </summary>
        /// <param name="contentId">The content id.</param>
        /// <param name="galleryId">The gallery id.</param>
        public static string RemoveFromUserGalleryPost(int contentId, string galleryId)
        {
            StringBuilder query = new StringBuilder();
            query.AppendFormat("content_id={0}", contentId);

            if (!string.IsNullOrEmpty(galleryId))
            {
                query.AppendFormat("&id={0}", System.Uri.EscapeDataString(galleryId));
            }

            return query.ToString();
        }

        /// <summary>
        /// Moves up media in user gallery post.
        /// </summary>
        /// <param name="mediaId">The media id.</param>
        /// <param name="galleryId">The gallery id.</param>
        public static string MoveUpMediaInUserGalleryPost(int mediaId, string galleryId)
        {
            StringBuilder query = new StringBuilder();

            query.AppendFormat("content_id={0}", mediaId);

            if (!string.IsNullOrEmpty(galleryId))
            {
                query.AppendFormat("&id={0}", System.Uri.EscapeDataString(galleryId));
            }

            return query.ToString();
        }

        /// <summary>
        /// Moves down media in user gallery post.
        /// </summary>
        /// <param name="mediaId">The media id.</param>
        /// <param name="galleryId">The gallery id.</param>
        public static string MoveDownMediaInUserGalleryPost(int mediaId, string galleryId)
        {
            StringBuilder query = new StringBuilder();
            query.AppendFormat("content_id={0}", mediaId);

            if (!string.IsNullOrEmpty(galleryId))
            {
                query.AppendFormat("&id={0}", System.Uri.EscapeDataString(galleryId));
            }

            return query.ToString();
        }

        /// <summary>
        /// Moves the media to  top in user gallery post.
        /// </summary>
        /// <param name="mediaId">The media id.</param>
        /// <param name="galleryId">The gallery id.</param>
        public static string MoveMediaToTopInUserGalleryPost(int mediaId, string galleryId)
        {
            StringBuilder query = new StringBuilder();
            query.AppendFormat("content_id={0}", mediaId);

            if (!string.IsNullOrEmpty(galleryId))
            {
                query.AppendFormat("&id={0}", System.Uri.EscapeDataString(galleryId));
            }

            return query.ToString();
        }
    }
}
