/*
 * Serializable gallery theme keyed by an int Id, pairing a thumbnail Image with the Gallery
 * objects it groups.
 */
using System;
using System.Collections.Generic;

namespace EVROVAN.Entities
{
    [Serializable()]
    public class GalleryTheme : EntityBase<int>
    {
        #region Members

        private Image _Thumbnail;

        public Image Thumbnail
        {
            get { return _Thumbnail; }
            set { _Thumbnail = value; }
        }

        /// <summary>
        /// Stores the assigned sequence reference as it is and stays null until set.
        /// </summary>
        private IEnumerable<Gallery> _Galleries;

        public IEnumerable<Gallery> Galleries
        {
            get { return _Galleries; }
            set { _Galleries = value; }
        }
        #endregion
    }
}
