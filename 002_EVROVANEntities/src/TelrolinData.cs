/*
 * Serializable data holding a media count and a list of Language entities, which only code in the
 * same assembly can replace.
 */
using System;
using System.Collections.Generic;

namespace EVROVAN.Entities
{
    [Serializable()]
    public class TelrolinData
    {
        #region Members
        private int _NumberOfMedia;

        public int NumberOfMedia
        {
            get { return _NumberOfMedia; }
            set { _NumberOfMedia = value; }
        }
        private List<Language> _Languages;

        public IEnumerable<Language> Languages
        {
            get { return _Languages; }
            // Copies the given sequence into a new list, so later changes to the source do not
            // appear here; a null value makes the List constructor throw ArgumentNullException.
            internal set { _Languages = new List<Language> (value); }
        }
        #endregion

        #region Constructors
        public TelrolinData()
        {
            // Starts with an empty list, so the getter does not return null before any set.
            _Languages = new List<Language>();
        }
        #endregion
    }
}
