/*
 * Holds the shared state of the audio diagnostic: service, device, driver and default-endpoint
 * flags, per-endpoint channel results, and the endpoint info saved before volumes change. Init
 * sizes and clears the result array and must run before any page indexes TestResult. The
 * CheckResult methods test their flags in a fixed order and return the code of the first failure.
 * RestoreVolumeSetting writes saved per-channel levels back and clears the changed flags, so
 * repeated calls do nothing.
 */
using System;
using System.IO;
using AudioEndpointsCtrl;

namespace TelteVel
{
    class csAudioCheck
    {
        /// <summary>
        /// These codes are distinct bits so sendReportData can OR several failures into one mask;
        /// e.g. a failed audio service plus a failed driver gives 0x11.
        /// </summary>
        public const int WIN_AUDIO_SERVICE_ERROR = 0x00000001;
        public const int WIN_AUDIO_ENDPOINT_BUILDER_SERVICE_ERROR = 0x00000002;
        public const int MULTIMEDIA_CLASS_SCHEDULER_SERVICE_ERROR = 0x00000004;
        public const int WINDOWS_AUDIO_DEVICE_ERROR = 0x00000008;
        public const int WINDOWS_AUDIO_DRIVER_ERROR = 0x00000010;

        /// <summary>
        /// Volume codes are whole values rather than bits, and only one is returned at a time.
        /// </summary>
        public const int VOLUME_RESULT_SUCCESS              = 0x00000000;
        public const int VOLUME_RESULT_ERROR_ENDPOINT       = 0x00001001;
        public const int VOLUME_RESULT_ERROR_VOLUME         = 0x00001002;
        public const int VOLUME_RESULT_ERROR_MUTED          = 0x00001003;

        /// <summary>
        /// Static, so it is computed once, when the type is first used.
        /// </summary>
        public static string WORKING_DIR =  System.IO.Path.Combine(Environment.GetFolderPath( Environment.SpecialFolder.CommonApplicationData), @"MellaDor\HP Support Framework\RESOURCES\TEMP\TelteVel");

        public csAudioCheck()
        {
            // Starts empty. RestoreVolumeSetting indexes its fVolumeLevel and fVolumeScalar arrays
            // at 0 and 1, so those must be filled before either changed flag is set.
            CurrentEndPointInfo = new AudioEndpointsCtrl.AudioEndpointsCtrl.AudioEndpointInfo();
        }

        public void Init(int  iCount)
        {
            // The pages bound their TestResult loops by this count, so it must equal the array
            // length set on the next line.
            iAudioEndpointCount = iCount;

            // Struct array, so every entry exists at once; the loop sets each ID to an empty
            // string instead of leaving it null.
            this.TestResult = new AudioEndpointResult[iCount];
            for (int index = 0; index < iCount; index++)
            {
                TestResult[index].hasTested = false;
                TestResult[index].strEndpointID = "";
                TestResult[index].isDefault = false;
                TestResult[index].audioEndpointStatus = false;
                TestResult[index].leftChannelResult = false;
                TestResult[index].rightChannelResult = false;
            }
            // serviceWinMultiMediaClassStatus and bGeneraCheckComplete are not reset here and keep
            // whatever values they already had.
            serviceWinAudioStatus = false;
            serviceWinAudioEndpointBuilderStatus = false;
            
            audioDeviceStatus = false;
            audioDriverStatus = false;
            defaultEndpointStatus = false;
            defaultEndpointVolumeStatus = false;
            defaultEndpointVolumeLowStatusBits = 0x00000000;
            
            leftChannelVolumeChanged = false;
            rightChannelVolumeChanged = false;
            defaultEndpointMuteStatus = false;
            bPlayWaveError = false;
            bFileError = false;
        }

        /// <summary>
        /// check the audio endpoint's config
        /// </summary>
        /// <returns></returns>
        public int ConfigCheckResult()
        {
            // Checks run in order and the first failure wins; e.g. with both audio services down,
            // only WIN_AUDIO_SERVICE_ERROR (1) is returned.
            if( serviceWinAudioStatus == false)
            {
                return WIN_AUDIO_SERVICE_ERROR;
            }
            if( serviceWinAudioEndpointBuilderStatus == false)
            {
                return WIN_AUDIO_ENDPOINT_BUILDER_SERVICE_ERROR;
            }
            if (serviceWinMultiMediaClassStatus == false)
            {
                return MULTIMEDIA_CLASS_SCHEDULER_SERVICE_ERROR;
            }
            return 0;
        }

