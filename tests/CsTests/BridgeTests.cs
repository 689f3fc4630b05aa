/*
 * Checks Plugininterface.Entry, through which the host reaches each plug-in: which files Get_event
 * accepts and what it reads from them, and which number each event answers.
 */
using System;
using Plugininterface;
using Xunit;

namespace CsTests
{
    public class BridgeTests
    {
        /// <summary>
        /// Throws from Showup_event and lacks Configure_event and Informplugin_event, so one
        /// instance reaches each outcome below.
        /// </summary>
        public class FakePlugin
        {
            public void Showup_event() { throw new InvalidOperationException(); }
            public void Loop_event() { }
        }

        [Fact]
        public void GetEventLoadsOnlyAPlugInAndReadsItsProperties()
        {
            using (var run = new HostRun("bridge"))
            {
                var e = new Entry();
                Assert.True(e.Get_event("LightBurnLoader.dll", run.Host.Exec));
                Assert.Equal("LightBurn Loader", e.Plugproperties.pluginname);
                Assert.Equal("1.0", e.Plugproperties.pluginversion);
                Assert.Equal("John Doe", e.Plugproperties.author);
                Assert.False(new Entry().Get_event("Missing.dll", run.Host.Exec));
                // A name that climbs out of the Plugins folder with .. is refused like a missing
                // file.
                Assert.False(new Entry().Get_event("../Plugininterface.dll", run.Host.Exec));
            }
        }

        [Fact]
        public void EventsAnswerZeroMinusOneOrMinusTwo()
        {
            var e = new Entry();
            e.Plugproperties.plugintype = typeof(FakePlugin);
            e.Plugproperties.plugininstance = new FakePlugin();
            Assert.Equal(0, e.Loop_event());
            Assert.Equal(-1, e.Showup_event());
            Assert.Equal(-1, e.Configure_event());
            Assert.Null(e.Informplugin_event("x"));
            // Once disabled, an event answers -2 whether it would succeed or throw.
            e.enabled = false;
            Assert.Equal(-2, e.Loop_event());
            Assert.Equal(-2, e.Showup_event());
        }
    }
}
