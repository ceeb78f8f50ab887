using System;
using System.Management;
using System.ServiceProcess;
using System.Runtime.InteropServices;

namespace AudioEndpointsCtrl
{
    public class AudioEndpointsCtrl
    {
        /// <summary>
        /// device state is active.
        /// //设备开启状态
        /// </summary>
        public const uint DEVICE_STATE_ACTIVE = 0x00000001;

        /// <summary>
        /// device state is disabled.
        /// //设备禁用
        /// </summary>
        public const uint DEVICE_STATE_DISABLED = 0x00000002;

        /// <summary>
        /// device state is not present.
        /// //设备不存在
        /// </summary>
        public const uint DEVICE_STATE_NOTPRESENT = 0x00000004;

        /// <summary>
        /// device state is unplugged.
        /// //设备拔出
        /// </summary>
        public const uint DEVICE_STATE_UNPLUGGED = 0x00000008;
        /// <summary>
        /// 获取声卡设备数量 dll中返回默认的设备数量
        /// </summary>
        /// <returns></returns>
        [DllImport("GetAudioEndpointInfo.dll")]
        public static extern int getAudioEndpointCount();
        /// <summary>
        /// 设置audioengine状态
        /// </summary>
        /// <returns></returns>
        [DllImport("GetAudioEndpointInfo.dll")]
        public static extern void setAudioPlayStatus(int iStatus);
        /// <summary>
        /// 获取当前默认可用的声卡设备
        /// </summary>
        /// <returns></returns>
        [DllImport("GetAudioEndpointInfo.dll")]
        private static extern int getDefaultAudioEndpoint(ref AudioEndpointInfo pAudioEndpointInfo);
        /// <summary>
        /// 根据声卡的endpoint指针获取该声卡的各个参数
        /// </summary>
        /// <returns></returns>
        [DllImport("GetAudioEndpointInfo.dll")]
        public static extern int getAudioEndpointByID([MarshalAs(UnmanagedType.LPWStr)] string audioEndpointID, ref AudioEndpointInfo pAudioEndpointInfo);
        /// <summary>
        /// 根据index序号获取该声卡的各个参数
        /// </summary>
        /// <returns></returns>
        [DllImport("GetAudioEndpointInfo.dll")]
        private static extern int getAudioEndpointByIndex(uint index, ref AudioEndpointInfo pAudioEndpointInfo);
        /// <summary>
        /// 设置声卡的静音
        /// </summary>
        /// <returns>0:成功,2:静音控制器特性不支持</returns>
        [DllImport("GetAudioEndpointInfo.dll")]
        private static extern int audioEndpointSetMute([MarshalAs(UnmanagedType.LPWStr)] string audioEndpointID, bool bMute);
        /// <summary>
        /// 设置声卡声道的音量
        /// </summary>
        /// <returns></returns>
        [DllImport("GetAudioEndpointInfo.dll")]
        private static extern int setEndpointChannelVolumeLevel([MarshalAs(UnmanagedType.LPWStr)] string audioEndpointID, uint nChannle,float fLevelDB);
        /// <summary>
        /// 设置声卡声道音量百分比控制
        /// </summary>
        /// <returns></returns>
        [DllImport("GetAudioEndpointInfo.dll")]
        private static extern int setEndpointChannelVolumeLevelScalar([MarshalAs(UnmanagedType.LPWStr)] string audioEndpointID, uint nChannle, float fLevel);
        /// <summary>
        /// 设置声卡主音量音量百分比控制
        /// </summary>
        /// <returns></returns>
        [DllImport("GetAudioEndpointInfo.dll")]
        private static extern int setEndpointMasterVolumeAndScalar([MarshalAs(UnmanagedType.LPWStr)] string audioEndpointID, float fLevelDB,float fLevel);
        /// <summary>
        /// 声卡播放wav格式的文件，需要已经设置好声卡音量参数
        /// </summary>
        /// <returns></returns>
        [DllImport("GetAudioEndpointInfo.dll")]
        public static extern int playOnSelectedAudioEndpoint([MarshalAs(UnmanagedType.LPWStr)] string pEndpointID, [MarshalAs(UnmanagedType.LPWStr)] string sAudioSrc,int iBalance);