        /// <summary>
        /// Check the default audio endpoint's volume and mute status
        /// </summary>
        /// <returns></returns>
        public int VolumeCheckResult()
        {
            // Order is endpoint, then mute, then volume. A false defaultEndpointMuteStatus yields
            // VOLUME_RESULT_ERROR_MUTED, so a true value is what passes this step.
            if      (defaultEndpointStatus == false)
                return VOLUME_RESULT_ERROR_ENDPOINT;
            else if (defaultEndpointMuteStatus == false)
                return VOLUME_RESULT_ERROR_MUTED;
            else if (defaultEndpointVolumeStatus == false)
                return VOLUME_RESULT_ERROR_VOLUME;
            else
                return VOLUME_RESULT_SUCCESS;
        }
        /// <summary>
        /// Check the default audio endpoint's device driver status.
        /// </summary>
        /// <returns></returns>
        public int DeviceCheckResult()
        {
            // Returns 1 for a device failure, 2 for a driver failure (checked only once the device
            // has passed), and 0 otherwise.
            if (audioDeviceStatus == false)
            {
                return 1;
            }
            if (audioDriverStatus == false)
            {
                return 2;
            }
            return 0;
        }

        /// <summary>
        /// Check this audio endpoint's result: left and right.
        /// </summary>
        /// <returns></returns>
        public int AudioEndpointTestResult(AudioEndpointResult endpoint)
        {
            // Left is tested first, so an endpoint failing both channels reports 1; a result of 2
            // means left passed and right failed.
            if (endpoint.leftChannelResult == false)
            {
                return 1;
            }
            if (endpoint.rightChannelResult == false)
            {
                return 2;
            }

            return 0;
        }

        public void RestoreVolumeSetting()
        {
            // Each channel is restored on its own, with channel index 0 for left and 1 for right,
            // from the values saved in CurrentEndPointInfo.
            if (leftChannelVolumeChanged == true)
            {
                AudioEndpointsCtrl.AudioEndpointsCtrl.setAudioPlayStatus(1);
                AudioEndpointsCtrl.AudioEndpointsCtrl endpointCtrl = new AudioEndpointsCtrl.AudioEndpointsCtrl();
                endpointCtrl.ConfigAudioEndpointBalance(this.CurrentEndPointInfo.strDeviceID, 0, this.CurrentEndPointInfo.fVolumeLevel[0], this.CurrentEndPointInfo.fVolumeScalar[0]);
                // Clearing the flag makes a later call a no-op for this channel until it is
                // changed again.
                leftChannelVolumeChanged = false;
            }

            if( rightChannelVolumeChanged == true)
            {
                AudioEndpointsCtrl.AudioEndpointsCtrl.setAudioPlayStatus(1);
                AudioEndpointsCtrl.AudioEndpointsCtrl endpointCtrl = new AudioEndpointsCtrl.AudioEndpointsCtrl();
                endpointCtrl.ConfigAudioEndpointBalance(this.CurrentEndPointInfo.strDeviceID, 1, this.CurrentEndPointInfo.fVolumeLevel[1], this.CurrentEndPointInfo.fVolumeScalar[1]);
                rightChannelVolumeChanged = false;
            }
        }


        /// <summary>
        /// Value type, so a copy passed to AudioEndpointTestResult cannot change the array; updates
        /// must go through TestResult[index], as the pages do.
        /// </summary>
        public struct AudioEndpointResult
        {
            public bool hasTested;
            public string strEndpointID;
            public bool isDefault;
            public bool audioEndpointStatus;
            public bool leftChannelResult;
            public bool rightChannelResult;
        }

        public bool leftChannelVolumeChanged;
        public bool rightChannelVolumeChanged;

        public int iAudioEndpointCount;
        public AudioEndpointResult[] TestResult;
        public AudioEndpointsCtrl.AudioEndpointsCtrl.AudioEndpointInfo CurrentEndPointInfo; //Used to store original endpoint initial info.

        public bool serviceWinAudioStatus;
        public bool serviceWinAudioEndpointBuilderStatus;
        public bool serviceWinMultiMediaClassStatus;
        public bool audioDeviceStatus;
        public bool audioDriverStatus;
        public bool defaultEndpointStatus;
        public bool defaultEndpointVolumeStatus;
        /// <summary>
        /// Bit mask that Init resets to zero.
        /// </summary>
        public UInt32 defaultEndpointVolumeLowStatusBits;
        public bool defaultEndpointMuteStatus;

        // Indicates if general check was complete
        public bool bGeneraCheckComplete;
        // Error while trying to read wav file
        public bool bFileError;
        // Error while trying to play wav file
        public bool bPlayWaveError;
    }
}
