/*
 * Serializable image description that does not derive from EntityBase, so it has no Id or Name; it
 * holds a URL, an HTML tag string, and an integer width and height.
 */
using System;

namespace EVROVAN.Entities
{
    [Serializable()]
    public class Image
    {
        #region Members
		private string _Url;
		
		public string Url {
			get { return _Url; }
			set { _Url = value; }
		}
		private string _HtmlTag;
		
		public string HtmlTag {
			get { return _HtmlTag; }
			set { _HtmlTag = value; }
		}
		private int _Width;
		
		public int Width {
			get { return _Width; }
			set { _Width = value; }
		}
		private int _Height;
		
		public int Height {
			get { return _Height; }
			set { _Height = value; }
		}
        #endregion
    }
}
