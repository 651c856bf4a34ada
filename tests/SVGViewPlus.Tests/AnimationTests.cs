/*
 * Drives a live SVG view through LiveView and checks animation both by what is painted and by the
 * document's animated values. The pixel tests read FirstRed on rows that cut through the rects,
 * treating its result as an x position. X, TranslateX and MoveX read animVal values on the UI
 * thread under the view's paint mutex.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Threading;
using SVGDOM;
using Xunit;

[Collection("Screen")]
public class AnimationTests
{
    /// <summary>
    /// x runs from 0 to 160 over 3 s, about 53 per second, and freeze holds it at 160 afterwards.
    /// </summary>
    const string Moving = "<rect x='0' y='0' width='20' height='20' fill='red'><animate attributeName='x' from='0' to='160' begin='0s' dur='3s' fill='freeze'/></rect>";

    [Fact]
    public void AnimateSetAndAnimateTransformChangeWhatIsPainted()
    {
        using (LiveView live = new LiveView(Moving +
            "<rect x='0' y='50' width='20' height='20' fill='blue'><set attributeName='fill' to='red' begin='1s'/></rect>" +
            "<rect x='0' y='100' width='20' height='20' fill='red'><animateTransform attributeName='transform' type='translate' values='0 0;160 0' dur='3s' fill='freeze'/></rect>"))
        {
            // Rows 10, 60 and 110 cut the rects at y 0, 50 and 100, and red in row 110 shows that
            // a first frame has painted.
            Assert.True(LiveView.WaitFor(() => live.FirstRed(110) >= 0), "nothing painted");
            Assert.InRange(live.FirstRed(10), 0, 60);
            Assert.InRange(live.FirstRed(110), 0, 60);
            // Right after the first frame the middle rect is expected to still be blue, before its
            // set turns it red at 1 s.
            Assert.True(live.Pixel(10, 60).B > 180);
            Assert.True(LiveView.WaitFor(() => live.FirstRed(10) > 150 && live.FirstRed(110) > 150), "did not move to the end");
            Assert.True(live.Pixel(10, 60).R > 180);
        }
    }

    [Fact]
    public void SuspendHoldsThePictureResumeGoesOnStopEndsAndReloadStartsAgain()
    {
        using (LiveView live = new LiveView(Moving))
        {
            Assert.True(LiveView.WaitFor(() => live.FirstRed(10) > 20), "did not move");
            live.Run(() => live.View.AnimateSuspend());
            // The first sleep lets a frame already under way land before the held position is
            // taken. Another 600 ms without change then shows the picture is held.
            Thread.Sleep(200);
            int held = live.FirstRed(10);
            Thread.Sleep(600);
            Assert.Equal(held, live.FirstRed(10));
            live.Run(() => live.View.AnimateResume());
            Assert.True(LiveView.WaitFor(() => live.FirstRed(10) > held + 10), "did not go on after resume");

            live.Run(() => live.View.StopAnimation());
            Assert.Null(live.View.AnimateThread1);
            held = live.FirstRed(10);
            Thread.Sleep(600);
            Assert.Equal(held, live.FirstRed(10));
            // The context menu's Reload loads the document again and starts a new thread.
            live.Run(() => live.View.ContextMenu.MenuItems[2].PerformClick());
            // A restart goes back to x 0, so a position left of where the stop held the rect shows
            // the animation began again.
            Assert.True(LiveView.WaitFor(() => { int x = live.FirstRed(10); return x >= 0 && x < held; }), "did not start again");
        }
    }

    [Fact]
    public void AnimateResumeWithoutSuspendAndSuspendAfterStopDoNothing()
    {
        using (LiveView live = new LiveView("<rect width='20' height='20' fill='red'/>"))
        {
            Assert.True(LiveView.WaitFor(() => live.FirstRed(10) == 0), "nothing painted");
            Thread.Sleep(300);
            // None of these calls has anything to act on, so the test only needs each of them to
            // return.
            live.Run(() => live.View.AnimateResume());
            live.Run(() => live.View.StopAnimation());
            live.Run(() => live.View.AnimateSuspend());
            live.Run(() => live.View.AnimateResume());
        }
    }

    // Reads on the UI thread under the paint lock, which the animation thread holds while it writes animated values.
    static T Read<T>(LiveView live, Func<T> read)
    {
        // mutexPaint is private, so it is reached by reflection, and renaming that field breaks
        // every reader here.
        Mutex paint = (Mutex)typeof(SVGVIEW.SVGViewControl).GetField("mutexPaint", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(live.View);
        return live.Run(() =>
        {
            paint.WaitOne();
            // Releasing in finally keeps the mutex from staying held if read throws, which would
            // leave the animation thread blocked.
            try { return read(); }
            finally { paint.ReleaseMutex(); }
        });
    }

    // The animated x of a rect.
    static float X(LiveView live, string id)
    {
        return Read(live, () => ((ISvgRectElement)live.View.SVGDocument.getElementById(id)).x.animVal.value);
    }

    // The x of the first transform of a shape, the translate an animation puts there.
    static float TranslateX(LiveView live, string id)
    {
        return Read(live, () =>
        {
            ISvgTransformList list = ((ISvgTransformable)live.View.SVGDocument.getElementById(id)).transform.animVal;
            // matrix.e is the x offset of the transform's matrix, and an empty list reads as 0.
            return list.numberOfItems > 0 ? list.getItem(0).matrix.e : 0;
        });
    }

    // The x of the animated first move of a path.
    static float MoveX(LiveView live, string id)
    {
        return Read(live, () =>
        {
            ISvgPathSegList list = ((ISvgPathElement)live.View.SVGDocument.getElementById(id)).animatedPathSegList;
            return list.numberOfItems > 0 ? ((ISvgPathSegMovetoAbs)list.getItem(0)).x : 0;
        });
    }

    [Fact]
    public void ValuesListsOfThreePointsOrPathsGoThroughTheLastSpanFromItsStart()
    {
        using (LiveView live = new LiveView(
            "<rect id='r' width='20' height='20' fill='red'><animateTransform attributeName='transform' type='translate' values='0 0;0 0;160 0' dur='8s' fill='freeze'/></rect>" +
            "<path id='p' d='M0 100 h20 v20 h-20 z' fill='red'><animate attributeName='d' values='M0 100 h20 v20 h-20 z;M0 100 h20 v20 h-20 z;M160 100 h20 v20 h-20 z' dur='8s' fill='freeze'/></path>"))
        {
            // Both hold still over the first span and start the last one from 0; the wait ends before the animations do.
            bool translated = false, moved = false;
            // Three values make two 4 s spans. x holds 0 until 4 s, then climbs 40 per second, so
            // it lies between 10 and 60 from about 4.25 s to 5.5 s, inside the 6000 ms wait.
            Assert.True(LiveView.WaitFor(() =>
            {
                // |= keeps a hit once it is seen, since the two windows need not show up in the
                // same poll.
                translated |= TranslateX(live, "r") > 10 && TranslateX(live, "r") < 60;
                moved |= MoveX(live, "p") > 10 && MoveX(live, "p") < 60;
                return translated && moved;
            }, 6000), "translated " + translated + ", moved " + moved);
        }
    }

    [Fact]
    public void AdditiveFromToAddsTheBaseValueAndNothingMoreOnARepeat()
    {
        using (LiveView live = new LiveView("<rect id='r' x='50' width='20' height='20' fill='red'><animate attributeName='x' from='0' to='100' additive='sum' dur='2s' fill='freeze'/></rect>" +
            "<rect id='s' x='50' y='50' width='20' height='20' fill='red'><animate attributeName='x' from='0' to='40' additive='sum' repeatCount='3' dur='0.5s' fill='freeze'/></rect>"))
        {
            // Adding 0 to 100 to the base 50 gives 50 to 150, so a value above 120 is reachable
            // only when the base is added.
            Assert.True(LiveView.WaitFor(() => X(live, "r") > 120), "the base value was not added");
            // By now the three repeats of s have ended; each ran from 50 to 90.
            Thread.Sleep(500);
            // Passing 120 means more than 1.4 s of r's 2 s have gone by, and 0.5 s more is past
            // s's 1.5 s of repeats. Freeze holds 90, while sums carried from one repeat to the
            // next would go past 91.
            Assert.InRange(X(live, "s"), 89f, 91f);
        }
    }

    [Theory]
    [InlineData("<animate attributeName='x' from='0' to='160' keyTimes='0;1' dur='2s' fill='freeze'/>")]
    [InlineData("<animateMotion from='0,0' to='160,0' keyTimes='0;1' begin='0s' dur='2s' fill='freeze'/>")]
    [InlineData("<animate attributeName='x' from='0' to='160' repeatCount='1.5' dur='2s' fill='freeze'/>")]
    [InlineData("<set attributeName='x' to='160' begin='0s' repeatCount='1.5' dur='2s'/>")]
    [InlineData("<animateMotion values='0 0 160 0 5' begin='0s' dur='2s' fill='freeze'/>")]
    [InlineData("<animate attributeName='x' from='0' to='160' dur='0:00:02' fill='freeze'/>")]
    [InlineData("<animateMotion values='0 0 160 0' begin='0s' repeatCount='1.5' dur='2s' fill='freeze'/>")]
    public void KeyTimesWithoutValuesFractionalRepeatsOddValueCountsAndClockValuesStillAnimate(string animation)
    {
        // Adding X and TranslateX lets either the x attribute or a transform carry the motion.
        // '0:00:02' is a clock value for 2 s, and '0 0 160 0 5' has an odd count of numbers.
        using (LiveView live = new LiveView("<rect id='r' width='20' height='20' fill='red'>" + animation + "</rect>"))
            Assert.True(LiveView.WaitFor(() => X(live, "r") + TranslateX(live, "r") > 100), "did not move");
    }
}