        /// <summary>
        /// Holds no state. Every method works through the native DLL, so instances are
        /// interchangeable.
        /// </summary>
        public AudioEndpointsCtrl()
		{
        }
        public uint getCurrentDefaultAudioEndpoint(ref AudioEndpointInfo pAudioEndpointInfo)
        {
            uint ret = 0;
            // Unlike the by-index lookup, the strings and arrays are read even when the native
            // call fails. That means pointer fields left by a failed call are still passed to
            // PtrToStringAuto and Marshal.Copy. The native code must return 0 pointers or valid
            // ones in that case.
            ret = (uint)getDefaultAudioEndpoint(ref pAudioEndpointInfo);
            #region intptr->string
            // PtrToStringAuto reads the pointer as a Unicode string on the Unicode platforms .NET
            // Framework runs on, and it returns null for a zero pointer. The native buffers have
            // to stay valid until these copies are made.
            pAudioEndpointInfo.strDeviceDesc = Marshal.PtrToStringAuto(pAudioEndpointInfo.pDeviceDesc);
            pAudioEndpointInfo.strDeviceFriendlyName = Marshal.PtrToStringAuto(pAudioEndpointInfo.pDeviceFriendlyName);
            pAudioEndpointInfo.strDeviceID = Marshal.PtrToStringAuto(pAudioEndpointInfo.pDeviceID);
            pAudioEndpointInfo.strDeviceInterfaceName = Marshal.PtrToStringAuto(pAudioEndpointInfo.pDeviceInterfaceName);
            #endregion
            #region 声卡设备声道参数
            if (pAudioEndpointInfo.iChannelCount > 0)
            {
                /*通过Marshal.Copy拷贝指定长度的 非托管的非托管内存指针pAudioEndpointInfo.pVolumeLevel指向的内存
                *托管数组中，以下是把两个float数组从声卡设备对应的指针信息中拷贝出来
                */
                pAudioEndpointInfo.fVolumeLevel = new float[pAudioEndpointInfo.iChannelCount];//每个通道的音量 以分贝表示
                // Copies iChannelCount floats from native memory into the managed array. The
                // native side must have allocated at least that many, or this reads past its
                // buffer. Convert.ToInt32 throws if the count is above int.MaxValue.
                Marshal.Copy(pAudioEndpointInfo.pVolumeLevel, pAudioEndpointInfo.fVolumeLevel, 0, Convert.ToInt32(pAudioEndpointInfo.iChannelCount));
                pAudioEndpointInfo.fVolumeScalar = new float[pAudioEndpointInfo.iChannelCount];//每个通道音量的百分比显示
                Marshal.Copy(pAudioEndpointInfo.pVolumeScalar, pAudioEndpointInfo.fVolumeScalar, 0, Convert.ToInt32(pAudioEndpointInfo.iChannelCount));
            }
            #endregion

            return ret;
        }
        /// <summary>
        /// 根据声卡设备的ID获取该声卡的各个参数
        /// </summary>
        /// <param name="audioEndpointID"></param>
        /// <param name="pAudioEndpointInfo"></param>
        /// <returns></returns>
        public uint getAudioEndpointInfoByID(string audioEndpointID, ref AudioEndpointInfo pAudioEndpointInfo)
        {
            uint ret = 0;
            // Same as above: the native result is returned to the caller, but the conversion runs
            // either way.
            ret = (uint)getAudioEndpointByID(audioEndpointID, ref pAudioEndpointInfo);
            #region intptr->string
            pAudioEndpointInfo.strDeviceDesc = Marshal.PtrToStringAuto(pAudioEndpointInfo.pDeviceDesc);//intPtr是指dll中的char数组变量 从dll中读到一个string的描述
            pAudioEndpointInfo.strDeviceFriendlyName = Marshal.PtrToStringAuto(pAudioEndpointInfo.pDeviceFriendlyName);
            pAudioEndpointInfo.strDeviceID = Marshal.PtrToStringAuto(pAudioEndpointInfo.pDeviceID);
            pAudioEndpointInfo.strDeviceInterfaceName = Marshal.PtrToStringAuto(pAudioEndpointInfo.pDeviceInterfaceName);
            #endregion
            #region 声卡设备声道参数 把值从unmanaged内存中拷贝到托管内存
            if (pAudioEndpointInfo.iChannelCount > 0)
            {
                /*通过Marshal.Copy拷贝指定长度的 非托管的非托管内存指针pAudioEndpointInfo.pVolumeLevel指向的内存
                *托管数组中，以下是把两个float数组从声卡设备对应的指针信息中拷贝出来
                */
                pAudioEndpointInfo.fVolumeLevel = new float[pAudioEndpointInfo.iChannelCount];//每个通道的音量 以分贝表示
                Marshal.Copy(pAudioEndpointInfo.pVolumeLevel, pAudioEndpointInfo.fVolumeLevel, 0, Convert.ToInt32(pAudioEndpointInfo.iChannelCount));
                pAudioEndpointInfo.fVolumeScalar = new float[pAudioEndpointInfo.iChannelCount];//每个通道音量的百分比显示
                Marshal.Copy(pAudioEndpointInfo.pVolumeScalar, pAudioEndpointInfo.fVolumeScalar, 0, Convert.ToInt32(pAudioEndpointInfo.iChannelCount));
            }
            #endregion

            return ret;
        }
        /// <summary>
        /// 根据声卡设备的序号获取该声卡的各个参数
        /// </summary>
        /// <param name="index"></param>
        /// <param name="pAudioEndpointInfo"></param>
        /// <returns></returns>
        public uint getAudioEndpointInfoByIndex(uint index, ref AudioEndpointInfo pAudioEndpointInfo)
        {
            uint ret = 0;
            // A struct boxed for Equals(null) is never null, so this branch never runs and the
            // method can only return 0 or 2.
            if (pAudioEndpointInfo.Equals(null))
            {
                ret = 1;
            }
            else//pAudioEndpointInfo的实例
            {
                // Strings and channel arrays are converted only when the native lookup returns 0.
                // On failure, the string and array fields keep whatever the caller's struct
                // already held.
                if (getAudioEndpointByIndex(index, ref pAudioEndpointInfo) == 0)
                {

                    pAudioEndpointInfo.strDeviceDesc = Marshal.PtrToStringAuto(pAudioEndpointInfo.pDeviceDesc);
                    pAudioEndpointInfo.strDeviceFriendlyName = Marshal.PtrToStringAuto(pAudioEndpointInfo.pDeviceFriendlyName);
                    pAudioEndpointInfo.strDeviceID = Marshal.PtrToStringAuto(pAudioEndpointInfo.pDeviceID);
                    pAudioEndpointInfo.strDeviceInterfaceName = Marshal.PtrToStringAuto(pAudioEndpointInfo.pDeviceInterfaceName);
                    #region 声卡设备声道参数
                    if (pAudioEndpointInfo.iChannelCount > 0)
                    {

                        pAudioEndpointInfo.fVolumeLevel = new float[pAudioEndpointInfo.iChannelCount];//每个通道的音量 以分贝表示
                        Marshal.Copy(pAudioEndpointInfo.pVolumeLevel, pAudioEndpointInfo.fVolumeLevel, 0, Convert.ToInt32(pAudioEndpointInfo.iChannelCount));
                        pAudioEndpointInfo.fVolumeScalar = new float[pAudioEndpointInfo.iChannelCount];//每个通道音量的百分比显示
                        Marshal.Copy(pAudioEndpointInfo.pVolumeScalar, pAudioEndpointInfo.fVolumeScalar, 0, Convert.ToInt32(pAudioEndpointInfo.iChannelCount));
                    }
                    #endregion
                }
                else
                {
                    ret = 2;
                }
            }
            return ret;
        }
        /// <summary>
        /// 获取所有声卡设备的各个参数
        /// </summary>
        /// <param name="pAudioEndpointsInfo"></param>
        /// <returns></returns>
        public uint getAllAudioEndpointsInfo(ref AudioEndpointInfo[] pAudioEndpointsInfo)
        {
            uint ret = 0;
            int iCount = getAudioEndpointCount();
            // The loop writes into the caller's array by index, so the array must hold at least
            // getAudioEndpointCount() entries or it throws IndexOutOfRange. It stops at the first
            // failure, which leaves later entries untouched and returns 1. A count of zero or
            // below skips the loop and returns 0.
            for (uint i = 0; i < iCount; i++)
            {
                //generate failure
                if (getAudioEndpointInfoByIndex(i, ref pAudioEndpointsInfo[i]) != 0)
                {
                    ret = 1;
                    break;
                }
            }

            return ret;
        }
        /// <summary>
        /// 设置静音状态
        /// </summary>
        /// <param name="audioEndpointID"></param>
        /// <param name="mute"></param>
        /// <returns></returns>
        public  int ConfigAudioEndpointMuteStatus(string audioEndpointID, bool mute)
        {
            int ret = audioEndpointSetMute(audioEndpointID, mute);

            return ret;
        }
        /// <summary>
        /// 获取当前声卡设备的状态
        /// </summary>
        /// <param name="audioEndpointInfos"></param>
        /// <returns></returns>
        public string getAudioEndpointStatus(AudioEndpointInfo audioEndpointInfos)
        {
            string ret = "";
            // dwState is matched as an exact value. A combination of flags, such as 0x3, is not
            // one of the four cases and comes out as "Error".
            switch(audioEndpointInfos.dwState)
            {
                case DEVICE_STATE_ACTIVE:
                    ret = "Active";
                    break;
                case DEVICE_STATE_DISABLED:
                    ret = "Disabled";
                    break;
                case DEVICE_STATE_NOTPRESENT:
                    ret = "Not Present";
                    break;
                case DEVICE_STATE_UNPLUGGED:
                    ret = "UnPlugged";
                    break;
                default:
                    ret = "Error";
                    break;
            }

            return ret;
        }
        /// <summary>
        /// 设置声卡音量dB
        /// </summary>
        /// <param name="audioEndpointID">声卡ID</param>
        /// <param name="nChannel">声道</param>
        /// <param name="fVolumeDB">要设置的音量</param>
        /// <returns></returns>
        public int ConfigAudioEndpointChannelVolume(string audioEndpointID, uint nChannel, float fVolumeDB)
        {
            int ret = setEndpointChannelVolumeLevel(audioEndpointID, nChannel, fVolumeDB);

            return ret;
        }
        /// <summary>
        /// 设置声卡音量百分比
        /// </summary>
        /// <param name="audioEndpointID"></param>
        /// <param name="nChannel"></param>
        /// <param name="fScalar"></param>
        /// <returns></returns>
        public int ConfigAudioEndpointChannelScalar(string audioEndpointID, uint nChannel, float fScalar)
        {
            int ret = setEndpointChannelVolumeLevelScalar(audioEndpointID, nChannel, fScalar);

            return ret;
        }
        /// <summary>
        /// 设置声卡主音量与百分比
        /// </summary>
        /// <param name="audioEndpointID"></param>
        /// <param name="fVolumeDB"></param>
        /// <param name="fScalar"></param>
        /// <returns></returns>
        public int ConfigAudioEndpointMasterVolumeScalar(string audioEndpointID,float fVolumeDB,float fScalar)
        {
            return setEndpointMasterVolumeAndScalar(audioEndpointID, fVolumeDB,fScalar);
        }
        /// <summary>
        /// 音量平衡 分别设置左右音量与百分比
        /// </summary>
        /// <param name="audioEndpointID"></param>
        /// <param name="iChannel"></param>
        /// <param name="fVolume"></param>
        /// <param name="fScalar"></param>
        /// <returns></returns>
        public int ConfigAudioEndpointBalance(string audioEndpointID, uint iChannel, float fVolume,float fScalar)
        {
            int ret = 0;
            ret = ConfigAudioEndpointChannelVolume(audioEndpointID, iChannel, fVolume);
            // ret holds only the scalar call's result, because the dB call's result is
            // overwritten. Both calls always run, dB first and scalar second, so the scalar
            // setting is the one applied last.
            ret = ConfigAudioEndpointChannelScalar(audioEndpointID, iChannel, fScalar);
            return ret;
        }

