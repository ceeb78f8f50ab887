/*
 * Unit tests for the shared check object. They show that Init sizes and clears the results, and in
 * which order each summary method reports its faults. Each ordered test sets only the flag that
 * was just reported, so the next assertion shows which check comes after it.
 */
using Xunit;

namespace TelteVel.Tests
{
    public class csAudioCheckTests
    {
        /// <summary>
        /// xUnit creates a new class instance for each test, so every test starts from a fresh
        /// object whose flags are all false.
        /// </summary>
        private readonly csAudioCheck check = new csAudioCheck();

        [Fact]
        public void InitGivesOneEmptySlotPerEndpointAndClearsTheResults()
        {
            // Every flag is set to true first, so the assertions after Init prove that Init clears
            // each of them.
            check.serviceWinAudioStatus = check.serviceWinAudioEndpointBuilderStatus = true;
            check.audioDeviceStatus = check.audioDriverStatus = check.defaultEndpointStatus = true;
            check.defaultEndpointVolumeStatus = check.defaultEndpointMuteStatus = true;
            check.leftChannelVolumeChanged = check.rightChannelVolumeChanged = true;
            check.bFileError = check.bPlayWaveError = true;
            check.defaultEndpointVolumeLowStatusBits = 3;

            // Init(2) should give exactly two result slots, each with an empty ID.
            check.Init(2);

            Assert.Equal(2, check.iAudioEndpointCount);
            Assert.Equal(new[] { new csAudioCheck.AudioEndpointResult { strEndpointID = "" }, new csAudioCheck.AudioEndpointResult { strEndpointID = "" } }, check.TestResult);
            Assert.False(check.serviceWinAudioStatus || check.serviceWinAudioEndpointBuilderStatus);
            Assert.False(check.audioDeviceStatus || check.audioDriverStatus || check.defaultEndpointStatus);
            Assert.False(check.defaultEndpointVolumeStatus || check.defaultEndpointMuteStatus);
            Assert.False(check.leftChannelVolumeChanged || check.rightChannelVolumeChanged);
            Assert.False(check.bFileError || check.bPlayWaveError);
            Assert.Equal(0u, check.defaultEndpointVolumeLowStatusBits);
        }

        [Fact]
        public void ConfigCheckReportsTheFirstServiceThatIsNotRunning()
        {
            // With no service marked running, the first service in the order is reported even
            // though all three are down.
            Assert.Equal(csAudioCheck.WIN_AUDIO_SERVICE_ERROR, check.ConfigCheckResult());
            check.serviceWinAudioStatus = true;
            Assert.Equal(csAudioCheck.WIN_AUDIO_ENDPOINT_BUILDER_SERVICE_ERROR, check.ConfigCheckResult());
            check.serviceWinAudioEndpointBuilderStatus = true;
            Assert.Equal(csAudioCheck.MULTIMEDIA_CLASS_SCHEDULER_SERVICE_ERROR, check.ConfigCheckResult());
            check.serviceWinMultiMediaClassStatus = true;
            Assert.Equal(0, check.ConfigCheckResult());
        }

        [Fact]
        public void VolumeCheckReportsEndpointThenMuteThenVolume()
        {
            // The endpoint check comes first, so a muted or quiet volume is reported only once a
            // default endpoint was found.
            Assert.Equal(csAudioCheck.VOLUME_RESULT_ERROR_ENDPOINT, check.VolumeCheckResult());
            check.defaultEndpointStatus = true;
            Assert.Equal(csAudioCheck.VOLUME_RESULT_ERROR_MUTED, check.VolumeCheckResult());
            check.defaultEndpointMuteStatus = true;
            Assert.Equal(csAudioCheck.VOLUME_RESULT_ERROR_VOLUME, check.VolumeCheckResult());
            check.defaultEndpointVolumeStatus = true;
            Assert.Equal(csAudioCheck.VOLUME_RESULT_SUCCESS, check.VolumeCheckResult());
        }

        [Fact]
        public void DeviceCheckReportsDeviceThenDriver()
        {
            // 1 means no audio device and 2 means a device with a driver fault; 0 needs both
            // flags.
            Assert.Equal(1, check.DeviceCheckResult());
            check.audioDeviceStatus = true;
            Assert.Equal(2, check.DeviceCheckResult());
            check.audioDriverStatus = true;
            Assert.Equal(0, check.DeviceCheckResult());
        }

        [Fact]
        public void EndpointResultReportsLeftThenRight()
        {
            // A new result has both channels false, so the left channel's code 1 wins over the
            // right's code 2.
            csAudioCheck.AudioEndpointResult endpoint = new csAudioCheck.AudioEndpointResult();
            Assert.Equal(1, check.AudioEndpointTestResult(endpoint));
            endpoint.leftChannelResult = true;
            Assert.Equal(2, check.AudioEndpointTestResult(endpoint));
            endpoint.rightChannelResult = true;
            Assert.Equal(0, check.AudioEndpointTestResult(endpoint));
        }
    }
}
