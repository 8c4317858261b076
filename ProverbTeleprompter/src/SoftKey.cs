/*
 * Talks to a USB HID security dongle (加密狗) through SetupAPI device enumeration, HID feature
 * reports and kernel32 calls, and also provides a software TEA cipher over hex strings. Most
 * public methods take the named cross-process semaphore "ex_sim", call a private helper, then
 * release and close it. Each helper opens the device with OpenMyDevice, where an empty path means
 * the first matching dongle. It sends one SetFeature request carrying the command in byte 1, reads
 * one GetFeature reply, closes the handle and returns 0 or a negative code. Memory transfers are
 * split into chunks sized from the device's feature report length and fall back to one-byte calls
 * when a chunk fails. SM2 data is cut into 128-byte plaintext and 225-byte ciphertext packets.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;

namespace ProverbTeleprompter
{
    public class SoftKey
    {
        #region 加密狗函数基础数据定义
        /// <summary>
        /// Subisfindmydevice accepts a HID device only when its vendor and product IDs equal one of
        /// the three VID/PID pairs declared here.
        /// </summary>
        private const ushort VID = 0x3689;
        private const ushort PID = 0x8762;
        private const ushort PID_NEW = 0x2020;
        private const ushort VID_NEW = 0x3689;
        private const ushort PID_NEW_2 = 0x2020;
        private const ushort VID_NEW_2 = 0x2020;

        /// <summary>
        /// SetupDiGetClassDevsA is called with these two flags OR-ed together (value 18), which
        /// limits the list to device interfaces that are currently present.
        /// </summary>
        private const short DIGCF_PRESENT = 2;
        private const short DIGCF_DEVICEINTERFACE = 16;
        private const short INVALID_HANDLE_VALUE = -1;
        private const short ERROR_NO_MORE_ITEMS = 259;
        private const uint GENERIC_READ = 0x80000000;
        private const Int32 GENERIC_WRITE = 0x40000000;
        private const uint FILE_SHARE_READ = 0x1;
        private const uint FILE_SHARE_WRITE = 0x2;
        private const uint OPEN_EXISTING = 3;
        private const uint FILE_ATTRIBUTE_NORMAL = 0x80;
        private const uint INFINITE = 0xFFFF;
        /// <summary>
        /// 0x1EF is 495, the highest address accepted for user data by the range checks. Addresses
        /// 496 and 504 are written by SetReadPassword and SetWritePassword, eight bytes each, so
        /// 496 to 511 lie above this limit.
        /// </summary>
        private const short MAX_LEN = 0x1EF;

        public const int FAILEDGENKEYPAIR = -21;						//失败的info
        public const int FAILENC = -22;
        public const int FAILDEC = -23;
        public const int FAILPINPWD = -24;
        public const int USBStatusFail = -50;
        public const int SM2_ADDBYTE = 97;							//加密后增加的字节数
        public const int MAX_ENCLEN = 128;							//最大包块128字节
        /// <summary>
        /// 128 + 97 = 225: the size of one ciphertext packet. SM2_DecBuf and SM2_DecString cut
        /// their input at this size, and the SM2 encrypt methods advance their output offset by it.
        /// </summary>
        public const int MAX_DECLEN = MAX_ENCLEN + SM2_ADDBYTE;		//最大包块128字节

        public const int SM2_USENAME_LEN = 80;						//用户名最大长度
        public const int ECC_MAXLEN = 32;							//计算椭圆曲线的总长度
        public const int PIN_LEN = 16;								//用户PIN码的长度

        //USB的命令
        private const byte GETVERSION = 0x01;
        /// <summary>
        /// Command codes go into byte 1 of the request array, because SetFeature overwrites byte 0
        /// with its own report ID before sending.
        /// </summary>
        private const byte GETID = 0x02;
        private const byte GETVEREX = 0x05;

        private const byte CAL_TEA = 0x08;
        private const byte SET_TEAKEY = 0x09;

        private const byte READBYTE = 16;
        private const byte WRITEBYTE = 17;
        private const byte YTREADBUF = 18;
        private const byte YTWRITEBUF = 19;

        private const byte MYRESET = 32;
        private const byte YTREBOOT = 36;

        private const byte SET_ECC_PARA = 48;				//未用
        private const byte GET_ECC_PARA = 49;				//未用
        private const byte SET_ECC_KEY = 50;
        private const byte GET_ECC_KEY = 51;
        private const byte MYENC = 52;
        private const byte MYDEC = 53;
        private const byte SET_PIN = 54;
        private const byte GEN_KEYPAIR = 55;
        private const byte YTSIGN = 81;
        private const byte YTVERIFY = 82;
        private const byte GET_CHIPID = 83;                //得到芯片唯一的ID
        /// <summary>
        /// GET_CHIPID and YTSIGN_2 both equal 83, so NT_GetChipID and NT_Sign_2 send the same
        /// command byte. They differ only in the payload they send and the reply length they read.
        /// </summary>
        private const byte YTSIGN_2 = 83;					//使用SM2代替USB口ECC的签名验签算法(单包方式)
        #endregion

        /// <summary>
        /// Returns the byte length of the string's ANSI form, not its UTF-16 char count. For
        /// multibyte text this is the number of bytes that CopyStringToByte must copy.
        /// </summary>
        [DllImport("kernel32.dll", CharSet = CharSet.Ansi, EntryPoint = "lstrlenA")]
        public static extern Int32 lstrlenA(String InString);

        /// <summary>
        /// RtlMoveMemory with the string marshalled as an ANSI copy: ByteLen bytes of that copy go
        /// into pDest.
        /// </summary>
        [DllImport("kernel32.dll", CharSet = CharSet.Ansi, EntryPoint = "RtlMoveMemory")]
        public static extern void CopyStringToByte(byte[] pDest, string pSource, Int32 ByteLen);

        /// <summary>
        /// Same RtlMoveMemory entry with a StringBuilder target. The bytes are moved into the
        /// marshalled ANSI buffer and turned back into text on return, so the resulting string ends
        /// at the first zero byte.
        /// </summary>
        [DllImport("kernel32.dll", CharSet = CharSet.Ansi, EntryPoint = "RtlMoveMemory")]
        public static extern void CopyByteToString(StringBuilder pDest, byte[] pSource, Int32 ByteLen);

        [StructLayout(LayoutKind.Sequential, Pack = 4)]
        unsafe struct USB_HID
        {
            public IntPtr hDevice;
            public ushort nInMaxLen;
            public ushort nOutMaxLen;
            public fixed sbyte sNextProc[8];
        }
        /// <summary>
        /// Because StructLayout defaults to the ANSI character set, each char field here marshals
        /// as one byte. This gives the 16-byte layout HidD_GetHidGuid fills (4 + 2 + 2 + 8).
        /// </summary>
        [Serializable]
        [StructLayout(LayoutKind.Sequential, Pack = 4)]
        struct GUID
        {
            public int Data1;
            public ushort Data2;
            public ushort Data3;
            public char Data4;
            public char Data5;
            public char Data6;
            public char Data7;
            public char Data8;
            public char Data9;
            public char Data10;
            public char Data11;
        }
        [Serializable]
        [StructLayout(LayoutKind.Sequential, Pack = 4)]
        unsafe struct SP_INTERFACE_DEVICE_DATA
        {
            public Int32 cbSize;
            public GUID InterfaceClassGuid;
            public Int32 Flags;
            public IntPtr Reserved;
        }
        /// <summary>
        /// DevicePath is a fixed 256-byte inline buffer. Marshal.SizeOf gives 4 + 256 = 260, and
        /// Subisfindmydevice derives cbSize from that size.
        /// </summary>
        [Serializable]
        [StructLayout(LayoutKind.Sequential, Pack = 4)]
        unsafe struct SP_DEVICE_INTERFACE_DETAIL_DATA
        {
            public Int32 cbSize;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 256)]
            public byte[] DevicePath; /* variable length */

        }
        [Serializable]
        [StructLayout(LayoutKind.Sequential, Pack = 4)]
        unsafe struct HIDD_ATTRIBUTES
        {
            public Int32 Size;				// = sizeof (struct _HIDD_ATTRIBUTES)
            public ushort VendorID;			// Vendor ID
            public ushort ProductID;		// Product ID
            public short VersionNumber;		// Device Version
        }
        /// <summary>
        /// Only FeatureReportByteLength is read from this structure. It sets the length of every
        /// feature exchange and, minus 5, the chunk size for memory transfers.
        /// </summary>
        [Serializable]
        [StructLayout(LayoutKind.Sequential, Pack = 4)]
        unsafe struct HIDP_CAPS
        {
            public UInt16 Usage;							// Windows 2000, WindowsXP or greater
            public UInt16 UsagePage;						// Windows 2000, WindowsXP or greater
            public UInt16 InputReportByteLength;
            public UInt16 OutputReportByteLength;
            public UInt16 FeatureReportByteLength;
            public fixed UInt16 Reserved[17];

            public UInt16 NumberLinkCollectionNodes;
            public UInt16 NumberInputButtonCaps;
            public UInt16 NumberInputValueCaps;
            public UInt16 NumberInputDataIndices;
            public UInt16 NumberOutputButtonCaps;
            public UInt16 NumberOutputValueCaps;
            public UInt16 NumberOutputDataIndices;
            public UInt16 NumberFeatureButtonCaps;
            public UInt16 NumberFeatureValueCaps;
            public UInt16 NumberFeatureDataIndices;
        }

        /// <summary>
        /// HID class calls: attributes give VID/PID for matching, preparsed data gives the report
        /// capabilities, and the Set/Get feature pair carries every command and reply.
        /// </summary>
        [DllImport("HID.dll")]
        private static extern bool HidD_GetAttributes(IntPtr HidDeviceObject, ref HIDD_ATTRIBUTES Attributes);
        [DllImport("HID.dll")]
        private static extern Int32 HidD_GetHidGuid(ref GUID HidGuid);
        [DllImport("HID.dll")]
        private static extern bool HidD_GetPreparsedData(IntPtr HidDeviceObject, ref IntPtr PreparsedData);
        [DllImport("HID.dll")]
        private static extern Int32 HidP_GetCaps(IntPtr PreparsedData, ref HIDP_CAPS Capabilities);
        [DllImport("HID.dll")]
        private static extern bool HidD_FreePreparsedData(IntPtr PreparsedData);

        [DllImport("HID.dll")]
        private static extern bool HidD_SetFeature(IntPtr HidDeviceObject, byte[] ReportBuffer, Int32 ReportBufferLength);
        [DllImport("HID.dll")]
        private static extern bool HidD_GetFeature(IntPtr HidDeviceObject, byte[] ReportBuffer, Int32 ReportBufferLength);
        /// <summary>
        /// SetupAPI calls used by Subisfindmydevice to walk all present HID interfaces and obtain
        /// each one's device path.
        /// </summary>
        [DllImport("SetupApi.dll")]
        private static extern IntPtr SetupDiGetClassDevsA(ref GUID ClassGuid, Int32 Enumerator, Int32 hwndParent, Int32 Flags);
        [DllImport("SetupApi.dll")]
        private static extern bool SetupDiDestroyDeviceInfoList(IntPtr DeviceInfoSet);
        [DllImport("SetupApi.dll")]
        private static extern bool SetupDiGetDeviceInterfaceDetailA(IntPtr DeviceInfoSet, ref SP_INTERFACE_DEVICE_DATA DeviceInterfaceData, ref SP_DEVICE_INTERFACE_DETAIL_DATA DeviceInterfaceDetailData, Int32 DeviceInterfaceDetailDataSize, ref Int32 RequiredSize, Int32 DeviceInfoData);
        [DllImport("SetupApi.dll")]
        private static extern bool SetupDiEnumDeviceInterfaces(IntPtr DeviceInfoSet, Int32 DeviceInfoData, ref GUID InterfaceClassGuid, Int32 MemberIndex, ref SP_INTERFACE_DEVICE_DATA DeviceInterfaceData);

        [DllImport("kernel32.dll", EntryPoint = "CreateFileA")]
        private static extern IntPtr CreateFile(string lpFileName, uint dwDesiredAccess, uint dwShareMode, uint lpSecurityAttributes, uint dwCreationDisposition, uint dwFlagsAndAttributes, uint hTemplateFile);
        [DllImport("kernel32.dll")]
        private static extern Int32 CloseHandle(IntPtr hObject);
        [DllImport("kernel32.dll")]
        private static extern Int32 GetLastError();

        /// <summary>
        /// Creating a semaphore with a name that already exists opens the existing object, so every
        /// call site, in any process, shares the one "ex_sim" count of 1.
        /// </summary>
        [DllImport("kernel32.dll", EntryPoint = "CreateSemaphoreA")]
        private static extern IntPtr CreateSemaphore(Int32 lpSemaphoreAttributes, Int32 lInitialCount, Int32 lMaximumCount, string lpName);
        [DllImport("kernel32.dll")]
        private static extern Int32 WaitForSingleObject(IntPtr hHandle, uint dwMilliseconds);
        [DllImport("kernel32.dll")]
        private static extern Int32 ReleaseSemaphore(IntPtr hSemaphore, Int32 lReleaseCount, Int32 lpPreviousCount);
        /// <summary>
        /// Decodes the device path bytes with the system ANSI code page. The two-element char array
        /// is all '\0', so TrimEnd removes the zero padding after the path.
        /// </summary>
        private static string ByteConvertString(byte[] buffer)
        {
            char[] trim = new char[2];
            System.Text.Encoding code = System.Text.Encoding.Default;
            return code.GetString(buffer).TrimEnd(trim);
        }

        /// <summary>
        /// Parses a hex string right to left. Each character is looked up in hexCh, and a character
        /// not found adds 0. Example: "1f" becomes "1F", then F gives 15 * 16^0 and 1 gives 1 *
        /// 16^1, for 31.
        /// </summary>
        private uint HexToInt(string s)
        {
            string[] hexCh = new string[] { "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "B", "C", "D", "E", "F" };
            s = s.ToUpper();
            Int32 i;
            Int32 j;
            Int32 weight;
            Int32 HCDCount;
            int result = 0;

            weight = 0x01;
            i = 0;
            HCDCount = s.Length;
            for (; HCDCount > 0; HCDCount--)
            {
                string s1 = s.Substring(HCDCount - 1, 1);
                // weight is reset for each character so that a character missing from hexCh
                // contributes 0 rather than the previous digit's value.
                weight = 0;
                for (j = 0; j < 16; j++)
                {
                    if (s1 == hexCh[j])
                        weight = j;
                }
                result = result + weight * (int)Math.Pow(16, i);
                i = i + 1;
            }
            return (uint)result;
        }
        /// <summary>
        /// Replaces b with a new array of Inlen/2 bytes and fills it from successive two-digit
        /// pairs, returning that count. Input is expected to have an even length; an odd length
        /// makes the last Substring(i, 2) run past the end.
        /// </summary>
        private int HexStringToByteArray(string InString, ref byte[] b)
        {
            int Inlen = InString.Length;
            int outlen;
            outlen = Inlen / 2;
            b = new byte[outlen];
            Int32 i;
            int k = 0;

            i = 0;
            for (; i < Inlen; i = i + 2)
            {
                string s = InString.Substring(i, 2);
                b[k] = (byte)HexToInt(s);
                k = k + 1;
            }
            return outlen;
        }
        /// <summary>
        /// TEA encryption of one 8-byte block with delta 0x9E3779B9 and 32 rounds. inb and outb
        /// must each have at least 8 bytes. Key is read as 32 hex digits forming 16 key bytes,
        /// which are packed into the four 32-bit words a, b, c and d.
        /// </summary>
        public void EnCode(byte[] inb, byte[] outb, string Key)
        {
            uint x, y, a, b, c, d, m, n;
            uint[] k = new uint[16];
            x = 0x9E3779B9;

            Int32 i, keylen;
            uint sum = 0;

            keylen = Key.Length;
            int j = 0;
            // Each pair of hex digits becomes one element of k. A key shorter than 32 digits
            // leaves the remaining elements 0.
            for (i = 1; i <= keylen; i = i + 2)
            {
                string s;
                s = Key.Substring(i - 1, 2);
                k[j] = HexToInt(s);
                j = j + 1;
            }
            a = 0; b = 0; c = 0; d = 0;
            // Key bytes are packed little-endian: a = k[0] | k[1] << 8 | k[2] << 16 | k[3] << 24.
            // For a key starting "01020304", a is 0x04030201. The data halves m and n are packed
            // from inb[0..3] and inb[4..7] the same way.
            for (i = 0; i <= 3; i++)
            {
                a = ((k[i]) << (i * 8)) | a;
                b = ((k[i + 4]) << (i * 8)) | b;
                c = ((k[i + 4 + 4]) << (i * 8)) | c;
                d = ((k[i + 4 + 4 + 4]) << (i * 8)) | d;
            }

            m = 0;
            n = 0;
            for (i = 0; i <= 3; i++)
            {
                y = inb[i];
                m = (y << (i * 8)) | m;
                y = inb[i + 4];
                n = (y << (i * 8)) | n;
            }
            // Each round adds delta to sum first, then mixes n into m and the new m into n. DeCode
            // must undo exactly this order.
            Int32 number = 32;
            while (number > 0)
            {
                sum = x + sum;
                m = m + (((n << 4) + a) ^ (n + sum) ^ ((n >> 5) + b));
                n = n + (((m << 4) + c) ^ (m + sum) ^ ((m >> 5) + d));
                number--;
            }
            for (i = 0; i <= 3; i++)
            {
                outb[i] = Convert.ToByte((m >> (i * 8)) & 0xFF);
                outb[i + 4] = Convert.ToByte((n >> (i * 8)) & 0xFF);
            }
        }
        /// <summary>
        /// Inverse of EnCode with the same key packing and byte order. DeCode(EnCode(x)) returns x
        /// for the same Key.
        /// </summary>
        public void DeCode(byte[] inb, byte[] outb, string Key)
        {
            uint x, y, a, b, c, d, m, n;
            uint[] k = new uint[16];
            x = 0x9E3779B9;

            Int32 i, keylen;
            // 0xC6EF3720 is 32 * 0x9E3779B9 truncated to 32 bits, the value sum holds after
            // EnCode's 32 rounds. Decryption starts there and subtracts delta after each round.
            uint sum = 0xC6EF3720;	//0xC6EF3720

            keylen = Key.Length;
            int j = 0;
            for (i = 1; i <= keylen; i = i + 2)
            {
                string s = Key.Substring(i - 1, 2);
                k[j] = HexToInt(s);
                j = j + 1;
            }
            a = 0; b = 0; c = 0; d = 0;
            for (i = 0; i <= 3; i++)
            {
                a = ((k[i]) << (i * 8)) | a;
                b = ((k[i + 4]) << (i * 8)) | b;
                c = ((k[i + 4 + 4]) << (i * 8)) | c;
                d = ((k[i + 4 + 4 + 4]) << (i * 8)) | d;
            }

            m = 0;
            n = 0;
            for (i = 0; i <= 3; i++)
            {
                y = inb[i];
                m = (y << (i * 8)) | m;
                y = inb[i + 4];
                n = (y << (i * 8)) | n;
            }
            Int32 number = 32;
            while (number-- > 0)
            {
                // Rounds run in reverse: n is restored before m, using the sum of that round. Only
                // then is sum stepped back.
                n = n - (((m << 4) + c) ^ (m + sum) ^ ((m >> 5) + d));
                m = m - (((n << 4) + a) ^ (n + sum) ^ ((n >> 5) + b));
                sum = sum - x;
            }
            for (i = 0; i <= 3; i++)
            {
                outb[i] = Convert.ToByte((m >> (i * 8)) & 0xFF);
                outb[i + 4] = Convert.ToByte((n >> (i * 8)) & 0xFF);
            }
        }
        /// <summary>
        /// Encrypts InString locally with EnCode and returns uppercase hex, two digits per byte.
        /// The ANSI bytes and their terminating zero are used, padded with zeros to at least 8
        /// bytes.
        /// </summary>
        public string StrEnc(string InString, string Key)
        {
            byte[] Src, Dest;
            byte[] Instr = new byte[8], Outstr = new byte[8];
            Int32 i, j;
            Int32 Srclen = lstrlenA(InString) + 1;
            Int32 len;
            // Short strings are padded to a full block. "abc" has Srclen 4, becomes 8 bytes, and
            // yields 16 hex digits.
            if (Srclen < 8) len = 8; else len = Srclen;
            Src = new byte[len];
            Dest = new byte[len];
            CopyStringToByte(Src, InString, Srclen);
            Src.CopyTo(Dest, 0);

            // Only whole 8-byte blocks are encrypted. Bytes past the last full block are copied
            // from Src unchanged. Example: "hello world" gives Srclen 12, so bytes 0 to 7 are
            // encrypted, bytes 8 to 11 stay plain, and the result has 24 hex digits.
            for (i = 0; i <= len - 8; i = i + 8)
            {
                for (j = 0; j < 8; j++) Instr[j] = Src[j + i];
                EnCode(Instr, Outstr, Key);
                for (j = 0; j < 8; j++) Dest[j + i] = Outstr[j];
            }
            string D_Str = "";
            for (i = 0; i <= len - 1; i++)
            {
                D_Str = D_Str + Dest[i].ToString("X2");
            }
            return D_Str;
        }
        /// <summary>
        /// Reverses StrEnc: parses the hex into bytes and decrypts each whole 8-byte block with
        /// DeCode. Trailing bytes stay as they are, and the text is read back up to the first zero
        /// byte.
        /// </summary>
        public string StrDec(string InString, string Key)
        {


            byte[] Src, Dest;
            byte[] Instr = new byte[8], Outstr = new byte[8];
            Int32 i, j;
            Int32 Srclen = InString.Length;
            Int32 len;
            len = Srclen / 2;
            Src = new byte[len];
            Dest = new byte[len];
            j = 0;
            for (i = 1; i <= Srclen; i = i + 2)
            {
                string s;
                s = InString.Substring(i - 1, 2);
                Src[j] = Convert.ToByte(HexToInt(s));
                j = j + 1;
            }
            Src.CopyTo(Dest, 0);
            for (i = 0; i <= len - 8; i = i + 8)
            {
                for (j = 0; j < 8; j++) Instr[j] = Src[j + i];
                DeCode(Instr, Outstr, Key);
                for (j = 0; j < 8; j++) Dest[j + i] = Outstr[j];
            }
            // The StringBuilder starts with capacity len; CopyByteToString fills its marshalled
            // buffer with the decrypted bytes.
            StringBuilder Out_string = new StringBuilder("", len);
            CopyByteToString(Out_string, Dest, len);
            return Out_string.ToString();
        }
        /// <summary>
        /// Thin pass-through; pos selects which matching dongle is wanted, counting from 0.
        /// </summary>
        private bool isfindmydevice(Int32 pos, ref Int32 count, ref string OutPath)
        {
            return Subisfindmydevice(pos, ref count, ref OutPath);
        }
        /// <summary>
        /// Enumerates present HID interfaces in order and opens each device path to read its
        /// VID/PID. Matching devices are counted, and the method returns true at the pos-th match
        /// (0-based), leaving OutPath as that device's path. OutPath is assigned for every
        /// interface examined, so after a false return it holds the last path read.
        /// </summary>
        private bool Subisfindmydevice(Int32 pos, ref Int32 count, ref string OutPath)
        {
            IntPtr InfoSet;
            SP_INTERFACE_DEVICE_DATA DevInterfaceData = new SP_INTERFACE_DEVICE_DATA();
            Int32 devIndex;
            GUID HidGuid = new GUID();
            unsafe
            {
                SP_DEVICE_INTERFACE_DETAIL_DATA detailData = new SP_DEVICE_INTERFACE_DETAIL_DATA();
                Int32 bytes;
                IntPtr hDev;

                HIDD_ATTRIBUTES attrib = new HIDD_ATTRIBUTES();
                devIndex = 0;
                count = 0;
                HidD_GetHidGuid(ref HidGuid);
                // All return paths after this point call SetupDiDestroyDeviceInfoList on InfoSet;
                // an invalid handle returns false before anything needs freeing.
                InfoSet = SetupDiGetClassDevsA(ref HidGuid, 0, 0, DIGCF_PRESENT | DIGCF_DEVICEINTERFACE);
                if (InfoSet == (IntPtr)INVALID_HANDLE_VALUE)
                    return false;

                // The SetupAPI enumeration call requires cbSize to be set to the structure's
                // marshalled size before the first call.
                DevInterfaceData.cbSize = Marshal.SizeOf(DevInterfaceData);
                while (SetupDiEnumDeviceInterfaces(InfoSet, 0, ref HidGuid, devIndex, ref DevInterfaceData))
                {
                    if (GetLastError() == ERROR_NO_MORE_ITEMS)
                    {
                        break;
                    }

                    // cbSize must be the size the API expects for the detail header, not the
                    // 260-byte managed struct. On 32-bit processes 260 - 255 gives 5, a DWORD plus
                    // one ANSI char; on 64-bit processes 8 is used.
                    if (IntPtr.Size == 4) detailData.cbSize = Marshal.SizeOf(detailData) - 255; else detailData.cbSize = 8;

                    bytes = 0;
                    // A fixed size of 300 is passed as the buffer size, and failure on any
                    // interface stops the whole search with false.
                    if (!SetupDiGetDeviceInterfaceDetailA(InfoSet, ref DevInterfaceData, ref detailData, 300, ref bytes, 0))
                    {
                        SetupDiDestroyDeviceInfoList(InfoSet);
                        return false;
                    }


                    OutPath = ByteConvertString(detailData.DevicePath);
                    // The handle is opened only to read attributes and is closed before the loop
                    // moves on or returns; callers reopen the path with OpenMyDevice.
                    hDev = CreateFile(OutPath, GENERIC_READ | GENERIC_WRITE, FILE_SHARE_READ | FILE_SHARE_WRITE, 0, OPEN_EXISTING, 0, 0);
                    if (hDev != (IntPtr)INVALID_HANDLE_VALUE)
                    {
                        if (HidD_GetAttributes(hDev, ref attrib))
                        {
                            if ((attrib.ProductID == PID && attrib.VendorID == VID)
                                || (attrib.ProductID == PID_NEW && attrib.VendorID == VID_NEW)
                                || (attrib.ProductID == PID_NEW_2 && attrib.VendorID == VID_NEW_2))
                            {
                                // count equals the number of matching dongles already skipped, so
                                // pos 0 returns the first match and pos 2 the third.
                                if (pos == count)
                                {
                                    SetupDiDestroyDeviceInfoList(InfoSet);
                                    CloseHandle(hDev);
                                    return true;
                                }
                                count++;

                            }
                        }
                        CloseHandle(hDev);
                    }
                    devIndex++;
                }
                SetupDiDestroyDeviceInfoList(InfoSet);

                return false;
            }
        }

        /// <summary>
        /// Reads one feature report with report ID 1 into a 512-byte buffer sized by the device's
        /// FeatureReportByteLength. It copies the first out_len bytes, starting at index 0, into
        /// array_out. array_out is left untouched when the read fails, and the preparsed data is
        /// freed on every path after it is obtained.
        /// </summary>
        private bool GetFeature(IntPtr hDevice, byte[] array_out, Int32 out_len)
        {
            bool ok;
            Int32 i;

            byte[] array = new byte[512];

            IntPtr PreparsedData = IntPtr.Zero;
            HIDP_CAPS capabilities = new HIDP_CAPS();
            if (!HidD_GetPreparsedData(hDevice, ref PreparsedData))
                return false;

            if (!(HidP_GetCaps(PreparsedData, ref capabilities) > 0))
            {
                HidD_FreePreparsedData(PreparsedData);
                return false;
            }
            // Byte 0 selects feature report 1 for the read. After the call, byte 0 is whatever the
            // device placed there; callers read status or data starting from array_out[0].
            array[0] = 0x01;
            ok = HidD_GetFeature(hDevice, array, capabilities.FeatureReportByteLength);
            if (ok)
                for (i = 0; i < out_len; i++)
                {
                    array_out[i] = array[i];
                }

            HidD_FreePreparsedData(PreparsedData);
            return ok;

        }
        /// <summary>
        /// Sends one feature report with report ID 2. Bytes 1 to in_len of array_in are copied to
        /// the same positions, and array_in[0] is never read. The report length is always
        /// FeatureReportByteLength, so bytes beyond in_len go out as zeros.
        /// </summary>
        private bool SetFeature(IntPtr hDevice, byte[] array_in, Int32 in_len)
        {
            bool ok;
            Int32 i;

            byte[] array = new byte[512];

            IntPtr PreparsedData = IntPtr.Zero;
            HIDP_CAPS capabilities = new HIDP_CAPS();
            if (!HidD_GetPreparsedData(hDevice, ref PreparsedData))
                return false;

            if (!(HidP_GetCaps(PreparsedData, ref capabilities) > 0))
            {
                HidD_FreePreparsedData(PreparsedData);
                return false;
            }
            array[0] = 0x02;
            for (i = 0; i < in_len; i++)
            {
                array[i + 1] = array_in[i + 1];
            }
            ok = HidD_SetFeature(hDevice, array, capabilities.FeatureReportByteLength);
            HidD_FreePreparsedData(PreparsedData);
            return ok;

        }


        /// <summary>
        /// Returns 0 when a pos-th dongle exists and -92 otherwise. OutPath receives the path of
        /// the found device.
        /// </summary>
        private Int32 NT_FindPort(Int32 start, ref string OutPath)
        {

            Int32 count = 0;
            if (!isfindmydevice(start, ref count, ref OutPath))
            {
                return -92;
            }
            return 0;
        }
        /// <summary>
        /// Opens Path for read/write with shared access. An empty Path means the first matching
        /// dongle found by enumeration. The caller owns the returned handle and must CloseHandle
        /// it. Every failure, whether finding or opening, returns -92.
        /// </summary>
        private Int32 OpenMyDevice(ref IntPtr hUsbDevice, string Path)
        {
            string tf;
            bool bl;
            Int32 count = 0;


            if (Path.Length < 1)
            {
                tf = "";
                bl = isfindmydevice(0, ref count, ref tf);
                if (bl == false)
                    return -92;
                hUsbDevice = CreateFile(tf, GENERIC_READ | GENERIC_WRITE, FILE_SHARE_READ | FILE_SHARE_WRITE, 0, OPEN_EXISTING, FILE_ATTRIBUTE_NORMAL, 0);
                if (hUsbDevice == (IntPtr)INVALID_HANDLE_VALUE)
                    return -92;
            }
            else
            {
                hUsbDevice = CreateFile(Path, GENERIC_READ | GENERIC_WRITE, FILE_SHARE_READ | FILE_SHARE_WRITE, 0, OPEN_EXISTING, FILE_ATTRIBUTE_NORMAL, 0);
                if (hUsbDevice == (IntPtr)INVALID_HANDLE_VALUE)
                    return -92;
            }
            return 0;
        }
        /// <summary>
        /// Sends GETVERSION and returns the first reply byte as the version.
        /// </summary>
        private Int32 GetIDVersion(ref short Version, string Path)
        {
            byte[] array_in = new byte[25];
            byte[] array_out = new byte[25];
            IntPtr hUsbDevice = IntPtr.Zero;


            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;

            array_in[1] = GETVERSION;
            if (!SetFeature(hUsbDevice, array_in, 1))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            if (!GetFeature(hUsbDevice, array_out, 1))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            CloseHandle(hUsbDevice);

            Version = array_out[0];

            return 0;
        }

        /// <summary>
        /// Sends GETID and assembles two 32-bit IDs from the first 8 reply bytes.
        /// </summary>
        private Int32 NT_GetID(ref Int32 ID_1, ref Int32 ID_2, string Path)
        {
            byte[] array_in = new byte[25];
            byte[] array_out = new byte[25];
            IntPtr hUsbDevice = IntPtr.Zero;

            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;

            array_in[1] = GETID;
            if (!SetFeature(hUsbDevice, array_in, 1))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            if (!GetFeature(hUsbDevice, array_out, 8))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            CloseHandle(hUsbDevice);
            // Bytes are combined big-endian: reply bytes 12 34 56 78 give ID_1 = 0x12345678, and
            // bytes 4 to 7 give ID_2 the same way.
            ID_1 = (((array_out[3] | (array_out[2] << 8)) | (array_out[1] << 16)) | (array_out[0] << 24));
            ID_2 = (((array_out[7] | (array_out[6] << 8)) | (array_out[5] << 16)) | (array_out[4] << 24));
            return 0;


        }

        /// <summary>
        /// Reads nlen bytes from dongle memory at address into OutData starting at index pos, using
        /// the 8-byte password. Range errors: -81 for a bad address, -87 for nlen above 255, -88
        /// when address + nlen passes MAX_LEN. A status byte other than 0 gives -83.
        /// </summary>
        private Int32 Y_Read(byte[] OutData, Int32 address, Int32 nlen, byte[] password, string Path, Int32 pos)
        {
            Int32 AddrL, AddrH, i;

            byte[] array_in = new byte[512];
            byte[] array_out = new byte[512];

            if ((address > MAX_LEN) || (address < 0)) return -81;
            if (nlen > 255) return -87;
            if ((nlen + address) > MAX_LEN) return -88;
            // Address is split into a high part times 2 and a low byte. For address 300, AddrH = 1
            // * 2 = 2 and AddrL = 44.
            AddrH = (address >> 8) * 2;
            AddrL = address & 0xFF;
            IntPtr hUsbDevice = IntPtr.Zero;

            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;
            array_in[1] = YTREADBUF;
            array_in[2] = (byte)AddrH;
            array_in[3] = (byte)AddrL;
            array_in[4] = (byte)nlen;
            // Request layout: command at 1, AddrH at 2, AddrL at 3, length at 4, password at 5 to
            // 12. That is why 13 is passed as the length.
            for (i = 0; i <= 7; i++)
            {
                array_in[5 + i] = password[i];
            }
            if (!SetFeature(hUsbDevice, array_in, 13))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            // The reply holds a status byte at 0 followed by the nlen data bytes, so nlen + 1
            // bytes are copied.
            if (!GetFeature(hUsbDevice, array_out, nlen + 1))
            {
                CloseHandle(hUsbDevice);
                return -94;
            }
            CloseHandle(hUsbDevice);
            if (array_out[0] != 0)
            {
                return -83;
            }

            for (i = 0; i < nlen; i++)
            {
                OutData[i + pos] = array_out[i + 1];
            }
            return 0;

        }
        /// <summary>
        /// Writes nlen bytes from indata, starting at index pos, to dongle memory at address. The
        /// password and header match Y_Read, and the data follows from byte 13. Its upper bound is
        /// 512 rather than MAX_LEN, which lets the password areas at 496 and 504 be written; 504 +
        /// 8 - 1 = 511 passes.
        /// </summary>
        private Int32 Y_Write(byte[] indata, Int32 address, Int32 nlen, byte[] password, string Path, Int32 pos)
        {
            Int32 AddrL, AddrH, i;

            byte[] array_in = new byte[512];
            byte[] array_out = new byte[512];

            if (nlen > 255) return -87;
            if ((((address + nlen) - 1) > 512) || (address < 0)) return -81;
            AddrH = (address >> 8) * 2;
            AddrL = address & 0xFF;
            IntPtr hUsbDevice = IntPtr.Zero;

            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;
            array_in[1] = YTWRITEBUF;
            array_in[2] = (byte)AddrH;
            array_in[3] = (byte)AddrL;
            array_in[4] = (byte)nlen;
            for (i = 0; i <= 7; i++)
            {
                array_in[5 + i] = password[i];
            }

            for (i = 0; i < nlen; i++)
            {
                array_in[13 + i] = indata[i + pos];
            }
            // Header plus data: 13 + nlen bytes, so nlen must fit in the report along with the
            // 13-byte header.
            if (!SetFeature(hUsbDevice, array_in, 13 + nlen))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            if (!GetFeature(hUsbDevice, array_out, 2))
            {
                CloseHandle(hUsbDevice);
                return -94;
            }
            CloseHandle(hUsbDevice);
            if (array_out[0] != 0)
            {
                return -82;
            }

            return 0;
        }
        /// <summary>
        /// Has the dongle encrypt the 8 bytes at InBuf[pos..pos+7] with its stored key (CAL_TEA).
        /// The result goes to outbuf at the same offset pos, which lets EncString step through one
        /// buffer pair block by block.
        /// </summary>
        private Int32 NT_Cal(byte[] InBuf, byte[] outbuf, string Path, Int32 pos)
        {
            Int32 i;

            byte[] array_in = new byte[25];
            byte[] array_out = new byte[25];
            IntPtr hUsbDevice = IntPtr.Zero;

            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;

            array_in[1] = CAL_TEA;
            for (i = 2; i <= 9; i++)
            {
                array_in[i] = InBuf[(i - 2) + pos];
            }
            if (!SetFeature(hUsbDevice, array_in, 9))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            if (!GetFeature(hUsbDevice, array_out, 9))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            CloseHandle(hUsbDevice);
            // The 8 result bytes are copied before the check byte is tested, so outbuf is written
            // even when -20 is returned.
            for (i = 0; i < 8; i++)
            {
                outbuf[i + pos] = array_out[i];
            }
            if (array_out[8] != 0x55)
            {
                return -20;
            }
            return 0;
        }
        /// <summary>
        /// Sends 8 key bytes from indata[pos..pos+7] with SET_TEAKEY. IsHi goes in byte 2 and tells
        /// the device which half of the key these bytes are.
        /// </summary>
        private Int32 NT_SetCal_2(byte[] indata, byte IsHi, string Path, short pos)
        {
            Int32 i;

            byte[] array_in = new byte[25];
            byte[] array_out = new byte[25];
            IntPtr hUsbDevice = IntPtr.Zero;

            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;

            array_in[1] = SET_TEAKEY;
            array_in[2] = IsHi;
            for (i = 0; i < 8; i++)
            {
                array_in[3 + i] = indata[i + pos];
            }
            if (!SetFeature(hUsbDevice, array_in, 3 + 8))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            if (!GetFeature(hUsbDevice, array_out, 2))
            {
                CloseHandle(hUsbDevice);
                return -94;
            }
            CloseHandle(hUsbDevice);

            if (array_out[0] != 0)
            {
                return -82;
            }

            return 0;
        }

        public Int32 NT_GetIDVersion(ref short Version, string Path)
        {
            Int32 ret;
            // Typical wrapper pattern: open or create "ex_sim", wait on it, run the device helper,
            // release, close. Holding the semaphore keeps dongle exchanges from different threads
            // or processes from interleaving.
            IntPtr ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);
            ret = GetIDVersion(ref Version, Path);
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            return ret;
        }
        /// <summary>
        /// 获取ID
        /// </summary>
        public Int32 GetID(ref Int32 ID_1, ref Int32 ID_2, string Path)
        {
            Int32 ret;
            IntPtr ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);
            ret = NT_GetID(ref ID_1, ref ID_2, Path);

            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            return ret;
        }
        public Int32 YWriteEx(byte[] indata, Int32 address, Int32 nlen, string HKey, string LKey, string Path)
        {
            Int32 ret = 0;

            IntPtr ex_sim;
            byte[] password = new byte[8];
            Int32 j;
            Int32 bl = 0;

            // Only the range is checked here; nlen above 255 per chunk cannot occur because chunks
            // are at most bl bytes.
            if ((address + nlen - 1) > MAX_LEN) return -81;
            if ((address < 0)) return -81;


            // bl is the payload per exchange: FeatureReportByteLength minus 5. Anything under 100
            // falls back to PIN_LEN (16), and writes subtract the 8 password bytes that share the
            // report. Example: a 73-byte report gives 68, which is under 100, so 16, leaving 8
            // data bytes per write. A 256-byte report gives 251, leaving 243. GetTransferBufLen opens
            // and closes the device itself, before the semaphore is taken.
            ret = GetTransferBufLen(Path, ref bl);
            if (bl < 100) bl = PIN_LEN;
            bl -= 8;
            if (ret != 0) return ret;


            // The password is built once from the hex HKey and LKey and sent with every chunk.
            myconvert(HKey, LKey, password);

            ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);



            Int32 jj;
            // The first segment runs from address up to the next multiple of bl, so later chunks
            // start on bl boundaries. With bl = 8, address 5 and nlen 20: n is 5 and jj is 3, so 3
            // bytes go to address 5 from indata[0]. Then 17 bytes remain at address 8: full chunks
            // at 8 and 16 from indata[3] and indata[11], and 1 byte at 24 from indata[19].
            Int32 n = address % bl;
            jj = bl - n;
            if (jj > nlen) jj = nlen;
            if (jj > 0)
            {
                for (j = 0; j < jj / bl; j++)
                {
                    ret = Y_Write(indata, address + j * bl, bl, password, Path, bl * j);
                    if (ret != 0)
                    {
                        // The semaphore is released before the fallback because sub_YWriteEx
                        // writes through YWrite, which waits on the same semaphore; holding it
                        // would leave the fallback waiting on its own caller.
                        ReleaseSemaphore(ex_sim, 1, 0);
                        CloseHandle(ex_sim);
                        return sub_YWriteEx(indata, address, nlen, HKey, LKey, Path);
                    }
                }
                if (jj - bl * j > 0)
                {
                    ret = Y_Write(indata, address + j * bl, jj - j * bl, password, Path, bl * j);
                    if (ret != 0)
                    {
                        ReleaseSemaphore(ex_sim, 1, 0);
                        CloseHandle(ex_sim);
                        return sub_YWriteEx(indata, address, nlen, HKey, LKey, Path);
                    }
                }
            }
            // After the first segment, address is aligned to bl, and indata offsets continue from
            // jj.
            nlen -= jj;
            address += jj;
            if (nlen > 0)
            {
                // A fallback here starts over at the first address, where indata[0] belongs.
                for (j = 0; j < nlen / bl; j++)
                {
                    ret = Y_Write(indata, address + j * bl, bl, password, Path, jj + bl * j);
                    if (ret != 0)
                    {
                        ReleaseSemaphore(ex_sim, 1, 0);
                        CloseHandle(ex_sim);
                        return sub_YWriteEx(indata, address - jj, nlen + jj, HKey, LKey, Path);
                    }
                }
                if (nlen - bl * j > 0)
                {
                    ret = Y_Write(indata, address + j * bl, nlen - j * bl, password, Path, jj + bl * j);
                    if (ret != 0)
                    {
                        ReleaseSemaphore(ex_sim, 1, 0);
                        CloseHandle(ex_sim);
                        return sub_YWriteEx(indata, address - jj, nlen + jj, HKey, LKey, Path);
                    }
                }
            }
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            return ret;

        }

        /// <summary>
        /// Reads nlen bytes from address into OutData in chunks of bl. There is no alignment step,
        /// and bl is not reduced by 8 because the password travels only in the request. Example
        /// with bl = 16, address 10, nlen 40: 16 bytes at 10, 16 at 26, then 8 at 42 into
        /// OutData[32]. Any failed chunk restarts the whole read byte by byte through sub_YReadEx.
        /// </summary>
        public Int32 YReadEx(byte[] OutData, short address, short nlen, string HKey, string LKey, string Path)
        {
            Int32 ret = 0;

            IntPtr ex_sim;
            byte[] password = new byte[8];
            Int32 j;
            Int32 bl = 0;

            if ((address + nlen - 1) > MAX_LEN) return -81;
            if ((address < 0)) return -81;

            // bl is the feature report length minus 5, or PIN_LEN (16) when that is under 100.
            ret = GetTransferBufLen(Path, ref bl);
            if (bl < 100) bl = PIN_LEN;

            if (ret != 0) return ret;
            myconvert(HKey, LKey, password);

            ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);

            for (j = 0; j < nlen / bl; j++)
            {
                ret = Y_Read(OutData, address + j * bl, bl, password, Path, j * bl);
                if (ret != 0)
                {
                    ReleaseSemaphore(ex_sim, 1, 0);
                    CloseHandle(ex_sim);
                    return sub_YReadEx(OutData, address, nlen, HKey, LKey, Path);
                }
            }
            if (nlen - bl * j > 0)
            {
                ret = Y_Read(OutData, address + j * bl, nlen - (bl * j), password, Path, bl * j);
                if (ret != 0)
                {
                    ReleaseSemaphore(ex_sim, 1, 0);
                    CloseHandle(ex_sim);
                    return sub_YReadEx(OutData, address, nlen, HKey, LKey, Path);
                }
            }
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            return ret;

        }

        /// <summary>
        /// 查找加密狗端口
        /// </summary>
        public Int32 FindPort(Int32 start, ref string OutPath)
        {
            Int32 ret;
            IntPtr ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);
            ret = NT_FindPort(start, ref OutPath);
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            return ret;
        }
        /// <summary>
        /// Left-pads InKey with '0' to 8 characters; longer keys are returned unchanged. Example:
        /// "1A2B" becomes "00001A2B".
        /// </summary>
        private string AddZero(string InKey)
        {
            Int32 len = InKey.Length;
            for (Int32 i = len; i <= 7; i++)
            {
                InKey = "0" + InKey;
            }

            return InKey;
        }
        /// <summary>
        /// Builds the 8-byte password: the first 8 hex digits of the padded HKey give bytes 0 to 3,
        /// and those of LKey give bytes 4 to 7. "1A2B" and "FF" give 00 00 1A 2B 00 00 00 FF.
        /// Characters past the eighth are ignored.
        /// </summary>
        private void myconvert(string HKey, string LKey, byte[] out_data)
        {
            HKey = AddZero(HKey);
            LKey = AddZero(LKey);
            Int32 i;
            for (i = 0; i <= 3; i++)
            {
                out_data[i] = (byte)HexToInt(HKey.Substring(i * 2, 2));
            }

            for (i = 0; i <= 3; i++)
            {
                out_data[i + 4] = (byte)HexToInt(LKey.Substring(i * 2, 2));
            }

        }

        /// <summary>
        /// Reads one byte at address into indata under the semaphore. sub_YReadEx calls this per
        /// byte after the semaphore has been released.
        /// </summary>
        public Int32 YRead(ref byte indata, Int32 address, string HKey, string LKey, string Path)
        {
            Int32 ret;
            byte[] password = new byte[8];
            IntPtr ex_sim;
            if ((address > MAX_LEN) || (address < 0)) return -81;



            myconvert(HKey, LKey, password);

            ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");
            WaitForSingleObject(ex_sim, INFINITE);
            ret = sub_YRead(ref indata, address, password, Path);
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);

            return ret;
        }
        /// <summary>
        /// Single-byte read with READBYTE. Unlike Y_Read, the bank selector byte carries the high
        /// part of the address.
        /// </summary>
        private Int32 sub_YRead(ref byte OutData, Int32 address, byte[] password, string Path)
        {
            Int32 i;

            byte[] array_in = new byte[25];
            byte[] array_out = new byte[25];

            if ((address > MAX_LEN) || (address < 0)) return -81;

            // Byte addresses above 255 are sent as an offset within a second bank. Address 300
            // goes out as 0xA0 with offset 44, while lower addresses use 0x80. The offset is
            // placed in both index 3 and index 4.
            byte arg = 0x80;
            if (address > 255)
            {
                arg = 0xA0;
                address -= 256;
            }

            IntPtr hUsbDevice = IntPtr.Zero;
            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;

            array_in[1] = READBYTE;
            array_in[2] = arg;
            array_in[3] = (byte)address;
            array_in[4] = (byte)address;
            for (i = 0; i <= 7; i++)
            {
                array_in[5 + i] = password[i];
            }

            if (!SetFeature(hUsbDevice, array_in, 13))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            if (!GetFeature(hUsbDevice, array_out, 2))
            {
                CloseHandle(hUsbDevice);
                return -94;
            }
            CloseHandle(hUsbDevice);

            // Success here is 0x53 in byte 0, with the value in byte 1, while Y_Read treats 0 as
            // success.
            if (array_out[0] != 0x53)
            {
                return -83;
            }
            OutData = array_out[1];
            return 0;

        }
        /// <summary>
        /// Writes one byte at address under the semaphore. sub_YWriteEx and sub_YWrite_new call
        /// this once per byte.
        /// </summary>
        public Int32 YWrite(byte indata, Int32 address, string HKey, string LKey, string Path)
        {
            Int32 ret;
            byte[] password = new byte[8];
            IntPtr ex_sim;
            if ((address > MAX_LEN) || (address < 0)) return -81;


            myconvert(HKey, LKey, password);
            ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);
            ret = sub_YWrite(indata, address, password, Path);
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);

            return ret;
        }
        /// <summary>
        /// Single-byte write with WRITEBYTE, allowing addresses up to 511. The selector is 0x40
        /// below 256 and 0x60 above, with 256 subtracted; address 300 goes out as 0x60 with offset
        /// 44. The value goes in byte 4 and the password in bytes 5 to 12.
        /// </summary>
        private Int32 sub_YWrite(byte indata, Int32 address, byte[] password, string Path)
        {
            Int32 i;

            byte[] array_in = new byte[25];
            byte[] array_out = new byte[25];

            if ((address > 511) || (address < 0)) return -81;

            byte arg = 0x40;
            if (address > 255)
            {
                arg = 0x60;
                address -= 256;
            }

            IntPtr hUsbDevice = IntPtr.Zero;
            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;

            array_in[1] = WRITEBYTE;
            array_in[2] = arg;
            array_in[3] = (byte)address;
            array_in[4] = indata;
            for (i = 0; i <= 7; i++)
            {
                array_in[5 + i] = password[i];
            }

            if (!SetFeature(hUsbDevice, array_in, 13))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            if (!GetFeature(hUsbDevice, array_out, 2))
            {
                CloseHandle(hUsbDevice);
                return -94;
            }
            CloseHandle(hUsbDevice);
            // Only byte 1 is checked, and 0x01 means success; byte 0 of this reply is not
            // examined.
            if (array_out[1] != 0x01)
            {
                return -82;
            }
            return 0;

        }
        /// <summary>
        /// Writes the 8-byte password built from new_HKey and new_LKey to address 496, authorising
        /// the write with the password from W_HKey and W_LKey. Failures come back as Y_Write's
        /// codes.
        /// </summary>
        public Int32 SetReadPassword(string W_HKey, string W_LKey, string new_HKey, string new_LKey, string Path)
        {
            Int32 ret;


            IntPtr ex_sim;
            byte[] password = new byte[8];
            byte[] data = new byte[8];
            myconvert(W_HKey, W_LKey, password);
            myconvert(new_HKey, new_LKey, data);

            short address = 496;

            ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);
            ret = Y_Write(data, address, 8, password, Path, 0);
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            return ret;
        }
        /// <summary>
        /// Same as SetReadPassword but writes the new 8 bytes to address 504, the last 8 bytes of
        /// the 512-byte range Y_Write allows.
        /// </summary>
        public Int32 SetWritePassword(string W_HKey, string W_LKey, string new_HKey, string new_LKey, string Path)
        {
            Int32 ret;
            IntPtr ex_sim;
            byte[] password = new byte[8];
            byte[] data = new byte[8];
            myconvert(W_HKey, W_LKey, password);
            myconvert(new_HKey, new_LKey, data);
            short address = 504;
            ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);

            ret = Y_Write(data, address, 8, password, Path, 0);
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            return ret;
        }

        /// <summary>
        /// 在加密狗中写入字符串
        /// </summary>
        /// <param name="InString">写入加密狗的字符串</param>
        /// <param name="address">地址</param>
        public Int32 YWriteString(string InString, Int32 address, string HKey, string LKey, string Path)
        {
            Int32 ret = 0;

            byte[] password = new byte[8];
            IntPtr ex_sim;
            Int32 j;
            Int32 bl = 0;


            // YWriteString writes the string's ANSI bytes without a terminator, so a reader must
            // know the length. ReadStringEx expects a length byte stored just before the text.
            if (address < 0) return -81;

            ret = GetTransferBufLen(Path, ref bl);
            if (bl < 100) bl = PIN_LEN;
            bl -= 8;
            if (ret != 0) return ret;

            myconvert(HKey, LKey, password);

            // nlen is a byte count, not a char count; a string ending at or before address 495 is
            // accepted, and beyond that the method returns -47.
            Int32 nlen = lstrlenA(InString);
            Int32 st = address + nlen;
            if (st > MAX_LEN) return -47;
            Byte[] str = new byte[nlen];
            CopyStringToByte(str, InString, nlen);


            ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);

            Int32 jj;
            // Same boundary split as YWriteEx. Example with bl = 8, "test" at 6: jj is 2, so "te"
            // goes to 6, then "st" goes to 8 from str[2].
            Int32 n = address % bl;
            jj = bl - n;
            if (jj > nlen) jj = nlen;
            if (jj > 0)
            {
                for (j = 0; j < jj / bl; j++)
                {
                    ret = Y_Write(str, address + j * bl, bl, password, Path, j * bl);
                    if (ret != 0)
                    {
                        ReleaseSemaphore(ex_sim, 1, 0);
                        CloseHandle(ex_sim);
                        return sub_YWrite_new(InString, address, HKey, LKey, Path);
                    }
                }
                if (jj - bl * j > 0)
                {
                    ret = Y_Write(str, address + j * bl, jj - j * bl, password, Path, bl * j);
                    if (ret != 0)
                    {
                        ReleaseSemaphore(ex_sim, 1, 0);
                        CloseHandle(ex_sim);
                        return sub_YWrite_new(InString, address, HKey, LKey, Path);
                    }
                }
            }
            nlen -= jj;
            address += jj;
            if (nlen > 0)
            {
                // Failures after the first segment return the device code directly instead of
                // falling back to byte-by-byte writes as the first segment does.
                for (j = 0; j < nlen / bl; j++)
                {
                    ret = Y_Write(str, address + j * bl, bl, password, Path, jj + bl * j);
                    if (ret != 0)
                    {
                        ReleaseSemaphore(ex_sim, 1, 0);
                        CloseHandle(ex_sim);
                        return ret;
                    }
                }
                if (nlen - bl * j > 0)
                {
                    ret = Y_Write(str, address + j * bl, nlen - j * bl, password, Path, jj + bl * j);
                    if (ret != 0)
                    {
                        ReleaseSemaphore(ex_sim, 1, 0);
                        CloseHandle(ex_sim);
                        return ret;
                    }
                }
            }
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            return ret;
        }
        /// <summary>
        /// Reads nlen bytes at address in chunks of bl. On a failed chunk it releases the semaphore
        /// and rereads byte by byte through sub_YRead_new. The string is returned up to the first
        /// zero byte, decoded with the ANSI code page.
        /// </summary>
        public Int32 YReadString(ref string OutString, Int32 address, Int32 nlen, string HKey, string LKey, string Path)
        {
            Int32 ret = 0;

            byte[] password = new byte[8];
            IntPtr ex_sim;
            Int32 j;
            Int32 bl = 0;

            byte[] buff = new byte[nlen];
            myconvert(HKey, LKey, password);

            if (address < 0) return -81;

            ret = GetTransferBufLen(Path, ref bl);
            if (bl < 100) bl = PIN_LEN;

            if (ret != 0) return ret;

            // address + nlen may be at most MAX_LEN (495); otherwise -47 is returned before the
            // device is touched.
            int st = address + nlen;
            if (st > MAX_LEN) return -47;

            ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);
            for (j = 0; j < nlen / bl; j++)
            {
                ret = Y_Read(buff, address + j * bl, bl, password, Path, j * bl);
                if (ret != 0)
                {
                    ReleaseSemaphore(ex_sim, 1, 0);
                    CloseHandle(ex_sim);
                    return sub_YRead_new(ref OutString, address, nlen, HKey, LKey, Path);
                }
            }
            if (nlen - bl * j > 0)
            {
                ret = Y_Read(buff, address + j * bl, nlen - (bl * j), password, Path, bl * j);
                if (ret != 0)
                {
                    ReleaseSemaphore(ex_sim, 1, 0);
                    CloseHandle(ex_sim);
                    return sub_YRead_new(ref OutString, address, nlen, HKey, LKey, Path);
                }
            }
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);

            // The builder is pre-filled with nlen '0' characters, then CopyByteToString replaces
            // the content with the bytes read.
            StringBuilder tf = new StringBuilder("", nlen);
            for (j = 0; j < nlen; j++)
            {
                tf.Append(0);
            }
            CopyByteToString(tf, buff, nlen);
            OutString = tf.ToString();
            return ret;
        }
        /// <summary>
        /// Loads a 16-byte TEA key into the dongle from 32 hex digits. Bytes 8 to 15 are sent with
        /// IsHi 0 first, then bytes 0 to 7 with IsHi 1, and the second step runs only when the
        /// first returned 0.
        /// </summary>
        public Int32 SetCal_2(string Key, string Path)
        {
            Int32 ret;

            byte[] key = new byte[16];
            HexStringToByteArray(Key, ref key);
            IntPtr ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");
            WaitForSingleObject(ex_sim, INFINITE);
            ret = NT_SetCal_2(key, 0, Path, 8);
            if (ret == 0)
                ret = NT_SetCal_2(key, 1, Path, 0);
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            return ret;
        }
        /// <summary>
        /// Encrypts one 8-byte block in the dongle; InBuf and outbuf are used from index 0.
        /// </summary>
        public Int32 Cal(byte[] InBuf, byte[] outbuf, string Path)
        {
            Int32 ret;

            IntPtr ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);
            ret = NT_Cal(InBuf, outbuf, Path, 0);
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            return ret;
        }
        /// <summary>
        /// Encrypts a string in the dongle, with the same padding and block rules as StrEnc: ANSI
        /// bytes plus the terminator, at least 8 bytes, and only whole blocks encrypted. The hex
        /// string is built from Dest even after a failed block, so it can mix encrypted and
        /// unencrypted bytes; the return code tells which.
        /// </summary>
        public Int32 EncString(string InString, ref string OutString, string Path)
        {
            IntPtr ex_sim;
            Byte[] Src, Dest;
            Int32 i, len, Srclen;
            Int32 ret = 0;
            Srclen = lstrlenA(InString) + 1;
            len = Srclen;
            if (Srclen < 8)
            {
                len = 8;
            }
            Src = new byte[len];
            Dest = new byte[len];
            CopyStringToByte(Src, InString, Srclen);
            Src.CopyTo(Dest, 0);
            ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);

            for (i = 0; i <= len - 8; i = i + 8)
            {
                // The same offset i is used for input and output, so block i of Src is encrypted
                // into block i of Dest.
                ret = NT_Cal(Src, Dest, Path, i);
                if (ret != 0)
                {
                    break;
                }
            }
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            OutString = "";
            for (i = 0; i <= len - 1; i = i + 1)
            {
                OutString = OutString + Dest[i].ToString("X2");
            }
            return ret;
        }
        /// <summary>
        /// Sends MYRESET to the dongle under the semaphore; 0 in reply byte 0 means success,
        /// otherwise -82.
        /// </summary>
        public Int32 ReSet(string Path)
        {
            Int32 ret;
            IntPtr ex_sim;
            ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);
            ret = NT_ReSet(Path);
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            return ret;
        }
        private Int32 NT_ReSet(string Path)
        {
            byte[] array_in = new byte[25];
            byte[] array_out = new byte[25];

            IntPtr hUsbDevice = IntPtr.Zero;

            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;

            array_in[1] = MYRESET;
            if (!SetFeature(hUsbDevice, array_in, 2))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            if (!GetFeature(hUsbDevice, array_out, 2))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            CloseHandle(hUsbDevice);
            if (array_out[0] != 0)
            {
                return -82;
            }
            return 0;

        }

        /// <summary>
        /// Like NT_GetIDVersion but sends GETVEREX; the version is the first reply byte.
        /// </summary>
        public Int32 NT_GetVersionEx(ref short Version, string Path)
        {
            Int32 ret;
            IntPtr ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);
            ret = F_GetVersionEx(ref Version, Path);
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            return ret;
        }
        private Int32 F_GetVersionEx(ref short Version, string Path)
        {
            byte[] array_in = new byte[25];
            byte[] array_out = new byte[25];
            IntPtr hUsbDevice = IntPtr.Zero;

            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;

            array_in[1] = GETVEREX;
            if (!SetFeature(hUsbDevice, array_in, 1))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            if (!GetFeature(hUsbDevice, array_out, 1))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            CloseHandle(hUsbDevice);
            Version = array_out[0];
            return 0;
        }
        /// <summary>
        /// Byte-by-byte fallback for YReadString. Each YRead takes the semaphore on its own, and
        /// the first failing byte ends the read with its code, leaving OutString unchanged.
        /// </summary>
        private Int32 sub_YRead_new(ref string OutString, Int32 Address, Int32 nlen, string HKey, string LKey, string Path)
        {
            Int32 j;
            Int32 ret = 0;
            byte[] buff = new byte[nlen];

            for (j = 0; j < nlen; j++)
            {
                ret = YRead(ref buff[j], Address + j, HKey, LKey, Path);
                if (ret != 0) return ret;
            }

            StringBuilder tf = new StringBuilder("", nlen);
            for (j = 0; j < nlen; j++)
            {
                tf.Append(0);
            }
            CopyByteToString(tf, buff, nlen);
            OutString = tf.ToString();
            return ret;
        }

        /// <summary>
        /// Byte-by-byte fallback for YWriteString. It rewrites the whole string from Address,
        /// including bytes the chunked pass may already have written.
        /// </summary>
        private Int32 sub_YWrite_new(string InString, Int32 Address, string HKey, string LKey, string Path)
        {
            Int32 j;
            Int32 ret = 0;
            byte[] tf;

            Int32 len = lstrlenA(InString);

            tf = new byte[len];
            CopyStringToByte(tf, InString, len);

            for (j = 0; j < len; j++)
            {
                ret = YWrite(tf[j], Address + j, HKey, LKey, Path);
                if (ret != 0) return ret;
            }

            return ret;
        }
        /// <summary>
        /// Byte-by-byte fallback for YReadEx: fills OutData[0..nlen-1] from Address onward and
        /// stops at the first error.
        /// </summary>
        private Int32 sub_YReadEx(byte[] OutData, Int32 Address, Int32 nlen, string HKey, string LKey, string Path)
        {
            Int32 j;
            Int32 ret = 0;


            for (j = 0; j < nlen; j++)
            {
                ret = YRead(ref OutData[j], Address + j, HKey, LKey, Path);
                if (ret != 0) return ret;
            }

            return ret;
        }
        /// <summary>
        /// Byte-by-byte fallback for YWriteEx: writes indata[0..len-1] from Address onward, so
        /// callers pass the starting address and full length.
        /// </summary>
        private Int32 sub_YWriteEx(byte[] indata, Int32 Address, Int32 len, string HKey, string LKey, string Path)
        {
            Int32 j;
            Int32 ret = 0;

            for (j = 0; j < len; j++)
            {
                ret = YWrite(indata[j], Address + j, HKey, LKey, Path);
                if (ret != 0) return ret;
            }
            return ret;
        }

        /// <summary>
        /// Sends command 0x55 under the semaphore; the second request byte is 0x00 when IsHidOnly
        /// is true and 0xFF otherwise.
        /// </summary>
        public Int32 SetHidOnly(bool IsHidOnly, string Path)
        {
            Int32 ret;

            IntPtr ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);
            ret = NT_SetHidOnly(IsHidOnly, Path);
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            return ret;
        }
        private Int32 NT_SetHidOnly(bool IsHidOnly, string Path)
        {

            byte[] array_in = new byte[25];
            byte[] array_out = new byte[25];

            IntPtr hUsbDevice = IntPtr.Zero;

            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;

            array_in[1] = 0x55;
            if (IsHidOnly)
                array_in[2] = 0x00;
            else
                array_in[2] = 0xFF;
            if (!SetFeature(hUsbDevice, array_in, 3))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            // Reply byte 0 must be 0; any other value gives -82.
            if (!GetFeature(hUsbDevice, array_out, 1))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            CloseHandle(hUsbDevice);
            if (array_out[0] != 0)
            {
                return -82;
            }
            return 0;

        }
        /// <summary>
        /// Sends command 0x56 under the semaphore with no extra arguments; reply byte 0 equal to 0
        /// means success.
        /// </summary>
        public Int32 SetUReadOnly(string Path)
        {
            Int32 ret;

            IntPtr ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);
            ret = NT_SetUReadOnly(Path);
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            return ret;
        }
        private Int32 NT_SetUReadOnly(string Path)
        {
            byte[] array_in = new byte[25];
            byte[] array_out = new byte[25];

            IntPtr hUsbDevice = IntPtr.Zero;

            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;

            array_in[1] = 0x56;
            if (!SetFeature(hUsbDevice, array_in, 3))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            if (!GetFeature(hUsbDevice, array_out, 1))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            CloseHandle(hUsbDevice);
            if (array_out[0] != 0)
            {
                return -82;
            }
            return 0;

        }
        /// <summary>
        /// Sets out_len to FeatureReportByteLength - 5 and leaves it unchanged on failure. A
        /// 73-byte report gives 68.
        /// </summary>
        private Int32 sub_GetTransferBufLen(IntPtr hDevice, ref Int32 out_len)
        {
            IntPtr PreparsedData = IntPtr.Zero;
            HIDP_CAPS capabilities = new HIDP_CAPS();
            if (!HidD_GetPreparsedData(hDevice, ref PreparsedData))
                return -93;

            if (!(HidP_GetCaps(PreparsedData, ref capabilities) > 0))
            {
                HidD_FreePreparsedData(PreparsedData);
                return -93;
            }

            HidD_FreePreparsedData(PreparsedData);
            out_len = capabilities.FeatureReportByteLength - 5;
            return 0;
        }

        /// <summary>
        /// Opens the device only to read its capabilities and closes it again; callers run this
        /// before taking the semaphore.
        /// </summary>
        private Int32 GetTransferBufLen(string Path, ref Int32 out_len)
        {
            IntPtr hDevice = IntPtr.Zero;

            if (OpenMyDevice(ref hDevice, Path) != 0) return -92;
            Int32 ret = sub_GetTransferBufLen(hDevice, ref out_len);
            CloseHandle(hDevice);
            return ret;
        }



        /// <summary>
        /// Sends the SM2 key pair and user name in one report: private key at 2 to 33, public X at
        /// 34 to 65, Y at 66 to 97 and the 80-byte name at 98 to 177. That is 2 + 96 + 80 = 178
        /// bytes. Each input array must have at least 32 (or 80) bytes.
        /// </summary>
        private Int32 NT_Set_SM2_KeyPair(byte[] PriKey, byte[] PubKeyX, byte[] PubKeyY, byte[] sm2_UserName, string Path)
        {
            byte[] array_in = new byte[256];
            byte[] array_out = new byte[25];

            Int32 i;
            IntPtr hUsbDevice = IntPtr.Zero;

            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;

            array_in[1] = SET_ECC_KEY;//0x32
            for (i = 0; i < ECC_MAXLEN; i++)
            {
                array_in[2 + i] = PriKey[i];
                array_in[2 + i + ECC_MAXLEN] = PubKeyX[i];
                array_in[2 + i + 64] = PubKeyY[i];
            }
            for (i = 0; i < SM2_USENAME_LEN; i++)
            {
                array_in[2 + i + 96] = sm2_UserName[i];
            }

            if (!SetFeature(hUsbDevice, array_in, 178))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            if (!GetFeature(hUsbDevice, array_out, 2))
            {
                CloseHandle(hUsbDevice);
                return -94;
            }
            CloseHandle(hUsbDevice);

            // For the SM2 commands, 0x20 in reply byte 0 marks success; anything else is
            // USBStatusFail.
            if (array_out[0] != 0x20) return USBStatusFail;
            return 0;

        }
        /// <summary>
        /// Has the dongle generate an SM2 key pair. The 98-byte reply holds status, 32 private-key
        /// bytes at 1 to 32 and 65 public-key bytes at 33 to 97, so PubKey needs 65 bytes.
        /// </summary>
        private Int32 NT_GenKeyPair(byte[] PriKey, byte[] PubKey, string Path)
        {
            byte[] array_in = new byte[256];
            byte[] array_out = new byte[256];
            array_out[0] = 0xFB;
            Int32 i;
            IntPtr hUsbDevice = IntPtr.Zero;

            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;


            array_in[1] = GEN_KEYPAIR;//0x37
            if (!SetFeature(hUsbDevice, array_in, 2))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            if (!GetFeature(hUsbDevice, array_out, 98))
            {
                CloseHandle(hUsbDevice);
                return -94;
            }
            CloseHandle(hUsbDevice);

            if (array_out[0] != 0x20)
            {
                return FAILEDGENKEYPAIR;
            }
            for (i = 0; i < ECC_MAXLEN; i++)
            {
                PriKey[i] = array_out[i + 1];
            }
            for (i = 0; i < 65; i++)
            {
                PubKey[i] = array_out[i + 33];
            }
            return 0;

        }
        /// <summary>
        /// Sends GET_CHIPID and reads 17 bytes: a 0x20 status byte, then the 16-byte chip ID copied
        /// to OutChipID.
        /// </summary>
        private Int32 NT_GetChipID(byte[] OutChipID, string Path)
        {
            Int32 i;
            byte[] array_in = new byte[25];
            byte[] array_out = new byte[25];

            IntPtr hUsbDevice = IntPtr.Zero;

            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;

            array_in[1] = GET_CHIPID;//0x53
            if (!SetFeature(hUsbDevice, array_in, 1))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            if (!GetFeature(hUsbDevice, array_out, 17))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            CloseHandle(hUsbDevice);
            if (array_out[0] != 0x20) return USBStatusFail;
            for (i = 0; i < 16; i++)
            {
                OutChipID[i] = array_out[i + 1];
            }

            return 0;
        }
        /// <summary>
        /// Reads the stored public key and user name: status at 0, X at 1 to 32, Y at 33 to 64 and
        /// the 80-byte name at 65 to 144. That is 146 bytes requested.
        /// </summary>
        private Int32 NT_Get_SM2_PubKey(byte[] KGx, byte[] KGy, byte[] sm2_UserName, string Path)
        {
            byte[] array_in = new byte[256];
            byte[] array_out = new byte[256];
            Int32 i;
            IntPtr hUsbDevice = IntPtr.Zero;

            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;

            array_in[1] = GET_ECC_KEY;//0x33
            if (!SetFeature(hUsbDevice, array_in, 2))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            if (!GetFeature(hUsbDevice, array_out, SM2_USENAME_LEN + 64 + 2))
            {
                CloseHandle(hUsbDevice);
                return -94;
            }
            CloseHandle(hUsbDevice);

            if (array_out[0] != 0x20) return USBStatusFail;
            for (i = 0; i < ECC_MAXLEN; i++)
            {
                KGx[i] = array_out[i + 1];
                KGy[i] = array_out[i + 1 + ECC_MAXLEN];
            }
            for (i = 0; i < SM2_USENAME_LEN; i++)
            {
                sm2_UserName[i] = array_out[i + 1 + ECC_MAXLEN * 2];
            }
            return 0;
        }


        /// <summary>
        /// Changes the PIN. Both PINs are truncated to 16 ANSI bytes and zero-padded, then placed
        /// at 2 to 17 (old) and 18 to 33 (new). Reply byte 0 is the command status and byte 1 the
        /// PIN check; each must be 0x20.
        /// </summary>
        private Int32 NT_Set_Pin(string old_pin, string new_pin, string Path)
        {

            byte[] array_in = new byte[256];
            byte[] array_out = new byte[256];
            Int32 i;
            IntPtr hUsbDevice = IntPtr.Zero;

            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;

            array_in[1] = SET_PIN;//0x36
            byte[] oldd = new byte[PIN_LEN];
            CopyStringToByte(oldd, old_pin, Math.Min(lstrlenA(old_pin), PIN_LEN));

            byte[] newd = new byte[PIN_LEN];
            CopyStringToByte(newd, new_pin, Math.Min(lstrlenA(new_pin), PIN_LEN));
            for (i = 0; i < PIN_LEN; i++)
            {
                array_in[2 + i] = oldd[i];
                array_in[18 + i] = newd[i];
            }
            if (!SetFeature(hUsbDevice, array_in, 34))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            if (!GetFeature(hUsbDevice, array_out, 2))
            {
                CloseHandle(hUsbDevice);
                return -94;
            }
            CloseHandle(hUsbDevice);

            if (array_out[0] != 0x20) return USBStatusFail;
            if (array_out[1] != 0x20) return FAILPINPWD;
            return 0;
        }
        /// <summary>
        /// Encrypts one packet of up to 128 bytes: length at byte 2 and data from byte 3, so inlen
        /// + 3 bytes are sent. The reply holds status, a result flag and inlen + 97 ciphertext
        /// bytes from index 2. For 128 input bytes, 131 are sent and 228 read.
        /// </summary>
        private Int32 NT_SM2_Enc(byte[] inbuf, byte[] outbuf, byte inlen, string Path)
        {
            byte[] array_in = new byte[256];
            byte[] array_out = new byte[256];
            Int32 i;
            IntPtr hUsbDevice = IntPtr.Zero;

            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;

            array_in[1] = MYENC;//0x34
            array_in[2] = inlen;
            for (i = 0; i < inlen; i++)
            {
                array_in[3 + i] = inbuf[i];
            }
            if (!SetFeature(hUsbDevice, array_in, inlen + 1 + 2))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            if (!GetFeature(hUsbDevice, array_out, inlen + SM2_ADDBYTE + 3))
            {
                CloseHandle(hUsbDevice);
                return -94;
            }
            CloseHandle(hUsbDevice);

            if (array_out[0] != 0x20) return USBStatusFail;
            if (array_out[1] == 0) return FAILENC;
            for (i = 0; i < inlen + SM2_ADDBYTE; i++)
            {
                outbuf[i] = array_out[2 + i];
            }

            return 0;
        }
        /// <summary>
        /// Decrypts one packet of up to 225 bytes. The PIN goes at 2 to 17, the length at 18 and
        /// the ciphertext from 19, so inlen + 19 bytes are sent. The reply gives inlen - 97
        /// plaintext bytes from index 3; a 225-byte packet reads 132 bytes and yields 128.
        /// </summary>
        private Int32 NT_SM2_Dec(byte[] inbuf, byte[] outbuf, byte inlen, string pin, string Path)
        {
            byte[] array_in = new byte[256];
            byte[] array_out = new byte[256];

            Int32 i;
            IntPtr hUsbDevice = IntPtr.Zero;

            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;

            array_in[1] = MYDEC;//0x35
            byte[] newd = new byte[PIN_LEN];
            CopyStringToByte(newd, pin, Math.Min(lstrlenA(pin), PIN_LEN));
            for (i = 0; i < PIN_LEN; i++)
            {
                array_in[2 + i] = newd[i];
            }
            array_in[2 + PIN_LEN] = inlen;
            for (i = 0; i < inlen; i++)
            {
                array_in[1 + 18 + i] = inbuf[i];
            }

            if (!SetFeature(hUsbDevice, array_in, inlen + 1 + 2 + PIN_LEN))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            if (!GetFeature(hUsbDevice, array_out, inlen - SM2_ADDBYTE + 4))
            {
                CloseHandle(hUsbDevice);
                return -94;
            }
            CloseHandle(hUsbDevice);
            // Reply checks run in this order: byte 2 is the PIN result, byte 1 a nonzero result
            // flag, byte 0 the command status; the first one that fails picks the code.
            if (array_out[2] != 0x20) return FAILPINPWD;
            if (array_out[1] == 0) return FAILENC;
            if (array_out[0] != 0x20) return USBStatusFail;
            for (i = 0; i < inlen - SM2_ADDBYTE; i++)
            {
                outbuf[i] = array_out[3 + i];
            }
            return 0;
        }
        /// <summary>
        /// Signs a 32-byte value: the PIN at 2 to 17 and the value at 18 to 49, 50 bytes in all.
        /// The 67-byte reply holds the command status, the PIN result and a 64-byte signature from
        /// index 2.
        /// </summary>
        private Int32 NT_Sign(byte[] inbuf, byte[] outbuf, string pin, string Path)
        {
            byte[] array_in = new byte[256];
            byte[] array_out = new byte[256];
            Int32 i;
            IntPtr hUsbDevice = IntPtr.Zero;

            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;


            array_in[1] = YTSIGN;//0x51

            byte[] newd = new byte[PIN_LEN];
            CopyStringToByte(newd, pin, Math.Min(lstrlenA(pin), PIN_LEN));
            for (i = 0; i < PIN_LEN; i++)
            {
                array_in[2 + i] = newd[i];
            }

            for (i = 0; i < ECC_MAXLEN; i++)
            {
                array_in[PIN_LEN + 2 + i] = inbuf[i];
            }

            if (!SetFeature(hUsbDevice, array_in, 2 + PIN_LEN + ECC_MAXLEN))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            if (!GetFeature(hUsbDevice, array_out, 2 + 64 + 1))
            {
                CloseHandle(hUsbDevice);
                return -94;
            }
            CloseHandle(hUsbDevice);

            if (array_out[1] != 0x20) return FAILPINPWD;
            if (array_out[0] != 0x20) return USBStatusFail;
            for (i = 0; i < 64; i++)
            {
                outbuf[i] = array_out[2 + i];
            }

            return 0;
        }
        /// <summary>
        /// Same request and reply layout as NT_Sign, sent with command byte YTSIGN_2 instead of
        /// YTSIGN.
        /// </summary>
        private Int32 NT_Sign_2(byte[] inbuf, byte[] outbuf, string pin, string Path)
        {
            byte[] array_in = new byte[256];
            byte[] array_out = new byte[256];
            Int32 i;
            IntPtr hUsbDevice = IntPtr.Zero;

            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;


            array_in[1] = YTSIGN_2;//0x53

            byte[] newd = new byte[PIN_LEN];
            CopyStringToByte(newd, pin, Math.Min(lstrlenA(pin), PIN_LEN));
            for (i = 0; i < PIN_LEN; i++)
            {
                array_in[2 + i] = newd[i];
            }

            for (i = 0; i < ECC_MAXLEN; i++)
            {
                array_in[PIN_LEN + 2 + i] = inbuf[i];
            }

            if (!SetFeature(hUsbDevice, array_in, 2 + PIN_LEN + ECC_MAXLEN))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            if (!GetFeature(hUsbDevice, array_out, 2 + 64 + 1))
            {
                CloseHandle(hUsbDevice);
                return -94;
            }
            CloseHandle(hUsbDevice);
            if (array_out[1] != 0x20) return FAILPINPWD;
            if (array_out[0] != 0x20) return USBStatusFail;
            for (i = 0; i < 64; i++)
            {
                outbuf[i] = array_out[2 + i];
            }
            return 0;
        }
        /// <summary>
        /// Sends the 32-byte value and the 64-byte signature, 98 bytes in all. IsVerified is set from
        /// the second reply byte before the status is checked, so it holds a value even when
        /// USBStatusFail is returned.
        /// </summary>
        private Int32 NT_Verify(byte[] inbuf, byte[] InSignBuf, ref bool IsVerified, string Path)
        {
            byte[] array_in = new byte[256];
            byte[] array_out = new byte[256];
            Int32 i;
            IntPtr hUsbDevice = IntPtr.Zero;

            if (OpenMyDevice(ref hUsbDevice, Path) != 0) return -92;

            // Request layout: the 32-byte value at 2 to 33 and the 64-byte signature at 34 to 97.
            array_in[1] = YTVERIFY;//0x52
            for (i = 0; i < ECC_MAXLEN; i++)
            {
                array_in[2 + i] = inbuf[i];
            }
            for (i = 0; i < 64; i++)
            {
                array_in[2 + ECC_MAXLEN + i] = InSignBuf[i];
            }

            if (!SetFeature(hUsbDevice, array_in, ECC_MAXLEN + 64 + 2))
            {
                CloseHandle(hUsbDevice);
                return -93;
            }
            if (!GetFeature(hUsbDevice, array_out, 3))
            {
                CloseHandle(hUsbDevice);
                return -94;
            }
            CloseHandle(hUsbDevice);
            IsVerified = (array_out[1] != 0);
            if (array_out[0] != 0x20) return USBStatusFail;
            return 0;
        }
        /// <summary>
        /// Builds uppercase hex from the first nlen bytes, two digits per byte; 32 bytes give 64
        /// characters.
        /// </summary>
        private string ByteArrayToHexString(byte[] in_data, Int32 nlen)
        {
            string retstr = "";
            for (Int32 i = 0; i < nlen; i++)
            {
                retstr = retstr + in_data[i].ToString("X2");
            }
            return retstr;
        }

        /// <summary>
        /// 生成SM2密钥对
        /// </summary>
        public Int32 YT_GenKeyPair(ref string PriKey, ref string PubKeyX, ref string PubKeyY, string InPath)
        {
            Int32 ret, i;
            byte[] Pri = new byte[ECC_MAXLEN];
            byte[] Pub = new byte[65];

            IntPtr ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);
            ret = NT_GenKeyPair(Pri, Pub, InPath);
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);

            PriKey = ByteArrayToHexString(Pri, ECC_MAXLEN);

            PubKeyX = "";
            PubKeyY = "";
            // Pub[0], the first public-key byte, goes into neither string; X comes from Pub[1..32]
            // and Y from Pub[33..64]. The strings are built even when ret is not 0.
            for (i = 0; i < ECC_MAXLEN; i++)
            {
                PubKeyX = PubKeyX + Pub[i + 1].ToString("X2");
                PubKeyY = PubKeyY + Pub[i + 1 + ECC_MAXLEN].ToString("X2");
            }
            return ret;
        }
        /// <summary>
        /// 设置SM2密钥对
        /// </summary>
        public Int32 Set_SM2_KeyPair(string PriKey, string PubKeyX, string PubKeyY, string SM2_UserName,
            string InPath)
        {
            Int32 ret;
            byte[] Pri = new byte[ECC_MAXLEN];
            byte[] PubX = new byte[ECC_MAXLEN];
            byte[] PubY = new byte[ECC_MAXLEN];
            byte[] buff = new byte[SM2_USENAME_LEN];

            // Each hex string is converted into a new array of half its length. NT_Set_SM2_KeyPair
            // reads 32 bytes from each, so each key string needs 64 hex digits.
            HexStringToByteArray(PriKey, ref Pri);
            HexStringToByteArray(PubKeyX, ref PubX);
            HexStringToByteArray(PubKeyY, ref PubY);
            // The user name is cut to 80 ANSI bytes and the rest of buff stays zero, which marks
            // its end.
            CopyStringToByte(buff, SM2_UserName, Math.Min(lstrlenA(SM2_UserName), SM2_USENAME_LEN));

            IntPtr ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);
            ret = NT_Set_SM2_KeyPair(Pri, PubX, PubY, buff, InPath);
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            return ret;
        }

        /// <summary>
        /// 获取公钥及用户名
        /// </summary>
        public Int32 Get_SM2_PubKey(ref string PubKeyX, ref string PubKeyY, ref string sm2UserName, string InPath)
        {
            Int32 ret;
            byte[] PubKx = new byte[ECC_MAXLEN];
            byte[] PubKy = new byte[ECC_MAXLEN];
            byte[] buff = new byte[SM2_USENAME_LEN];

            IntPtr ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);
            ret = NT_Get_SM2_PubKey(PubKx, PubKy, buff, InPath);
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);

            PubKeyX = ByteArrayToHexString(PubKx, ECC_MAXLEN);
            PubKeyY = ByteArrayToHexString(PubKy, ECC_MAXLEN);

            // The 80 name bytes are turned back into text up to the first zero byte.
            StringBuilder tf = new StringBuilder("", SM2_USENAME_LEN);
            CopyByteToString(tf, buff, SM2_USENAME_LEN);
            sm2UserName = tf.ToString();

            return ret;
        }

        /// <summary>
        /// 获取芯片唯一的ID
        /// </summary>
        public Int32 GetChipID(ref string OutChipID, string InPath)
        {
            Int32 ret;
            // The chip ID buffer reuses PIN_LEN (16) as its size; the hex result has 32 digits.
            byte[] ChipID = new byte[PIN_LEN];

            IntPtr ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);
            ret = NT_GetChipID(ChipID, InPath);
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            OutChipID = ByteArrayToHexString(ChipID, PIN_LEN);
            return ret;
        }
        /// <summary>
        /// 用SM2算法来加密数据
        /// </summary>
        /// <param name="InBuf">需要加密的原文</param>
        /// <param name="OutBuf">加密后的密文</param>
        /// <param name="inlen">原文的长度</param>
        /// <param name="InPath">加密狗路径，“”代表第一个加密狗</param>
        /// <returns>成功返回0,失败返回&lt;0</returns>
        public Int32 SM2_EncBuf(byte[] InBuf, byte[] OutBuf, Int32 inlen, string InPath)
        {
            Int32 ret = 0;
            Int32 iptr, i;
            Int32 justenlen = 0;
            Int32 justdelen = 0;
            byte[] JustInBuf = new byte[MAX_DECLEN];
            byte[] JustOutBuf = new byte[MAX_DECLEN];

            IntPtr ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);

            // Plaintext is cut into packets of 128 bytes; packet k is read from InBuf[128 * k] and
            // written to OutBuf[225 * k] as iptr + 97 bytes. For inlen 300: packets 128, 128 and
            // 44 give outputs at 0, 225 and 450, and the last is 141 bytes, so OutBuf needs 591
            // bytes.
            while (inlen > 0)
            {
                if (inlen > MAX_ENCLEN) iptr = MAX_ENCLEN; else iptr = inlen;
                for (i = 0; i < iptr; i++)
                {
                    JustInBuf[i] = InBuf[justenlen + i];
                }
                ret = NT_SM2_Enc(JustInBuf, JustOutBuf, (byte)iptr, InPath);
                // The packet's output is copied before ret is checked, so a failing packet still
                // writes iptr + 97 bytes into OutBuf.
                for (i = 0; i < iptr + SM2_ADDBYTE; i++)
                {
                    OutBuf[justdelen + i] = JustOutBuf[i];
                }
                if (ret != 0)
                {
                    break;
                }
                inlen = inlen - MAX_ENCLEN;
                justenlen = justenlen + MAX_ENCLEN;
                justdelen = justdelen + MAX_DECLEN;
            }
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            return ret;
        }
        /// <summary>
        /// 用SM2算法来解密数据
        /// </summary>
        /// <param name="InBuf">需要解密的密文</param>
        /// <param name="OutBuf">解密后的原文</param>
        /// <param name="inlen">密文的长度</param>
        /// <param name="pin">PIN码</param>
        /// <param name="InPath">加密狗路径，“”代表第一个加密狗</param>
        /// <returns>成功返回0，失败返回&lt;0</returns>
        public Int32 SM2_DecBuf(byte[] InBuf, byte[] OutBuf, Int32 inlen, string pin, string InPath)
        {
            Int32 ret = 0, iptr, i;
            Int32 justenlen = 0;
            Int32 justdelen = 0;
            byte[] JustInBuf = new byte[MAX_DECLEN];
            byte[] JustOutBuf = new byte[MAX_DECLEN];

            IntPtr ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);

            // Ciphertext is cut into packets of 225 bytes, each yielding iptr - 97 plaintext bytes
            // at OutBuf[128 * k]. For 591 bytes: 225, 225 and 141 give 128, 128 and 44 bytes at 0,
            // 128 and 256. Every packet must be longer than 97 bytes.
            while (inlen > 0)
            {
                if (inlen > MAX_DECLEN) iptr = MAX_DECLEN; else iptr = inlen;
                for (i = 0; i < iptr; i++)
                {
                    JustInBuf[i] = InBuf[justenlen + i];
                }
                ret = NT_SM2_Dec(JustInBuf, JustOutBuf, (byte)iptr, pin, InPath);
                for (i = 0; i < iptr - SM2_ADDBYTE; i++)
                {
                    OutBuf[justdelen + i] = JustOutBuf[i];
                }
                if (ret != 0)
                {
                    break;
                }
                inlen = inlen - MAX_DECLEN;
                justenlen = justenlen + MAX_DECLEN;
                justdelen = justdelen + MAX_ENCLEN;
            }
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            return ret;
        }

        /// <summary>
        /// 字符串加密
        /// </summary>
        public Int32 SM2_EncString(string InString, ref string OutString, string InPath)
        {
            Int32 ret = 0;
            Int32 iptr, i;
            Int32 justenlen = 0;
            Int32 justdelen = 0;
            byte[] JustInBuf = new byte[MAX_DECLEN];
            byte[] JustOutBuf = new byte[MAX_DECLEN];

            Int32 Srclen = lstrlenA(InString) + 1;
            // Srclen counts the terminating zero; each packet of up to 128 bytes gains 97. Examples:
            // "hello" is 6 bytes, one packet, so 97 + 6 = 103 bytes, or 206 hex digits. 200 bytes
            // give 2 * 97 + 200 = 394, matching packets of 225 and 169; 128 bytes give 225.
            Int32 OutLen = ((Srclen + MAX_ENCLEN - 1) / MAX_ENCLEN) * SM2_ADDBYTE + Srclen;

            byte[] InBuf = new byte[OutLen];
            // Names are swapped here: OutBuf holds the plaintext bytes, including the terminator,
            // and InBuf receives the ciphertext.
            byte[] OutBuf = new byte[Srclen];
            CopyStringToByte(OutBuf, InString, Srclen);

            IntPtr ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);
            while (Srclen > 0)
            {
                if (Srclen > MAX_ENCLEN) iptr = MAX_ENCLEN; else iptr = Srclen;
                for (i = 0; i < iptr; i++)
                {
                    JustInBuf[i] = OutBuf[justenlen + i];
                }
                ret = NT_SM2_Enc(JustInBuf, JustOutBuf, (byte)iptr, InPath);
                for (i = 0; i < iptr + SM2_ADDBYTE; i++)
                {
                    InBuf[justdelen + i] = JustOutBuf[i];
                }
                if (ret != 0)
                {
                    break;
                }
                Srclen = Srclen - MAX_ENCLEN;
                justenlen = justenlen + MAX_ENCLEN;
                justdelen = justdelen + MAX_DECLEN;
            }
            OutString = ByteArrayToHexString(InBuf, OutLen);
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            return ret;
        }

        /// <summary>
        /// 字符串解密
        /// </summary>
        public Int32 SM2_DecString(string InString, ref string OutString, string pin, string InPath)
        {
            Int32 ret = 0;
            Int32 iptr, i;
            Int32 justenlen = 0;
            Int32 justdelen = 0;
            byte[] JustInBuf = new byte[MAX_DECLEN];
            byte[] JustOutBuf = new byte[MAX_DECLEN];

            Int32 Srclen = lstrlenA(InString) / 2;
            // Inverse of SM2_EncString's length rule, one 97 for each packet of up to 225 bytes: 394
            // bytes (788 hex digits) give 394 - 2 * 97 = 200, 225 give 128, and 103 give 6. The text
            // ends at the first zero byte, which is the terminator SM2_EncString included.
            Int32 OutLen = Srclen - ((Srclen + MAX_DECLEN - 1) / MAX_DECLEN) * SM2_ADDBYTE;

            // Here InBuf holds the parsed ciphertext; HexStringToByteArray replaces it with an
            // array of InString.Length / 2 bytes. OutBuf receives the plaintext.
            byte[] InBuf = new byte[Srclen];
            byte[] OutBuf = new byte[OutLen];
            HexStringToByteArray(InString, ref InBuf);

            IntPtr ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);
            while (Srclen > 0)
            {
                if (Srclen > MAX_DECLEN) iptr = MAX_DECLEN; else iptr = Srclen;
                for (i = 0; i < iptr; i++)
                {
                    JustInBuf[i] = InBuf[justenlen + i];
                }
                ret = NT_SM2_Dec(JustInBuf, JustOutBuf, (byte)iptr, pin, InPath);
                for (i = 0; i < iptr - SM2_ADDBYTE; i++)
                {
                    OutBuf[justdelen + i] = JustOutBuf[i];
                }
                if (ret != 0)
                {
                    break;
                }
                Srclen = Srclen - MAX_DECLEN;
                justenlen = justenlen + MAX_DECLEN;
                justdelen = justdelen + MAX_ENCLEN;
            }
            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            StringBuilder tf = new StringBuilder("", OutLen);
            CopyByteToString(tf, OutBuf, OutLen);
            OutString = tf.ToString();
            return ret;
        }

        /// <summary>
        /// Changes the dongle PIN under the semaphore; NT_Set_Pin returns FAILPINPWD when the
        /// device rejects old_pin.
        /// </summary>
        public Int32 YtSetPin(string old_pin, string new_pin, string InPath)
        {
            Int32 ret;
            IntPtr ex_sim = CreateSemaphore(0, 1, 1, "ex_sim");

            WaitForSingleObject(ex_sim, INFINITE);
            ret = NT_Set_Pin(old_pin, new_pin, InPath);

            ReleaseSemaphore(ex_sim, 1, 0);
            CloseHandle(ex_sim);
            return ret;
        }

        /// <summary>
        /// Reads a length-prefixed string: the byte at addr gives the length, and that many bytes
        /// from addr + 1 are returned as text. Both reads use the fixed HKey and LKey strings given
        /// here.
        /// </summary>
        private Int32 ReadStringEx(Int32 addr, ref string outstring, string DevicePath)
        {
            Int32 retval;
            Int32 iLen = 0;
            byte[] byHead = new byte[1];
            retval = YReadEx(byHead, (short)addr, 1, "YOUR_HKEY", "YOUR_LKEY", DevicePath);
            if (retval != 0) return retval;
            iLen = byHead[0];

            return YReadString(ref outstring, addr + 1, iLen, "YOUR_HKEY", "YOUR_LKEY", DevicePath);
        }
        /// <summary>
        /// Walks dongles by index from 0. A FindPort failure, -92 once no dongle exists at that
        /// index, ends the search with that code. Returns 0 as soon as a dongle's length-prefixed
        /// string at address 0 equals "test".
        /// </summary>
        public Int32 CheckKeyByReadEprom()
        {
            Int32 Count;
            Int32 volatile_geter;
            string DevicePath = "";
            string tempString = "";
            for (Count = 0; Count < 255; Count++)
            {
                volatile_geter = FindPort(Count, ref DevicePath);
                if (volatile_geter != 0) return volatile_geter;
                volatile_geter = ReadStringEx(00, ref tempString, DevicePath);
                if ((volatile_geter == 0) && tempString.CompareTo("test") == 0)
                {
                    return 0;
                }

            }
            return (-92);
        }
        /// <summary>
        /// Challenge check: a random index picks a pair from the two tables, each dongle encrypts
        /// SourceString[iRand] with its stored key, and the hex result must equal SouceRet[iRand].
        /// Dongles are tried by index until one matches or FindPort reports none left.
        /// </summary>
        public Int32 CheckKeyByEncstring()
        {
            Int32 Count;
            Int32 volatile_geter;
            string DevicePath = "";
            string tempString = "";
            byte[] randBytes = new byte[4];
            using (System.Security.Cryptography.RNGCryptoServiceProvider rd = new System.Security.Cryptography.RNGCryptoServiceProvider())
            {
                rd.GetBytes(randBytes);
            }
            // The four random bytes taken modulo 500 give an index from 0 to 499, so both tables
            // must hold at least 500 entries.
            Int32 iRand = (Int32)(BitConverter.ToUInt32(randBytes, 0) % 500);
            string[] SourceString = new string[]{ "30228","18260","15844","21323","32722","11265","10789","24495","1838","12378","28131","16924","30445","15360","23096","28484"
,"14591","14646","14431","29560","28777","26333","21424","21675","21336","19064","9128","5232","9494","16937","5598","20981","20491","14001","30732","3089"
,"8130","28019","527","818","6886","31344","32733","15212","32063","21068","7060","7793","20921","31814","18284","15762","11357","25667","18366","13250"
,"1109","19651","23814","10131","11755","24809","3549","27958","29833","26230","4350","18558","21689","4045","22336","20188","22054","28143","13729","26979"
,"1433","640","12088","30405","3836","29119","24384","3412","30552","21649","789","23809","30425","10870","9261","12639","29384","27536","25125","5023"
,"6032","15011","23734","3220","4793","14095","15802","1711","27886","28374","25387","20483","1018","28827","10532","15426","9414","32160","21469","26301"
,"17755","23495","6578","5224","24293","18321","19740","13778","26541","1569","9909","2352","27933","5945","12087","23633","19904","1850","18812","28329"
,"4927","24869","23678","29514","27747","16544","7512","13031","18200","1002","31042","19919","2663","7653","8088","7670","28793","2069","11219","14574"
,"155","21657","28556","4584","10548","24629","23679","15287","31183","9291","3718","19148","32022","10461","30105","22330","13013","5772","8148","7859"
,"10738","26778","9071","18056","14970","16107","10438","15788","24470","20479","5202","16049","12688","31481","20652","29128","32722","31130","14480","11972"
,"2791","12869","8408","24342","24183","10748","636","32721","19278","5728","17559","17320","341","4020","9828","21738","18837","25305","18747","14219","24634"
,"851","23192","19229","28301","7489","24084","27857","9465","18279","5994","14714","29958","21799","5234","28553","27487","18563","22310","28945","10703","25628"
,"8099","26052","319","23861","22048","31987","11193","11696","5370","20369","9831","1550","21159","25136","11155","24433","11204","18177","19623","11677","19722","24535"
,"11309","12530","32083","16420","22480","26738","18329","12025","16984","9152","17655","18697","23985","13598","1702","17061","21732","17261","8191","18880","26139","15409"
,"20606","2028","23712","25993","19900","17498","10973","4154","11635","9693","9309","27043","28541","5351","22472","28105","10196","15753","2282","31052","18579","12661"
,"19115","31599","3059","10751","14615","18451","32332","27158","21335","2492","10269","16463","30133","21385","22523","10459","29595","21310","3236","3979","20884","9022"
,"32494","12753","8009","15496","19415","8384","29059","2241","15991","25354","31789","5160","14855","14080","19539","24481","17379","29845","8732","21166","11652","3931"
,"27346","19825","24195","14467","23266","23211","16028","8416","10195","448","16297","23267","25168","14511","1954","23711","28708","30236","15010","8647","9784","25417"
,"25828","28073","662","11800","1217","11580","1640","31497","13490","30990","12280","30529","30035","14164","5297","2689","5982","24029","6939","10538","17834","21534"
,"21729","17982","12085","29991","30925","25952","20758","12715","31946","19666","24712","20987","20449","22390","21734","22538","13372","26316","4521","363","14629","29945"
,"12395","26956","21766","18110","27366","19075","8042","15740","9460","24960","11002","18741","5776","28246","32638","31372","5586","22199","13285","13507","246","26613"
,"10293","32699","18516","14593","24472","31223","6248","11374","31322","27289","9163","4717","20453","29538","3383","27344","10433","25270","29062","18187","6298","9621"
,"4531","19502","30776","22944","7382","21740","32647","32540","6699","13207","32655","19178","29450","5152","15485","6283","7407","32281","26520","31777","25458","30389"
,"14667","29807","21072","17094","11041","15576","16224","18622","20930","16219","29853","4782","22265","9885","31265","28744","5042","4062","40","14560"};
            string[] SouceRet = new string[] { "F145E9FE2D948676","8FC5CD17B2F6E266","5581EDBC06EFE237","B17552457651BDB4","45F39D5A49E53D5E","55F077C60C3183EF"
,"74357C0E64BF7664","C178EB9CE7045907","52CD0DC3EC520818","AB65CFDE5C2B944F","49A4577540DC2AD3","6AFC042C0E61ACAF","D697FD41BEAA4AEC","61955A92B4BEFB3C","1350D76984A27027"
,"4FE746CB3715E6A4","CF4876847968B4BA","69D0285D9900654E","C602AAF3DA5CC22D","CB60ADE9328F78D3","B5AE51DD0230F60F","B4005AF8720AD91A","2A2F4FC90B7CFDD3","DC2D799B4401FD15"
,"09CC768064623BEB","01052B78D0214636","9852EF11EEC63F2D","EDCB390F57600395","DF7A0248CC9CDDDF","E5AB6931C4A1BC82","2DF59C3140FA4A92","F5D5D5C6C56E85DE","FF279B59771A2810"
,"439AB95216FD1619","D170A72621EB0DF3","43DB834A1C51DB97","23827765059CA6B0","42116193B9228193","4E53C84BCDD8D5FF","A48DB2D5E7432285","B8758302DF3CBB77","182A486EEBE5F6C1"
,"1012B8F29E739604","73065616B0546BA9","F8B275ABC0197C1A","0DC7AFB7C7162989","F5F7DB5408D47B6D","E622854984E47FC5","FD360A03ED507DA4","030EA1D5E3BF94ED","57143BB30BE8943D"
,"5234E589282DA18F","0EB1DF010728ECB4","AA2677669A749242","62EA6C44B5AAEBE9","D91F075E8849EB88","5AF607BEB4D8B870","1EF2E66E8AD8889C","6A63315523F188D6","F45A2A720D118592"
,"C358123797073EA1","5801305ED9CBF1E5","9DBAA25145D5532C","210A1AC4B9BB1020","F7B3A4B66D6B72A7","9A692E0574113C3E","90CE6D21C4F15F9C","D84016B898F219A8","AA59E86549D46B6E"
,"CE8D6775D0E6BA11","850C3AA7DF6F1626","08A29C8DBF29A729","98CEF7FA8986D682","DDD3BF73AA1D09EF","9534282305289560","3A35794F8315CD92",
"B549DA6483396B19","547247EB3C647942","C72D3A18BC730BAF","B926C1E6CFC39DBB","2BBA13FD5898004F","2C84E29CDBA71C82","0E9D9A2211D4BB0F",
"C6A4DDAD42004ED6","D96DA00E15A658A2","3B05DFC7E6FD73ED","8C47BBD8334F23E4","AA4BA2A8B5D24DBC","543EE4B6D45E5633","2DE0B30C6B67E9BB",
"B44315CFE6EE634D","2F4B40FA1CB47459","C918C58BA1929BAE","2AEE52564BA538EE","09FB4C429F4EF09F","E875B69156F71280","A87D230A838863B4",
"03AEF03509125A91","C70A4E46FA5ACB78","6640208A68C015BF","0C94684368075ABC","0DA6EED361D44C67","A02618EC695FD5DA","ADBE0792CCFDCFEB",
"A54C15360512529A","7811F0BB2BFC5E6D","A808C84308A99028","3F0AD5AC1AA0AD94","7225D1049CABE165","9D366D5AD3FB35B6","86BD4C46065B336B",
"7577AC7D49A87B0F","6BA9C0CB905D34C0","CBF246A10117F833","95868FA106B0D434","4F60E281B0816141","4182E374CF8B712B","7796C64B90E215E1",
"41354F565FFC7938","EDA0D2BCDA8DBBC4","DC3323155CB0E788","4EDEE9537AF4FBFC","2644D5768637A71E","4A14FE6F60F55E64","FA81BCB810B8012F",
"5A09D0F02948AB3E","A0470EFC821E759C","CA13B6F9BDA1D6A5","85A164379E08AB3D","9A69C9ECB6DDAD95","FD21782AB241F24B","6EB93D559B50B197",
"78539A6612D8FB1D","B08DF4B9615DB7CE","1BEF950E7B30A498","9D3B9D25CF3BFF5D","8411BA574B065C3E","76669032919E88D7","044EAB792820CB74",
"B1A11E55BB3DB893","14B29DC217D526B9","A23FB72A95E46C26","A13CDDE3BD87EEAF","098FDADD2708756D","EFFD2F74DF5A612F","53DF7BBDA643A680",
"E85F9ED9383BBEB6","75B4C816B27655E3","923DA7D0E51A79E8","CF9F41DA4DB738BB","E9AF9ADAB706D0F6","27FF4DF0317C1435","42802A3098F48D2E",
"592BF8C08BED306B","647FED3BAD57AEAD","C40B2092C2DDA542","2120301B0F77B216","8C70C819C368557F","49CF12DC091A0ADB","6F7AE11117A2B81E",
"1915A1538759F71A","847A762AD0383405","062A205B5DC708C2","A52C84CE5DADCD22","541167B44A81B3F8","D9620BDB4846E81C","D453B178A6457FDE",
"2B9785CD24D97949","FDAF94E3205B8108","7A7834AAB30D6277","2C038341A6907BDB","16F4C27C369080EE","111E8DCA94A942C1","B74EED2465C78373",
"1CD98026E83D7914","F33E62A378C1CF2B","EFA7910467671453","F90D0A49A5BCCCE8","8722D0FD0691A29E","007012F04F1A8782","BB3FB923C1FC3D46",
"A03F7CB3B54240C1","A2A639D930BE9A9C","BD324898A7CA3914","1FA5CCADF2CC0018","DFAF83B621B9992A","A1BE80D7AEE251FE","7B9FC1D048A53955",
"ADABF80B5476A09E","31B5450E4BBFE446","AA2A038805B0E1AE","BFC2D35ACD1D60D9","45F39D5A49E53D5E","10119E8CB4625DB5","EC94E133DC953760",
"088CA83BDE1B4280","927BEE4834C10F63","D54E2C2827831A65","C3148034602B174B","3368BF8D3B8F974C","3E58738F1DAB9752","BA3A04B10F772D46",
"E9B828783CE4CC2B","3A398F91F7EAEF36","919B302E65AF3AA2","FE59E6F16C34A9CF","A4B3FE1A4984007D","B591518777144E73","18E893B4335CD04F",
"EBF1E1B1B538BCA9","37032A7F2D7CA3B0","1C8AE0AEAF00BD36","DA4060C45644E238","B11892E34DE23BB4","FF1397981F2D7BFE","ADB229479E52986A",
"878594D2FA7781EC","7A1B1C9035D6C403","05FF182EB293AC27","E034E91176917177","BFA791753DE16879","BE4C7E9496F64C77","3042A03172420BD2",
"A3F5A066AD9667D9","F79E44A68468FA48","8DAF14FCB5B8CB25","24AA937FCAE2A83E","AF974868C1123B53","29128E9AB53C9F8E","F10F0808E2193533",
"334465D67F1C5C21","6A669BE5E52B032E","1FAD032615D66B68","E00503B79DD57338","18A1DFF807BB3949","07451162B2DC8C5F","A531932A12870481",
"81DE347A8B5AB5B0","E4FE5F7588D01F3E","F6CCA868AE1C688D","2F48165E4088331B","396E6224437AD5B9","42919BD7E51DD079","506DA9C14A830D1F",
"F4D727A5B166EF95","1B15BC34EDCC46BC","4440C09B6500D20C","F8D5853ACFA6B627","02557EEF63BD37F3","637EF1E35C7FC909","F45B8FA00F7196F0",
"DAEB192B42FA109D","ED5E0667EF18A29D","FAF0C33E6DD37754","66310280BE9C055C","17F38B815CC8965A","20300383D72EDCF1","EC4BEE21AFDB2D5F",
"ABA42C78E28D5071","0D65D6DB17BCB7A4","45B2AC0CF93063A8","D8A6540F9211F7FF","B3E5BC6D24509D47","628AC40C2D6B8C6E","BC683523435445AA",
"804F2144C6EB9F69","8BA2425E294F03A4","F38D53A1A6E29409","E16C0CB977BF9C2A","AB98DDF1ED86418E","6B505C9C0C3F4293","8CEF662D05905F84",
"8D36D15CF329147F","ACBD7E7910FC76DB","7313C78442006B4D","F9C3641C2E1DA9CD","6AAA080C36B0BA77","46576A838DC10046","78BAC3AD40356C2C",
"FFF8EF9AEDA1176A","1637BC87966AA149","6729EFFF3625BCE7","97138A58266D6081","09D7F6B267683BC0","33831D18CEAFBB62","7B817E93F7B5624A",
"AC28C78BF5DC4B4E","8E14677FA53A6901","B1A9F99D8FA851C0","EBAAF1909541E15E","69C88F4D96C070A6","86A43E32AEC57F64","6EF83D30D0C83019",
"E33F7AF2932501D7","2CBFFCE9F7BE4FD2","B6CE189F0CA0FE24","5E0EE012B28ACEAE","255733E6E64C270A","16F056C780CDCB72","0AA9B18C9DC4A7E9",
"C8F8FF5E2533455B","70BE6C5953E73857","C78003A37F7F1DB5","19B3282536F2C0FA","8F65B694348E0BAD","AB4F5B4564BCC4A4","565BD5D3613A3A8F",
"E930D403104199B5","4B0F860D38F4DCB5","8A64C8E1E15892DD","117408EC0875D6A7","FB3A20872A733DBA","83D4CB462A6B1042","8098E5BAF3FD795B",
"21A0CB44631AEECF","490381EF2731DF54","68D7532B6FB2791E","8107CAEBB99AEB05","7313B057867B47C8","1234587AFF69BCAA","55547B87951CA47B",
"D7D6E40A7E78CC12","17DA6DDFFB647FF9","42BFA08733591981","C84951876DC923FC","273D3BF489888CC6","5DACBA681FAB6DCD","FED500F59CACF59D",
"A3F9B8EECB965686","8817F48F41A3B942","EA51E0C74969EECF","FDBAC99B91F1AB92","3411969EE55FB613","FE5C715D9B6D43AA",
"C9460736A7B54339","C05533C540D50CA8","CE1C6DC76D652F91","3BB24237A3856830","5A99478B16D45F17","DC2217D3B907B55F","F26D2C5CA558D9C0",
"A20620A94A4ED59F","B394527A0A09425F","549C85A24029B30B","DD76E37653A0EE4B","E0ECAFBD3715C933","CC51C36A89BFC052","A4587918FF650E09",
"8535A6948338F316","5720A8FFE67CDEF8","78E3573C66B5EE2B","523B2362C47B7492","958C429F14D91A98","4A15A0CD49346E10","6510242D62461D69",
"541779401AB7ABF8","7202014497E49DDD","B8111B9180B726EE","B658FC62D152DB28","D3E061BF9063572C","9F0878064F11C8B0","C31E9AF8D10AA8A4",
"6B5729483AA656A8","CB31769D4601F515","CF11BB298B5F3004","8DC2CA31278CEAD5","EFC65011586970A1","FE66AF3408AC371F","E4862D0388B86D51",
"805D2628EFFF38BC","67C04DD0FD47A6E5","C4E7FCFF37E5613A","0E70032927129116","934218FFC1955C3C","030A9EFF434C1944","05ECE7638681F3A7",
"044691468AB983ED","FDA72EB08A8249DE","143926728E9358B4","7A8262D6DBAD166E","4F4AC6CB8CEB9E08","66220298685D5296","6E68062B0329DDE3",
"897928F53B729B78","45388D37FBAA3FEE","FC5C005AF27F419B","226C58D7EF2FBD9B","3F78EAF957DC198D","4BB06D37CF4CA988","E4EB7743F4FF9A66",
"CF9CF115E265275C","94EC640CD618B5CA","3E5D6C150076FC8D","86DDC94385E4FB08","D54C4F092FF2583D","1F79936ED2C7F190","60741EC8C458A78C",
"1E8B75201EE6BADA","3DDF26B986087309","0816DD7669C1D453","E381B0B7C83D2206","FA3E38CFB48588EB","C60B5DEE00C2CFF9","D68FD61767863270",
"8B2066AA6812A8BC","B74BFE3143B41FE5","7B48267D2FB69105","0B405811E24A28B9","4B2F2DC3621E23EE","E4351735894AF437","14EB9E2625DC9EFF",
"C200B7DBAA4BB613","912F7B401E232E9A","F6FDEF476D2B7010","38A25206B90D7A58","255187A0623539D3","2B2B873D56A25184","DE589BDC8BA3A2F4",
"E699EDB291DE6E84","27BF83034D8599D2","3B72A0F375E9F023","C4936C770E0A8161","AC219ED6DF1F5582","CC87BFCB0D43C721","2F5E422986F9FD72",
"31841CCE60F5ABD0","9FBBE79C26CE6500","F5936EDE77341C3F","8C5A5224A4376BC8","1E277998FF459F28","D884EA591EE39642","BD83373BC72F1D9A",
"D022D71F8A81D92B","033D05711443507D","8F0293F79C7D2DD7","7E4E0E7303B498E5","B521EF439F350032","90465A39F0A15F11","E6468DEF0E086319",
"06746FAB3F18CFAB","2C1CD61A13E20356","72FA1CCF8E95783D","47F840A8960F33D2","8804B57A4EEBFBE7","BC92FA58F62C7CCA","ACE843661E778751",
"46ACA15C7E48C9FF","40A9EB6D57D3FBF4","822ED55494EFD7FF","8A79B3FE1B05BFC4","41599699B4ABEAA4","C1E4BACB0D00DD33","170B73FA790C3E0D",
"7D290960B2D927FA","132F3A5D16D64966","A40FB40240874E64","0D922D057A0FD08C","0AF8A64A2CEFD604","7605008B07B5EAB0","2AE674A3B4A83E1C",
"A1D8C7EDA0813389","A5C207E3CE3F62FE","A51D8624CC17B19D","FC7BEE405C364196","1D36DD02C6913158","14C8D09E3306FC9B","40CF0E31A1E75605",
"1D1076404BE7249C","3A4672026C2A9AA9","2AAABE2A131E6F6C","156578AB2C039E54","0CE6CF022DAC41C4","EF7B655C56818469","4705598D7EFC059A",
"12C01A416D98262F","BFA3A63EC4A406A8","5263FB4CF12EFCC3","343B367CD4C7696C","AD1488C62804D5DB","AA9D71D10968E211","720D60F90B5210B7",
"D33FE274A432C1EA","5DDCDAAEE3C6E73A","02A2395861C9CDD3","FF96C850A667821C","B4E4F8B1EFC9F8C2","4F8605C24EBC2D0C","87B43D94304E5692",
"2C468AF02E1C13AF","50B57FB3F393F99E","586FF5A8584B7902","D23B8C98DCD6CCA5","13BA41B98524B89F","A051900AE97D67C3","A610E0C922DCA786",
"AE4DBC542D397019","CE18DA8291B9D668","1E9112957230CB17","FBBABDB19159B8CE","F466AF93200E1A72"
};
            for (Count = 0; Count < 255; Count++)
            {
                volatile_geter = FindPort(Count, ref DevicePath);
                if (volatile_geter != 0)
                {
                    return volatile_geter;
                }
                // Each source entry has at most 5 digits, so EncString pads it to one 8-byte block
                // and returns 16 hex digits, the length of each SouceRet entry.
                volatile_geter = EncString(SourceString[iRand], ref tempString, DevicePath);
                if (volatile_geter == 0 && tempString.CompareTo(SouceRet[iRand]) == 0)
                {
                    return 0;

                }
            }
            return (-92);
        }
    }

}