        /// <summary>
        /// 声卡设备的各个参数
        /// </summary>
        public struct AudioEndpointInfo
        {
            /// <summary>
            /// intPtr指向声卡设备的ID
            /// </summary>
            public IntPtr pDeviceID;
            /// <summary>
            /// 声卡ID
            /// </summary>
            public string strDeviceID;
            /// <summary>
            /// 声卡状态
            /// </summary>
            public uint dwState;
            /// <summary>
            /// 设备接口名称intptr
            /// </summary>
            public IntPtr pDeviceInterfaceName;
            /// <summary>
            /// 设备接口名称
            /// </summary>
            public string strDeviceInterfaceName;
            /// <summary>
            /// 声卡描述intptr
            /// </summary>
            public IntPtr pDeviceDesc;
            /// <summary>
            /// 声卡描述
            /// </summary>
            public string strDeviceDesc;
            /// <summary>
            /// 设备友好名intptr
            /// </summary>
            public IntPtr pDeviceFriendlyName;
            /// <summary>
            /// 设备友好名
            /// </summary>
            public string strDeviceFriendlyName;
            /// <summary>
            /// 声卡设备声道数目
            /// </summary>
            public uint iChannelCount;
            /// <summary>
            /// 声卡设备的声道音量intptr
            /// </summary>
            public IntPtr pVolumeLevel;
            /// <summary>
            /// 声卡设备声道音量
            /// </summary>
            public float[] fVolumeLevel;
            /// <summary>
            /// 声卡设备的声音通道音量百分比intptr
            /// </summary>
            public IntPtr pVolumeScalar;
            /// <summary>
            /// 声卡设备音量百分比
            /// </summary>
            public float[] fVolumeScalar;
            /// <summary>
            /// 设备主音量调节
            /// </summary>
            public float fMasterVolumeLevel;
            /// <summary>
            /// 设备主音量调节
            /// </summary>
            public float fMasterVolumeScalar;
            /// <summary>
            /// Hardware support mask.
            /// mask is a volume range structure
            /// </summary>
            public uint dHardwareSupportMask;

