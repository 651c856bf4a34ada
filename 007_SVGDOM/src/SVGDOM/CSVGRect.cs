/*
 * Stores a rectangle as x, y, width and height, with left/top as aliases of x/y and right/bottom
 * derived from them.
 */
namespace SVGDOM
{
	/// <summary>
	/// Summary description for ISVGRect.
	/// </summary>
	internal class CSVGRect : ISvgRect
	{
		private float _height;
		private float _width;
		public float _x;
		private float _y;
		/// <summary>
		/// Setting bottom keeps y and changes height: with y = 10, setting bottom to 30 gives
		/// height 20, so set top before bottom.
		/// </summary>
		public float bottom
		{
			get
			{
				return _y + _height;
			}
			set
			{
				_height = value - _y;
			}
		}

		public float left
		{
			get
			{
				return _x;
			}
			set
			{
				_x = value;
			}
		}

		public float right
		{
			get
			{
				return _x + _width;
			}
			set
			{
				_width = value - _x;
			}
		}

		public float top
		{
			get
			{
				return _y;
			}
			set
			{
				_y = value;
			}
		}

		public float height
		{
			get
			{
				return _height;
			}
			set
			{
				_height = value;
			}
		}


		public bool IsEmpty
		{
			get
			{
				// Only the all-zero rectangle is empty; a zero-size rectangle at (5, 5) is not.
				return (_x == 0 && _y == 0 && _width == 0 && _height == 0);
			}
		}

		public float width
		{
			get
			{
				return _width;
			}
			set
			{
				_width = value;
			}
		}

		public float x
		{
			get
			{
				return _x;
			}
			set
			{
				_x = value;
			}
		}

		public float y
		{
			get
			{
				return _y;
			}
			set
			{
				_y = value;
			}
		}
	}
}
