/*
 * Checks that getAudioEndpointStatus names each single state value, and that a combined value such
 * as 0x3, which holds both the Active and Disabled bits, gives "Error".
 */
using Xunit;

namespace TelteVel.Tests
{
    public class AudioEndpointsCtrlTests
    {
        [Theory]
        [InlineData(0x1u, "Active")]
        [InlineData(0x2u, "Disabled")]
        [InlineData(0x4u, "Not Present")]
        [InlineData(0x8u, "UnPlugged")]
        [InlineData(0x3u, "Error")]
        public void EndpointStatusNamesOnlyTheExactStates(uint dwState, string status)
        {
            // Only dwState is set; every other field keeps its default.
            AudioEndpointsCtrl.AudioEndpointsCtrl.AudioEndpointInfo info = new AudioEndpointsCtrl.AudioEndpointsCtrl.AudioEndpointInfo { dwState = dwState };
            Assert.Equal(status, new AudioEndpointsCtrl.AudioEndpointsCtrl().getAudioEndpointStatus(info));
        }
    }
}