            /// <summary>
            /// Mute state.
            /// 静音状态
            /// </summary>
            public bool bMute;

            /// <summary>
            /// Minimum volume range.
            /// </summary>
            public float fVolumeRangeMinDB;

            /// <summary>
            /// Maximum volume range.
            /// </summary>
            public float fVolumeRangeMaxDB;

            /// <summary>
            /// Stepping size of the volume range.
            /// </summary>
            public float fVolumeRangeIncrementDB;

            /// <summary>
            /// Volume steps.
            /// 音量步
            /// </summary>
            public uint dVolumeStep;

            /// <summary>
            /// Volume step count.
            /// 音量递进个数
            /// </summary>
            public uint dVolumeStepCount;

            /// <summary>
            /// Whether to support Volume Control
            /// 是否支持音量控制器
            /// </summary>
            public bool bSupportVolumeCtrl;

            /// <summary>
            /// Whether to support Mute Control
            /// 是否支持静音控制器
            /// </summary>
            public bool bSupportMuteCtrl;

            /// <summary>
            /// Whether to support Meter Control
            /// </summary>
            public bool bSupportMeterCtrl;
        }
    }


    /// <summary>
    /// 声卡设备需要的window服务项
    /// </summary>
    class AudioServcieCheck
    {
        //多媒体类调度程序
        public ServiceController sMultimediaClassScheduler;
        //window audio
        public ServiceController sWindowAudio; 
        //window audio endpoint builder
        public ServiceController sWindowAudioEndpointBuilder; 


