using System;
using System.Drawing;
using System.Threading;
using Xunit;

[Collection("Screen")]
public class AnimationTests
{
    const string Moving = "<rect x='0' y='0' width='20' height='20' fill='red'><animate attributeName='x' from='0' to='160' begin='0s' dur='3s' fill='freeze'/></rect>";

    [Fact]
    public void AnimateSetAndAnimateTransformChangeWhatIsPainted()
    {
        using (LiveView live = new LiveView(Moving +
            "<rect x='0' y='50' width='20' height='20' fill='blue'><set attributeName='fill' to='red' begin='1s'/></rect>" +
            "<rect x='0' y='100' width='20' height='20' fill='red'><animateTransform attributeName='transform' type='translate' values='0 0;160 0' dur='3s' fill='freeze'/></rect>"))
        {
            Assert.True(LiveView.WaitFor(() => live.FirstRed(110) >= 0), "nothing painted");
            Assert.InRange(live.FirstRed(10), 0, 60);
            Assert.InRange(live.FirstRed(110), 0, 60);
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
            live.Run(() => live.View.AnimateResume());
            live.Run(() => live.View.StopAnimation());
            live.Run(() => live.View.AnimateSuspend());
            live.Run(() => live.View.AnimateResume());
        }
    }
}
