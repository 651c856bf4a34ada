namespace SVGDOM
{
	/// <summary>
	/// One entry of a transform list. Each set call multiplies its operation onto the current
	/// matrix, so a translate followed by a rotate moves the rotated element; Reset starts over
	/// from the identity. matrix is live: changing a..f changes this transform.
	/// </summary>
	internal class CSVGTransform : ISvgTransform
	{
		private CSVGMatrix _matrix;
		private SVGTransformType _type;
		private float _angle;

		public CSVGTransform()
		{
			Reset();
		}

		public CSVGTransform(ISvgTransform transform)
		{
			_matrix = new CSVGMatrix(transform.matrix.a, transform.matrix.b, transform.matrix.c,
				transform.matrix.d, transform.matrix.e, transform.matrix.f);
			_type = transform.type;
			_angle = transform.angle;
		}

		/// <summary>
		/// Back to the identity matrix, with no angle.
		/// </summary>
		internal void Reset()
		{
			_matrix = new CSVGMatrix();
			_type = SVGTransformType.SVG_TRANSFORM_MATRIX;
			_angle = 0;
		}

		#region ISvgTransform Members

		public void setMatrix(ISvgMatrix matrix)
		{
			_matrix.multiply(matrix);
			_type = SVGTransformType.SVG_TRANSFORM_MATRIX;
		}

		/// <summary>
		/// Rotates by angle degrees about the point cx,cy.
		/// </summary>
		public void setRotate(float angle, float cx, float cy)
		{
			_matrix.translate(cx, cy).rotate(angle).translate(-cx, -cy);
			_type = SVGTransformType.SVG_TRANSFORM_ROTATE;
			_angle = angle;
		}

		public void setScale(float sx, float sy)
		{
			_matrix.scaleNonUniform(sx, sy);
			_type = SVGTransformType.SVG_TRANSFORM_SCALE;
		}

		public void setSkewX(float angle)
		{
			_matrix.skewX(angle);
			_type = SVGTransformType.SVG_TRANSFORM_SKEWX;
			_angle = angle;
		}

		public void setSkewY(float angle)
		{
			_matrix.skewY(angle);
			_type = SVGTransformType.SVG_TRANSFORM_SKEWY;
			_angle = angle;
		}

		public void setTranslate(float tx, float ty)
		{
			_matrix.translate(tx, ty);
			_type = SVGTransformType.SVG_TRANSFORM_TRANSLATE;
		}

		public float angle
		{
			get
			{
				return _angle;
			}
		}

		public ISvgMatrix matrix
		{
			get
			{
				return _matrix;
			}
		}

		public SVGTransformType type
		{
			get
			{
				return _type;
			}
		}

		#endregion
	}
}
