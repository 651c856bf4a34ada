/*
 * Implements the SVG matrix interface on top of a GDI+ Matrix, mapping a through f onto its six
 * Elements in order. Each transform method builds a small GDI+ matrix and multiplies it into the
 * stored one in place, then returns the same object so calls can be chained. Because GDI+ Multiply
 * defaults to prepend order, each new transform is applied before the ones already stored. Setting
 * a single element rebuilds the whole matrix from a copy of its elements.
 */
using System;
using System.Drawing.Drawing2D;

namespace SVGDOM
{
    class CSVGMatrix : ISvgMatrix
    {
        private System.Drawing.Drawing2D.Matrix _matrix;

        /// <summary>
        /// Starts as the identity matrix (1,0,0,1,0,0).
        /// </summary>
        public CSVGMatrix()
        {
            this._matrix = new System.Drawing.Drawing2D.Matrix();
            this._matrix.Reset();
        }

        public CSVGMatrix(float elementA, float elementB, float elementC, float elementD, float elementE, float elementF)
        {
            this._matrix = new System.Drawing.Drawing2D.Matrix(elementA, elementB, elementC, elementD, elementE, elementF);
        }

        /// <summary>
        /// Elements returns a copy, so writing into it alone would change nothing; the matrix is
        /// rebuilt from the edited copy. Example: setting index 4 to 5 on the identity gives
        /// (1,0,0,1,5,0).
        /// </summary>
        private void SetElement(int index, float value)
        {
            float[] m = this._matrix.Elements;
            m[index] = value;
            this._matrix = new System.Drawing.Drawing2D.Matrix(m[0], m[1], m[2], m[3], m[4], m[5]);
        }

        #region ISvgMatrix Members

        public ISvgMatrix flipX()
        {
            return null;
        }

        public ISvgMatrix flipY()
        {
            return null;
        }

        public ISvgMatrix inverse()
        {
            return null;
        }

        /// <summary>
        /// The argument's six values are copied into a GDI+ matrix and multiplied into this one in
        /// place, so this object changes and is returned.
        /// </summary>
        public ISvgMatrix multiply(ISvgMatrix secondMatrix)
        {
            System.Drawing.Drawing2D.Matrix sm = new System.Drawing.Drawing2D.Matrix(secondMatrix.a, secondMatrix.b, secondMatrix.c, secondMatrix.d, secondMatrix.e, secondMatrix.f);
            this._matrix.Multiply(sm);
            return this;
        }

        /// <summary>
        /// The angle is in degrees, as GDI+ Rotate expects.
        /// </summary>
        public ISvgMatrix rotate(float angle)
        {
            System.Drawing.Drawing2D.Matrix R = new System.Drawing.Drawing2D.Matrix();
            R.Rotate(angle);
            this._matrix.Multiply(R);
            return this;
        }

        public ISvgMatrix rotateFromVector(float x, float y)
        {
            return null;
        }

        public ISvgMatrix scale(float scaleFactor)
        {
            System.Drawing.Drawing2D.Matrix S = new System.Drawing.Drawing2D.Matrix();
            S.Scale(scaleFactor, scaleFactor);
            this._matrix.Multiply(S);
            return this;
        }

        public ISvgMatrix scaleNonUniform(float scaleFactorX, float scaleFactorY)
        {
            System.Drawing.Drawing2D.Matrix S = new System.Drawing.Drawing2D.Matrix();
            S.Scale(scaleFactorX, scaleFactorY);
            this._matrix.Multiply(S);
            return this;
        }

        /// <summary>
        /// The angle is converted to radians and its tangent placed in element c, so x' = x +
        /// y·tan(angle). Example: 45 degrees gives c = 1, so (0,2) maps to (2,2).
        /// </summary>
        public ISvgMatrix skewX(float angle)
        {
            double theta = MiscMath.DegreesToRadians(Convert.ToDouble(angle));
            System.Drawing.Drawing2D.Matrix S = new System.Drawing.Drawing2D.Matrix(1, 0, (float)Math.Tan(theta), 1, 0, 0);
            this._matrix.Multiply(S);
            return this;
        }

        /// <summary>
        /// The tangent goes into element b, so y' = x·tan(angle) + y. Example: 45 degrees maps
        /// (2,0) to (2,2).
        /// </summary>
        public ISvgMatrix skewY(float angle)
        {
            double theta = MiscMath.DegreesToRadians(Convert.ToDouble(angle));
            System.Drawing.Drawing2D.Matrix S = new System.Drawing.Drawing2D.Matrix(1, (float)Math.Tan(theta), 0, 1, 0, 0);
            this._matrix.Multiply(S);
            return this;
        }

        public ISvgMatrix translate(float x, float y)
        {
            System.Drawing.Drawing2D.Matrix S = new System.Drawing.Drawing2D.Matrix();
            S.Translate(x, y);
            this._matrix.Multiply(S);
            return this;
        }

        /// <summary>
        /// Each read takes a fresh copy of the six elements and returns one of them.
        /// </summary>
        public float a
        {
            get
            {
                return this._matrix.Elements[0];
            }
            set
            {
                this.SetElement(0, value);
            }
        }

        public float b
        {
            get
            {
                return this._matrix.Elements[1];
            }
            set
            {
                this.SetElement(1, value);
            }
        }

        public float c
        {
            get
            {
                return this._matrix.Elements[2];
            }
            set
            {
                this.SetElement(2, value);
            }
        }

        public float d
        {
            get
            {
                return this._matrix.Elements[3];
            }
            set
            {
                this.SetElement(3, value);
            }
        }

        public float e
        {
            get
            {
                return this._matrix.Elements[4];
            }
            set
            {
                this.SetElement(4, value);
            }
        }

        public float f
        {
            get
            {
                return this._matrix.Elements[5];
            }
            set
            {
                this.SetElement(5, value);
            }
        }

        #endregion
    }
}
