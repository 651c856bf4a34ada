namespace SVGDOM
{
	/// <summary>
	/// Drawing surface of a given pixel size; the renderer set on it draws into it.
	/// </summary>
	public class SvgWindow
	{
		private long _innerWidth;
		private long _innerHeight;
		private ISvgRenderer _renderer;

		public SvgWindow(long innerWidth, long innerHeight)
		{
			_innerWidth = innerWidth;
			_innerHeight = innerHeight;
		}

		public long InnerWidth
		{
			get
			{
				return _innerWidth;
			}
		}

		public long InnerHeight
		{
			get
			{
				return _innerHeight;
			}
		}

		/// <summary>
		/// Setting the renderer also makes this its Window.
		/// </summary>
		public ISvgRenderer Renderer
		{
			get
			{
				return _renderer;
			}
			set
			{
				_renderer = value;
				if (_renderer != null)
					_renderer.Window = this;
			}
		}
	}
}
