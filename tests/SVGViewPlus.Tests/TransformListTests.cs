/*
 * Parses transform attributes by loading a one-rect document into a fresh SVGViewControl and
 * reading the rect's base transform list. It then checks each item's type and 2D matrix. Parsing
 * must stop at the first malformed function and keep the functions before it.
 */
using System;
using SVGDOM;
using SVGVIEW;
using Xunit;

public class TransformListTests
{
    // Loads a rect with the given transform attribute into the viewer and returns its parsed list.
    static ISvgTransformList Parse(string transform)
    {
        SVGViewControl view = new SVGViewControl();
        view.srcXML = "<svg xmlns='http://www.w3.org/2000/svg' width='10' height='10'>" +
            "<rect id='r' width='1' height='1' transform='" + transform + "'/></svg>";
        return ((ISvgTransformable)view.Document.getElementById("r")).transform.baseVal;
    }

    static void AssertMatrix(ISvgTransform t, float a, float b, float c, float d, float e, float f)
    {
        float[] expected = { a, b, c, d, e, f };
        float[] actual = { t.matrix.a, t.matrix.b, t.matrix.c, t.matrix.d, t.matrix.e, t.matrix.f };
        // Compares a..f within 1e-4 and names the element that differs.
        for (int i = 0; i < 6; i++)
            Assert.True(Math.Abs(expected[i] - actual[i]) < 1e-4, "element " + i + ": expected " + expected[i] + " got " + actual[i]);
    }

    [Fact]
    public void EachFunctionGivesItsTypeAndMatrix()
    {
        ISvgTransformList list = Parse("translate(5), scale(2) rotate(90 10 0) skewX(45) matrix(1,2,3,4,5,6) translate(1 2)");
        Assert.Equal(6ul, list.numberOfItems);
        Assert.Equal(SVGTransformType.SVG_TRANSFORM_TRANSLATE, list.getItem(0).type);
        AssertMatrix(list.getItem(0), 1, 0, 0, 1, 5, 0);
        Assert.Equal(SVGTransformType.SVG_TRANSFORM_SCALE, list.getItem(1).type);
        AssertMatrix(list.getItem(1), 2, 0, 0, 2, 0, 0);
        Assert.Equal(SVGTransformType.SVG_TRANSFORM_ROTATE, list.getItem(2).type);
        Assert.Equal(90f, list.getItem(2).angle);
        // rotate(90 10 0) with cos 0 and sin 1 gives a 0, b 1, c -1, d 0. Then e = cx(1 minus cos)
        // + cy sin = 10, and f = cy(1 minus cos) minus cx sin = -10.
        AssertMatrix(list.getItem(2), 0, 1, -1, 0, 10, -10);
        Assert.Equal(SVGTransformType.SVG_TRANSFORM_SKEWX, list.getItem(3).type);
        AssertMatrix(list.getItem(3), 1, 0, 1, 1, 0, 0);
        Assert.Equal(SVGTransformType.SVG_TRANSFORM_MATRIX, list.getItem(4).type);
        AssertMatrix(list.getItem(4), 1, 2, 3, 4, 5, 6);
        AssertMatrix(list.getItem(5), 1, 0, 0, 1, 1, 2);
    }

    /// <summary>
    /// An unknown name, missing arguments or a wrong argument count ends the list. wobble(3) also
    /// drops the scale(2) after it, while rotate with four numbers drops only itself.
    /// </summary>
    [Theory]
    [InlineData("translate(1,2) wobble(3) scale(2)", 1)]
    [InlineData("rotate()", 0)]
    [InlineData("matrix(1 2 3)", 0)]
    [InlineData("translate(1 2 3)", 0)]
    [InlineData("scale(2) rotate(1 2 3 4)", 1)]
    public void ParsingStopsAtTheFirstBadFunctionKeepingThoseBefore(string transform, int kept)
    {
        Assert.Equal((ulong)kept, Parse(transform).numberOfItems);
    }
}