        public AudioServcieCheck()
        {
            sMultimediaClassScheduler = null;
            sWindowAudio = null;
            sWindowAudioEndpointBuilder = null;
            // A service is found by its English display name, so on a Windows install where the
            // display names differ, the field stays null. If two services share a name, the last
            // one in enumeration order wins.
            ServiceController[] services = ServiceController.GetServices();
            foreach (ServiceController service in services)
            {
                if (service.DisplayName == "Multimedia Class Scheduler")
                {
                    sMultimediaClassScheduler = service;
                }
                else if (service.DisplayName == "Windows Audio")
                {
                    sWindowAudio = service;
                }
                else if (service.DisplayName == "Windows Audio Endpoint Builder")
                {
                    sWindowAudioEndpointBuilder = service;
                }
            }
        }
        /// <summary>
        /// 获取服务状态
        /// </summary>
        /// <param name="sc"></param>
        /// <returns></returns>
        public string getServcieStatus(ServiceController sc)
        {
            string status = "Error";
            // A service that was not found reports "Error", the same text as an unlisted status.
            if (sc == null)
            {
                return status;
            }
            switch (sc.Status)
            {
                case ServiceControllerStatus.Paused:
                    status = "Paused";
                    break;
                case ServiceControllerStatus.Running:
                    status = "Running";
                    break;
                case ServiceControllerStatus.ContinuePending:
                    status = "ContinuePending";
                    break;
                case ServiceControllerStatus.PausePending:
                    status = "PausePending";
                    break;
                case ServiceControllerStatus.StartPending:
                    status = "StartPending";
                    break;
                case ServiceControllerStatus.Stopped:
                    status = "Stopped";
                    break;
                case ServiceControllerStatus.StopPending:
                    status = "StopPending";
                    break;
            }
            return status;
        }
        /// <summary>
        /// 重启声卡服务
        /// </summary>
        /// <param name="sc"></param>
        public void restartWinService(ServiceController sc)
        {
            // This only starts the service; it never stops it first. On a service that is already
            // running, Start raises InvalidOperationException, which is swallowed here, so nothing
            // changes. The wait gives up after 30 seconds, so a service that fails to start does
            // not block the caller, which reads the status again.
            if (sc != null)
            {
                try
                {
                    sc.Start();
                    sc.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(30));
                }
                catch (System.InvalidOperationException)
                {
                }
                catch (System.ServiceProcess.TimeoutException)
                {
                }
            }
        }
    }
    /// <summary>
    /// 音频设备其他参数
    /// </summary>
    class AudioDeviceInfoWMI
    {
        public struct SoundDeviceInfoWMI
        { 

            /// <summary>
            /// Availability of the device
            /// </summary>
            public UInt16 Availability;
            public String Caption;
            public uint ConfigManagerErrorCode;
            public bool ConfigManagerUserConfig;
            public String CreationClassName;
            public String Description;
            public String DeviceID;
            public UInt16 DMABufferSize;
            public bool ErrorCleared;
            public String ErrorDescription;
            public DateTime InstallDate;
            public uint LastErrorCode;
            public String Manufacturer;
            public uint MPU401Address;
            public String Name;
            public String PNPDeviceID;
            public UInt16[] PowerManagementCapabilities;
            public bool PowerManagementSupported;
            public String ProductName;
            public String Status;
            public UInt16 StatusInfo;
            public String SystemCreationClassName;
            public String SystemName;
        };

        public SoundDeviceInfoWMI[] audioDeviceInfo;
        public uint audioDevcieCount;
        public AudioDeviceInfoWMI()
        {
            audioDeviceInfo = null;
            // The WMI query runs twice, once here to count and once to fill. If the device set
            // changes between the two, the fill can index past the array.
            audioDevcieCount = getAudioDeviceCountWMI();
            if (audioDevcieCount != 0)
            {
                audioDeviceInfo = new SoundDeviceInfoWMI[audioDevcieCount];
            }
            else
            {
                audioDeviceInfo = null;
            }
            // With no devices, the array is null and the fill below is still called. If the second
            // query then returns a device, writing into the null array throws.
            getAudioDevcieInfoWMI(ref audioDeviceInfo);
        }
        /// <summary>
        /// 声卡设备状态
        /// </summary>
        /// <param name="audioDevice"></param>
        /// <param name="statusString"></param>
        /// <returns></returns>
        public uint getAudioDriverStatus(SoundDeviceInfoWMI audioDevice, ref string statusString)
        {
            // The raw code is returned unchanged. A code above 31 gets the default text, but the
            // caller still receives the number.
            uint iStatus = audioDevice.ConfigManagerErrorCode;
            switch (audioDevice.ConfigManagerErrorCode)
            {
                case 0:
                    statusString = "Device is working properly";
                    //OK, device if working properly
                    break;
                case 1:
                    statusString = "Device is not configured correctly";
                    //This device is not configured correctly.
                    break;
                case 2:
                    statusString = "Windows cannot load the driver for this device";
                    //Windows cannot load the driver for this device.
                    break;
                case 3:
                    statusString = "Driver for this device might be corrupted, or the system may be low on memory or other resources";
                    //The driver for this device might be corrupted, or your
                    //system may be running low on memory or other resources
                    break;
                case 4:
                    statusString = "Device is not working properly. One of its drivers or the registry might be corrupted";

                    //This device is not working properly.One of its drivers or the registry might be corrupted.
                    break;
                case 5:
                    statusString = "Driver for the device requires a resource that Windows cannot manage";
                    //The driver for this device needs a resource that Windows cannot manage.
                    break;
                case 6:
                    statusString = "Boot configuration for the device conflicts with other devices";
                    //The boot configuration for this device conflicts with other devices.
                    break;
                case 7:
                    statusString = "Cannot filter";
                    //Cannot filter.
                    break;
                case 8:
                    statusString = "Driver loader for the device is missing";
                    //The driver loader for the device is missing.
                    break;
                case 9:
                    statusString = "Device is not working properly. The controlling firmware is incorrectly reporting the resources for the device";
                    //The controlling firmware is incorrectly reporting the resources
                    //for this device.
                    break;
                case 10:
                    statusString = "Device cannot start";
                    //this device cannot start
                    break;
                case 11:
                    statusString = "Device failed";
                    //this device failed
                    break;
                case 12:
                    statusString = "Device cannot find enough free resources to use";
                    //This device cannot find enough free resources it can use. If you want to use this device, you will need to disable one of the other devices on this system
                    break;
                case 13:
                    statusString = "Windows cannot verify the device's resources";
                    //Windows cannot verify this device's resources
                    break;
                case 14:
                    statusString = "Device cannot work properly until the computer is restarted";
                    //This device cannot work properly until you restart your computer
                    break;
                case 15:
                    statusString = "Device is not working properly due to a possible re-enumeration problem";
                    //This device is not working properly because there is probably a re-
                    //enumeration problem.
                    break;
                case 16:
                    statusString = "Windows cannot identify all of the resources that the device uses";
                    //Windows cannot identify all the resources this device uses.
                    break;
                case 17:
                    statusString = "Device is requesting an unknown resource type";
                    //This device is asking for an unknown resource type.
                    break;
                case 18:
                    statusString = "Device drivers must be reinstalled";
                    //Reinstall the drivers for this device.
                    break;
                case 19:
                    statusString = "Failure using the VxD loader";
                    //Failure using the VxD loader.
                    break;
                case 20:
                    statusString = "Registry might be corrupted";
                    //Your registry might be corrupted.
                    break;
                case 21:
                    statusString = "System failure. If changing the device driver is ineffective, see the hardware documentation. Windows is removing the device";
                    //System failure: Try changing the driver for this device. If that
                    //does not work, see your hardware documentation. Windows is
                    //removing this device.
                    break;
                case 22:
                    statusString = "Device is disabled";
                    //This device is disabled.
                    break;
                case 23:
                    statusString = "System failure. If changing the device driver is ineffective, see the hardware documentation";
                    //System failure: Try changing the driver for this device. If that
                    //doesn't work, see your hardware documentation.
                    break;
                case 24:
                    statusString = "Device is not present, not working properly, or does not have all of its drivers installed";
                    //This device is not present, is not working properly, or does not
                    //have all its drivers installed.
                    break;
                // Codes 25 and 26 produce the same text.
                case 25:
                    statusString = "Windows is still setting up the device";
                    //Windows is still set up the device.
                    break;
                case 26:
                    statusString = "Windows is still setting up the device";
                    //Windows is still set up the device.
                    break;
                case 27:
                    statusString = "Device does not have valid log configuration";
                    //This device does not have valid log configuration.
                    break;
                case 28:
                    statusString = "Device drivers are not installed";
                    //The drivers for this device are not installed.
                    break;
                case 29:
                    statusString = "Device is disabled. The device firmware did not provide the required resources";
                   // This device is disabled because the firmware of the device did
                    //not give it the required resources.
                    break;
                case 30:
                    statusString = "Device is using an IRQ resource that another device is using";
                   // This device is using an Interrupt Request (IRQ) resource that
                    //another device is using.
                    break;
                case 31:
                    statusString = "Device is not working properly. Windows cannot load the required device drivers";
                     //    This device is not working properly because Windows cannot load
                    //the drivers required for this device.
                    break;
                default:
                    statusString = "Error No Audio Driver Status";
                    break;

            }
            return iStatus;
        }
        /// <summary>
        /// 获取声卡设备数量
        /// </summary>
        /// <returns></returns>
        private uint getAudioDeviceCountWMI()
        {
            uint count = 0;
            string strClassName = "Win32_SoundDevice";
            using (ManagementObjectSearcher searcher = new ManagementObjectSearcher("SELECT * FROM " + strClassName))
            using (ManagementObjectCollection devices = searcher.Get())
            {
                foreach (ManagementObject queryObj in devices)
                {
                    count++;
                }
            }
            return count;
        }
        /// <summary>
        /// 获取声卡设备信息
        /// </summary>
        /// <returns></returns>
        private void getAudioDevcieInfoWMI(ref SoundDeviceInfoWMI[] soundDeviceList)
        {
            string strClassName = "Win32_SoundDevice";
            int i = 0;
            ManagementObjectSearcher searcher = new ManagementObjectSearcher("SELECT * FROM " + strClassName);
            ManagementObjectCollection devices = searcher.Get();
            // Fills entries in the order WMI returns them. It relies on the count query having
            // seen at least as many objects.
            foreach (ManagementObject queryObj in devices)
            {
                soundDeviceList[i] = new SoundDeviceInfoWMI();
                foreach (PropertyData property
                     in queryObj.Properties)
                {
                    // Null WMI values are skipped, so those fields keep the struct's default:
                    // null, 0, false or DateTime.MinValue.
                    if (property.Value != null)
                    {
                        switch (property.Name)
                        {
                            case "Availability":
                                // Each cast must match the boxed WMI type exactly, because an
                                // unboxing cast does not convert. A type that differs from the one
                                // cast here throws InvalidCastException.
                                soundDeviceList[i].Availability = (ushort)property.Value;
                                break;
                            case "Caption":
                                soundDeviceList[i].Caption = (string)property.Value;
                                break;
                            case "ConfigManagerErrorCode":
                                soundDeviceList[i].ConfigManagerErrorCode = (uint)property.Value;
                                break;
                            case "ConfigManagerUserConfig":
                                soundDeviceList[i].ConfigManagerUserConfig = (bool)property.Value;
                                break;
                            case "CreationClassName":
                                soundDeviceList[i].CreationClassName = (string)property.Value;
                                break;
                            case "Description":
                                soundDeviceList[i].Description = (string)property.Value;
                                break;
                            case "DeviceID":
                                soundDeviceList[i].DeviceID = (string)property.Value;
                                break;
                            case "DMABufferSize":
                                soundDeviceList[i].DMABufferSize = (ushort)property.Value;
                                break;
                            case "ErrorCleared":
                                soundDeviceList[i].ErrorCleared = (bool)property.Value;
                                break;
                            case "ErrorDescription":
                                soundDeviceList[i].ErrorDescription = (string)property.Value;
                                break;
                            case "InstallDate":
                                // WMI delivers a datetime as a DMTF string, which is converted here.
                                soundDeviceList[i].InstallDate = ManagementDateTimeConverter.ToDateTime((string)property.Value);
                                break;
                            case "LastErrorCode":
                                soundDeviceList[i].LastErrorCode = (uint)property.Value;
                                break;
                            case "Manufacturer":
                                soundDeviceList[i].Manufacturer = (string)property.Value;
                                break;
                            case "MPU401Address":
                                soundDeviceList[i].MPU401Address = (uint)property.Value;
                                break;
                            case "Name":
                                soundDeviceList[i].Name = (string)property.Value;
                                break;
                            case "PNPDeviceID":
                                soundDeviceList[i].PNPDeviceID = (string)property.Value;
                                break;

                            case "PowerManagementCapabilities":
                                soundDeviceList[i].PowerManagementCapabilities = (ushort[])property.Value;                               
                                break;
                            case "PowerManagementSupported":
                                soundDeviceList[i].PowerManagementSupported = (bool)property.Value;
                                break;
                            case "ProductName":
                                soundDeviceList[i].ProductName = (string)property.Value;
                                break;
                            case "Status":
                                soundDeviceList[i].Status = (string)property.Value;
                                break;
                            case "StatusInfo":
                                soundDeviceList[i].StatusInfo = (ushort)property.Value;
                                break;
                            case "SystemCreationClassName":
                                soundDeviceList[i].SystemCreationClassName = (string)property.Value;
                                break;
                            case "SystemName":
                                soundDeviceList[i].SystemName = (string)property.Value;
                                break;
                            default:
                                break;


                        }
                    }
                }
                i++;
            }
            devices.Dispose();
            searcher.Dispose();
            return;
        }
    }
    /// <summary>
    /// Each instance reads an endpoint's volume once, at construction. PlayAudio then restores that
    /// snapshot, so any volume change made between construction and PlayAudio is overwritten.
    /// </summary>
    public class PlayAudioClass
    {
        string audioSrc;
        string audioEndpointID;
        int iBalance;
        AudioEndpointsCtrl.AudioEndpointInfo info;
        AudioEndpointsCtrl ctrl;
        uint iChannel;
        public PlayAudioClass(string id, string src, int iBal)
        {
            audioEndpointID = id;
            audioSrc = src;
            iBalance = iBal;
            // Reads the shared diagnostics object from application properties. It must have been
            // stored under "AudioDiags" before this object is built, or the cast gives null and
            // the assignment below throws.
            TelteVel.csAudioCheck audioDiagCheck = (TelteVel.csAudioCheck)System.Windows.Application.Current.Properties["AudioDiags"];
            ctrl = new AudioEndpointsCtrl();

            info = new AudioEndpointsCtrl.AudioEndpointInfo();
            // The return code is ignored. On failure, info keeps its default fields, so
            // fVolumeRangeMinDB is 0 and the volume arrays are null.
            ctrl.getAudioEndpointInfoByID(audioEndpointID, ref info);

            // AudioEndpointInfo is a struct, so the diagnostics object receives its own copy of
            // the fields. The float arrays inside it are shared references, not copies.
            audioDiagCheck.CurrentEndPointInfo = info;
            // Only the exact values -100 and 100 choose a channel to turn down. Every other balance
            // value keeps channel 0 here, but PlayAudio turns no channel down for it.
            if (iBalance == -100)
            {
                iChannel = 1;//右声道
            }
            else if (iBalance == 100)
            {
                iChannel = 0;//左声道
            }
            else//Both other wise use 0 channel by default
            {
                iChannel = 0;
            }
        }
        public int PlayAudio()
        {
            TelteVel.csAudioCheck audioDiagCheck = (TelteVel.csAudioCheck)System.Windows.Application.Current.Properties["AudioDiags"];

            // For a one-sided test (iBalance -100 or 100), the selected channel is set to the
            // endpoint's minimum dB with a scalar of 0 before playback. The other channel keeps its
            // level, so the test sound is heard on the other side only. For example, iBalance -100
            // picks channel 1 here, channel 1 is turned down, and the sound comes from channel 0.
            // A channel is turned down only when its level was read at construction to put back.
            bool bTurnDown = (iBalance == -100 || iBalance == 100) && info.fVolumeLevel != null && iChannel < info.fVolumeLevel.Length;
            if (bTurnDown)
            {
                ctrl.ConfigAudioEndpointBalance(audioEndpointID, iChannel, info.fVolumeRangeMinDB, 0);

                // These flags stay true from the turn-down until the restore below. Other code that
                // reads AudioDiags can tell that a channel is temporarily changed. If playback throws,
                // the flag is left set.
                if (iChannel == 0)
                {
                    audioDiagCheck.leftChannelVolumeChanged = true;
                }
                else
                {
                    audioDiagCheck.rightChannelVolumeChanged = true;
                }
            }

           // The restore below runs whether the play succeeded or not, and the play's result is
           // returned at the end. The native call is told that the volume must already be set
           // before it plays, which is why the balance change comes first.
           int playResult = AudioEndpointsCtrl.playOnSelectedAudioEndpoint(audioEndpointID, audioSrc, iBalance);

            // Puts back the per-channel dB level and scalar captured when this object was built,
            // undoing the change made before playback.
            if (bTurnDown)
            {
                ctrl.ConfigAudioEndpointBalance(audioEndpointID, iChannel, info.fVolumeLevel[iChannel], info.fVolumeScalar[iChannel]);

                if (iChannel == 0)
                {
                    audioDiagCheck.leftChannelVolumeChanged = false;
                }
                else
                {
                    audioDiagCheck.rightChannelVolumeChanged = false;
                }
            }
            // The playback's own result: 0 played, 1 file error, anything else a play error.
            return playResult;
        }

    }

}
