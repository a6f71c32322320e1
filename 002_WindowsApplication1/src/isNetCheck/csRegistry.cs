/*
 * Reads, creates, overwrites and deletes Windows registry keys and values through direct advapi32
 * calls, addressing each key by one text path whose first segment names the root hive. Most
 * path-taking methods share the same front end. They split the path on backslashes, map the first
 * segment to a RegistryHive and rejoin the rest as the subkey. They then open it, trying legacy
 * RegOpenKey first when the path has an \enum\ segment, and otherwise (or on failure) RegOpenKeyEx
 * in the 64-bit view and then the 32-bit view. Value reads first probe the size with a null
 * buffer, then run a second query that fills a byte array. Private helpers turn those bytes into
 * strings, string arrays or integers, and writes use the reverse helpers. The save methods fall
 * back to CreateRegKey and CreateRegName when the value is not found, and nothing is kept between
 * calls.
 */
using Microsoft.VisualBasic;
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using Microsoft.Win32;

namespace isNetCheck
{
    /// <summary>
    /// Keeps no instance state, so one csRegistry can serve any number of calls, and every handle a
    /// method opens lives only in its locals, apart from FindRegHandle, which hands one back.
    /// Results come back as return values or through ref bExist. Exceptions are caught inside each
    /// method and turned into a default result instead of being thrown to the caller;
    /// GetRegMultiStringValue also shows the exception message in a message box.
    /// </summary>
    class csRegistry
    {
        #region LabVIEW API

        /// <summary>
        /// Releases a handle from RegOpenKey or RegOpenKeyEx. The methods below call it only when
        /// their handle local is not IntPtr.Zero, which is the value each of those locals starts
        /// with.
        /// </summary>
        [DllImport("advapi32.dll", EntryPoint = "RegCloseKey", SetLastError = true,
        CharSet = CharSet.Ansi, ExactSpelling = true,
        CallingConvention = CallingConvention.Winapi)]
        private static extern int RegCloseKey(
        IntPtr hKeyHand);

        /// <summary>
        /// Legacy ANSI open with no access mask or view argument, used first for paths containing
        /// \enum\. The subkey is marshalled as a VB-style by-reference string, which is why callers
        /// pass keypath with ref. The RegistryHive value goes straight in as the root handle.
        /// </summary>
        [DllImport("advapi32.dll", EntryPoint = "RegOpenKeyA", SetLastError = true,
        CharSet = CharSet.Ansi, ExactSpelling = true,
        CallingConvention = CallingConvention.Winapi)]
        private static extern int RegOpenKey(
        RegistryHive hKey,
        [MarshalAs(UnmanagedType.VBByRefStr)]ref String lpSubKey,
        ref IntPtr phkResult);

        /// <summary>
        /// Byte-array overload used for the second, data-filling query. lpcbData goes in as the
        /// array size and comes back as the number of bytes written, and lpType reports the stored
        /// type code that the REG_ constants below are compared against.
        /// </summary>
        [DllImport("advapi32.dll", CharSet = CharSet.Unicode)]
        private static extern int RegQueryValueEx(
        IntPtr hkey,
        [MarshalAs(UnmanagedType.LPWStr)] string lpValueName,
        IntPtr lpReserved,
        out uint lpType,
        byte[] lpData,
        ref uint lpcbData);

        /// <summary>
        /// IntPtr overload that lets callers pass IntPtr.Zero as lpData, so the call only reports
        /// the value's type and its size in lpcbData. Every value lookup below uses it first, both
        /// as an existence test and as a size probe.
        /// </summary>
        [DllImport("advapi32.dll", CharSet = CharSet.Unicode)]
        private static extern int RegQueryValueEx(
        IntPtr hkey,
        [MarshalAs(UnmanagedType.LPWStr)] string lpValueName,
        IntPtr lpReserved,
        out uint lpType,
        IntPtr lpData,
        ref uint lpcbData);


        /// <summary>
        /// Opens a subkey with an explicit access mask. The methods pass KEY_READ or KEY_ALL_ACCESS
        /// combined with a WOW64 view bit, so the same path can be looked up in the 64-bit view and
        /// then in the 32-bit view.
        /// </summary>
        [DllImport("advapi32.dll", EntryPoint = "RegOpenKeyEx", CharSet = CharSet.Unicode,
        CallingConvention = CallingConvention.Winapi)]
        private static extern int RegOpenKeyEx(
        RegistryHive hKey,
        string subKey,
        uint options,
        int sam,
        out IntPtr phkResult);

        /// <summary>
        /// ANSI enumeration by index into a buffer the caller sizes. It is reached only through the
        /// public RegEnumKey wrapper, which supplies a blank 300-character buffer and trims the
        /// terminator afterwards.
        /// </summary>
        [DllImport("advapi32.dll", EntryPoint = "RegEnumKeyA",
        CharSet = CharSet.Ansi,
        CallingConvention = CallingConvention.Winapi)]
        private static extern int OSRegEnumKey(
        IntPtr hKeyHand,
        int iSubKey,
        [MarshalAs(UnmanagedType.VBByRefStr)] ref String lpszName,
        int cchName);

        /// <summary>
        /// Deletes a subkey named relative to a root hive, with no access mask or view argument. A
        /// key that still has subkeys is not removed by this call.
        /// </summary>
        [DllImport("advapi32.dll", EntryPoint = "RegDeleteKeyA", SetLastError = true, CharSet = CharSet.Ansi, ExactSpelling = true,
        CallingConvention = CallingConvention.Winapi)]
        private static extern int RegDeleteKey(
        RegistryHive hKey,
        string subKey);

        #region Print Reg Create Section

        /// <summary>
        /// Creates a key, or opens it if it already exists, and reports which of the two happened
        /// through lpdwDisposition. CreateRegKey calls it for each path level that FindRegKey
        /// cannot find.
        /// </summary>
        [DllImport("advapi32.dll", SetLastError = true)]
        private static extern int RegCreateKeyEx(
        RegistryHive hKey,
        string lpSubKey,
        int Reserved,
        string lpClass,
        RegOption dwOptions,
        RegSAM samDesired,
        SECURITY_ATTRIBUTES lpSecurityAttributes,
        out UIntPtr phkResult,
        out RegResult lpdwDisposition);

        /// <summary>
        /// A class with sequential layout, so it is marshalled by reference. CreateRegKey sends a
        /// freshly constructed instance whose three fields are all zero.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public class SECURITY_ATTRIBUTES
        {
            public int nLength;
            public byte lpSecurityDescriptor;
            public int bInheritHandle;
        }

        /// <summary>
        /// Flag values for the dwOptions argument of RegCreateKeyEx. CreateRegKey only passes
        /// NonVolatile, whose value 0 sets no flag at all.
        /// </summary>
        [Flags]
        public enum RegOption
        {
            NonVolatile = 0,
            Volatile = 0x0001,
            CreateLink = 0x0002,
            BackupRestore = 0x0004,
            OpenLink = 0x0008
        }

        /// <summary>
        /// Access bits for RegCreateKeyEx that combine with |. For example, WOW64_64Key | AllAccess
        /// is 0x100 | 0xF003F = 0xF013F. Read and Execute share the value 0x20019, and WOW64_Res is
        /// both view bits together, 0x100 | 0x200.
        /// </summary>
        [Flags]
        public enum RegSAM
        {
            QueryValue = 0x00000001,
            SetValue = 0x00000002,
            CreateSubKey = 0x00000004,
            EnumerateSubKeys = 0x00000008,
            Notify = 0x00000010,
            CreateLink = 0x00000020,
            WOW64_32Key = 0x00000200,
            WOW64_64Key = 0x00000100,
            WOW64_Res = 0x00000300,
            Read = 0x00020019,
            Write = 0x00020006,
            Execute = 0x00020019,
            AllAccess = 0x000F003F
        }

        /// <summary>
        /// Disposition written back by RegCreateKeyEx to tell a newly created key from an existing
        /// one. CreateRegKey receives it but never branches on it.
        /// </summary>
        public enum RegResult
        {
            CreatedNewKey = 0x00000001,
            OpenedExistingKey = 0x00000002
        }
        #endregion

        /// <summary>
        /// Removes one named value from an open key. DeleteRegName calls it with whichever handle
        /// its open sequence produced and does not look at the returned status.
        /// </summary>
        [DllImport("advapi32.dll", CharSet = CharSet.Unicode, SetLastError = true)]
        private static extern int RegDeleteValue(
            IntPtr hKey,
            [MarshalAs(UnmanagedType.LPWStr)]
        string lpValueName);

        /// <summary>
        /// Requests only the value name; the type and data pointers are passed as IntPtr.Zero.
        /// lpcbValueName carries the buffer size in characters on entry and the name length on
        /// return, so GetRegEnumNames resets it before each index.
        /// </summary>
        [DllImport("advapi32.dll", CharSet = CharSet.Unicode)]
        private static extern int RegEnumValue(IntPtr hkey, uint index,
            [Out] char[] lpValueName, ref uint lpcbValueName, IntPtr reserved,
            IntPtr lpType, IntPtr lpData, IntPtr lpcbData);

        /// <summary>
        /// Used here only for the subkey count and the value count. The class name, maximum
        /// lengths, security descriptor size and last-write time are all skipped by passing null or
        /// IntPtr.Zero.
        /// </summary>
        [DllImport("advapi32.dll", CharSet = CharSet.Unicode)]
        private static extern int RegQueryInfoKey(IntPtr hkey, byte[] lpClass, IntPtr lpcbClass, IntPtr lpReserved,
            out uint lpcSubKeys, IntPtr lpcbMaxSubKeyLen, IntPtr lpcbMaxClassLen, out uint lpcValues, IntPtr lpcbMaxValueNameLen,
            IntPtr lpcbMaxValueLen, IntPtr lpcbSecurityDescriptor, IntPtr lpftLastWriteTime);

        /// <summary>
        /// Writes raw bytes with an explicit byte count and type code. The callers build those
        /// bytes with StringToArray, StringArrayToArray or manual little-endian packing.
        /// </summary>
        [DllImport("advapi32.dll", CharSet = CharSet.Unicode)]
        private static extern int RegSetValueEx(IntPtr hkey,
            [MarshalAs(UnmanagedType.LPWStr)] string lpValueName, uint Reserved, uint dwType, byte[] lpData, uint cbData);

        #endregion

        #region LabVIEW Macro API
        /// <summary>
        /// Predefined root handle values. RegistryHive members carry the same numbers, which is why
        /// a RegistryHive can be passed straight into the hKey parameters above.
        /// </summary>
        const long HKEY_CLASSES_ROOT = 0x80000000;
        const long HKEY_CURRENT_USER = 0x80000001;
        const long HKEY_LOCAL_MACHINE = 0x80000002;
        const long HKEY_USERS = 0x80000003;
        const long HKEY_PERFORMANCE_DATA = 0x80000004;
        const long HKEY_CURRENT_CONFIG = 0x80000005;
        const long HKEY_DYN_DATA = 0x80000006;

        /// <summary>
        /// Win32 status codes, where success is 0. The code below mostly compares against the
        /// literal 0 and names ERROR_FILE_NOT_FOUND only where a missing value must be told apart
        /// from other failures.
        /// </summary>
        const int ERROR_SUCCESS = 0;
        const int ERROR_FILE_NOT_FOUND = 2;
        const int ERROR_ACCESS_DENIED = 5;
        const int ERROR_INVALID_HANDLE = 6;
        const int ERROR_BAD_NETPATH = 53;
        const int ERROR_INVALID_PARAMETER = 87;
        const int ERROR_CALL_NOT_IMPLEMENTED = 120;
        const int ERROR_INSUFFICIENT_BUFFER = 122;
        const int ERROR_BAD_PATHNAME = 161;
        const int ERROR_LOCK_FAILED = 167;
        const int ERROR_TRANSFER_TOO_LONG = 222;
        const int ERROR_MORE_DATA = 234;
        const int ERROR_NO_MORE_ITEMS = 259;

        const int ERROR_BADDB = 1009;
        const int ERROR_BADKEY = 1010;
        const int ERROR_CANTOKEY = 1011;
        const int ERROR_CANREAD = 1012;
        const int ERROR_CANWRITE = 1013;
        const int ERROR_REGISTRY_RECOVERED = 1014;
        const int ERROR_REGISTRY_CORRUPT = 1015;
        const int ERROR_REGISTRY_IO_FALED = 1016;
        const int ERROR_NOT_REGISTRY_FILE = 1017;
        const int ERROR_KEY_DELETED = 1018;

        /// <summary>
        /// Registry value type codes, as returned in lpType by RegQueryValueEx and as passed to
        /// RegSetValueEx.
        /// </summary>
        const uint REG_SZ = 1;
        const uint REG_EXPAND_SZ = 2;
        const uint REG_BINARY = 3;
        const uint REG_DWORD = 4;
        const uint REG_MULTI_SZ = 7;
        const uint REG_QWORD = 11;

        /// <summary>
        /// Key access bits that make up the combined masks used by the open calls.
        /// </summary>
        const int KEY_QUERY_VALUE = 0x0001;
        const int KEY_SET_VALUE = 0x0002;
        const int KEY_CREATE_SUB_KEY = 0x0004;
        const int KEY_ENUMERATE_SUB_KEYS = 0x0008;
        const int KEY_NOTIFY = 0x0010;
        const int KEY_CREATE_LINK = 0x0020;
        const int KEY_WOW64_RES = 0x0300;
        const int KEY_WOW64_64KEY = 0x100;
        const int KEY_WOW64_32KEY = 0x200;
        const int KEY_ALL_ACCESS = 0x2003F;
        /// <summary>
        /// Works out to (0x20000 | 0x1 | 0x8 | 0x10) &amp; ~0x100000 = 0x20019. C# constants may
        /// refer to constants declared further down, such as STANDARD_RIGHTS_READ and SYNCHRONIZE
        /// here.
        /// </summary>
        const int KEY_READ = ((STANDARD_RIGHTS_READ | KEY_QUERY_VALUE | KEY_ENUMERATE_SUB_KEYS | KEY_NOTIFY) & ~(SYNCHRONIZE));
        const int KEY_WRITE = 0x20006;
        const int STANDARD_RIGHTS_READ = 0x00020000;
        const int SYNCHRONIZE = 0x00100000;

        /// <summary>
        /// Full-access masks with a view bit, used by the write and delete paths. KEY_ALL6432 is
        /// 0x2003F | 0x200 = 0x2023F, and KEY_ALL6464 is 0x2003F | 0x100 = 0x2013F.
        /// </summary>
        const int KEY_ALL6432 = KEY_ALL_ACCESS | KEY_WOW64_32KEY;
        const int KEY_ALL6464 = KEY_ALL_ACCESS | KEY_WOW64_64KEY;
        /// <summary>
        /// Read masks with a view bit: KEY_READ6432 = 0x20219 and KEY_READ6464 = 0x20119. Wherever
        /// both are used, the 64-bit mask is tried first.
        /// </summary>
        const int KEY_READ6432 = KEY_READ | KEY_WOW64_32KEY;
        const int KEY_READ6464 = KEY_READ | KEY_WOW64_64KEY;

        //SIMPLE READ PRIMITIVES!!!!
        // HKLM\SYSTEM\CurrentControlSet\Enum\Bthenum\{00001200-0000-1000-8000-00805F9B34FB}_VID&0002054c_PID&0268\9&1e48a9d7
        public string GetRegStringValue(string sKeyPath, string sName, ref bool bExist)
        {
            // Returns the named value as text. REG_SZ and REG_EXPAND_SZ come back as stored,
            // REG_MULTI_SZ parts are joined with two spaces after each, and REG_DWORD or REG_QWORD
            // are printed in decimal. Binary and other types, a missing key or value, or an
            // exception all give an empty string. bExist is only ever set to true, after the data
            // query succeeds, so the caller must set it to false first.
            IntPtr hKeyHand = IntPtr.Zero;
            string sKeyName = String.Empty;
            Int32 result;
            string result_data_string;
            string[] array_keypath;
            string keypath;
            int result_regopen = -1;
            uint lp_type = 0;
            bool key_not_exist;
            // Default hive when the first segment matches no case below. The first segment is
            // still dropped from the subkey, so a path like SOFTWARE\X reads LocalMachine's X key.
            RegistryHive registry_hive = RegistryHive.LocalMachine;

            byte[] key_data = null;
            // Starting size for the probe query. RegQueryValueEx overwrites it with the value's
            // size in bytes, and that size then sizes key_data.
            UInt32 length = 1024;
            int ikp;
            int ui_scalar;
            Int64 int64_scalar;

            // Stays empty unless a text-producing type is decoded; every early return and the
            // catch hand back this variable.
            result_data_string = "";
            try
            {
                //DIVIDE THE KEYPATH
                array_keypath = sKeyPath.Split('\\');
                keypath = "";
                // The first segment is matched case-insensitively through ToUpperInvariant, so
                // hkey_local_machine works. An abbreviation such as HKLM matches no case and
                // leaves LocalMachine selected.
                switch (array_keypath[0].ToUpperInvariant())
                {
                    case "HKEY_CLASSES_ROOT":
                        registry_hive = RegistryHive.ClassesRoot;
                        break;
                    case "HKEY_CURRENT_CONFIG":
                        registry_hive = RegistryHive.CurrentConfig;
                        break;
                    case "HKEY_CURRENT_USER":
                        registry_hive = RegistryHive.CurrentUser;
                        break;
                    case "HKEY_DYN_DATA":
                        registry_hive = RegistryHive.DynData;
                        break;
                    case "HKEY_LOCAL_MACHINE":
                        registry_hive = RegistryHive.LocalMachine;
                        break;
                    case "HKEY_PERFORMANCE_DATA":
                        registry_hive = RegistryHive.PerformanceData;
                        break;
                    case "HKEY_USERS":
                        registry_hive = RegistryHive.Users;
                        break;
                }
                // Rejoins segments 1..n with backslashes, so HKEY_CURRENT_USER\Software\App gives
                // Software\App. A bare hive name leaves keypath empty. A trailing backslash adds
                // an empty last segment, so Software\App\ keeps its final backslash.
                for (ikp = 1; ikp < array_keypath.Length; ikp++)
                {
                    if (keypath == "")
                    {
                        keypath = array_keypath[ikp];
                    }
                    else
                    {
                        keypath = keypath + "\\" + array_keypath[ikp];
                    }
                }
                //Operation
                key_not_exist = true;
                // The \enum\ test runs on the lowercased subkey path, so it needs an Enum segment
                // that is neither the first nor the last below the hive, as in
                // SYSTEM\CurrentControlSet\Enum\USB. For such paths the legacy open counts only if
                // the value probe also succeeds.
                if (keypath.ToLowerInvariant().Contains("\\enum\\"))
                {
                    result = csRegistry.RegOpenKey(registry_hive, ref keypath, ref hKeyHand);
                    if (result == 0)
                    {
                        // Probe with a null buffer. Success means the value exists and leaves its
                        // byte size in length for the allocation below.
                        result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                        if (result_regopen == 0)
                        {
                            key_not_exist = false;
                        }
                        else
                        {
                            key_not_exist = true;
                        }
                    }
                    else
                    {
                        key_not_exist = true;
                    }
                }

                // Reached when the path has no \enum\ segment or the legacy attempt did not find
                // the value. If the 64-bit key opens but lacks the value, control still goes on to
                // the data query. That query then fails and leaves the result empty.
                if (key_not_exist)
                {
                    result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_READ6464, out hKeyHand);
                    if (result == 0)
                    {
                        result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                    }
                    // True only when the 64-bit open failed. After a successful open result is 0,
                    // and on a failed open result_regopen is still -1 or the legacy probe's
                    // non-zero code.
                    if (result != 0 && result_regopen != 0)
                    {
                        // Retries in the 32-bit view. If either this open or its probe fails, the
                        // method returns empty before allocating anything.
                        result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_READ6432, out hKeyHand);
                        if (result == 0)
                        {
                            result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                            if (result_regopen != 0)
                            {
                                result_data_string = "";
                                return result_data_string;
                            }
                        }
                        else
                        {
                            result_data_string = "";
                            return result_data_string;
                        }
                    }
                }

                // The buffer is exactly as large as the probe reported. For a REG_DWORD that is 4
                // bytes and for a REG_QWORD 8 bytes, which the length checks in the decode below
                // rely on.
                key_data = new byte[length];
                ikp = 0;
                int64_scalar = 0;
                //than read key_data
                result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, key_data, ref length);
                // The second query fills key_data and refreshes lp_type. Only when it succeeds
                // does bExist turn true and a type get decoded.
                if (result_regopen == 0)
                {
                    bExist = true;
                    // Binary data and types 5 and 6 fall into empty cases. They return an empty
                    // string even though bExist has already been set to true.
                    switch (lp_type)
                    {
                        case REG_BINARY:
                            break;
                        case 5:
                            break;
                        case 6:
                            break;
                        case REG_SZ:
                        case REG_EXPAND_SZ:
                            // Decodes UTF-16LE up to the first two-zero-byte terminator. An
                            // expandable string is returned without expansion.
                            result_data_string = ArrayToString(key_data);
                            break;
                        case REG_MULTI_SZ:
                            // Parts end at the first empty string, and each part is followed by
                            // two spaces. So {"a","b"} comes back as "a  b  ", with the trailing
                            // spaces kept.
                            string[] multiszparts = ArrayToStringArray(key_data);
                            foreach (string part in multiszparts)
                            {
                                result_data_string = result_data_string + part + "  ";
                            }
                            break;
                        case REG_DWORD:
                            // Assembles the bytes little-endian into a signed int. Bytes 01 02 00
                            // 00 give 513, while FF FF FF FF give -1 and print as "-1". Any length
                            // other than 4 yields 0.
                            if (key_data.Length == 4)
                                ui_scalar = key_data[0] | (key_data[1] << 8) | (key_data[2] << 16) | (key_data[3] << 24);
                            else
                                ui_scalar = 0;
                            result_data_string = ui_scalar.ToString();
                            break;
                        case REG_QWORD:
                            // Combines eight bytes, least significant first. Each byte is cast to
                            // Int64 before shifting so bits above 31 survive. A length other than
                            // 8 yields 0.
                            if (key_data.Length == 8)
                                int64_scalar = key_data[0] | ((Int64)key_data[1] << 8) | ((Int64)key_data[2] << 16) | ((Int64)key_data[3] << 24) |
                                             ((Int64)key_data[4] << 32) | ((Int64)key_data[5] << 40) | ((Int64)key_data[6] << 48) | ((Int64)key_data[7] << 56);
                            else
                                int64_scalar = 0;
                            result_data_string = int64_scalar.ToString();
                            break;
                    }


                }

                //close it
                if (IntPtr.Zero != hKeyHand)
                    csRegistry.RegCloseKey(hKeyHand);
            }
            catch (Exception)
            {
                // Any exception, for example from a null sKeyPath, returns whatever text had been
                // built so far, normally empty.
                return result_data_string;
            }
            return result_data_string;
        }

        /*****************************************************************/
        //Registry functions
        public Int64 GetRegDwordValue(string sKeyPath, string sName, ref bool bExist)
        {
            // Returns a REG_DWORD or REG_QWORD value as Int64. It returns 0 for a missing key or
            // value, for any other type, or on an exception. bExist turns true only for those two
            // types, after the data query succeeds. A DWORD is read as signed, so 0xFFFFFFFF comes
            // back as -1, not 4294967295.
            IntPtr hKeyHand = IntPtr.Zero;
            string sKeyName = String.Empty;
            Int32 result;
            Int64 result_data_int64;
            string[] array_keypath;
            string keypath;
            int result_regopen = -1;
            uint lp_type = 0;
            bool key_not_exist;
            RegistryHive registry_hive = RegistryHive.LocalMachine;

            byte[] key_data = null;
            // Starts at 0 rather than 1024; the probe query replaces it with the value's size
            // either way.
            UInt32 length = 0;
            int ikp;
            int ui_scalar;
            Int64 int64_scalar;

            // Every early exit returns this unchanged, so 0 means either a missing value or a
            // stored zero; only bExist tells the two apart.
            result_data_int64 = 0;
            try
            {
                //DIVIDE THE KEYPATH
                array_keypath = sKeyPath.Split('\\');
                keypath = "";
                // Hive mapping identical to the other methods, with LocalMachine kept when the
                // first segment matches nothing.
                switch (array_keypath[0].ToUpperInvariant())
                {
                    case "HKEY_CLASSES_ROOT":
                        registry_hive = RegistryHive.ClassesRoot;
                        break;
                    case "HKEY_CURRENT_CONFIG":
                        registry_hive = RegistryHive.CurrentConfig;
                        break;
                    case "HKEY_CURRENT_USER":
                        registry_hive = RegistryHive.CurrentUser;
                        break;
                    case "HKEY_DYN_DATA":
                        registry_hive = RegistryHive.DynData;
                        break;
                    case "HKEY_LOCAL_MACHINE":
                        registry_hive = RegistryHive.LocalMachine;
                        break;
                    case "HKEY_PERFORMANCE_DATA":
                        registry_hive = RegistryHive.PerformanceData;
                        break;
                    case "HKEY_USERS":
                        registry_hive = RegistryHive.Users;
                        break;
                }
                for (ikp = 1; ikp < array_keypath.Length; ikp++)
                {
                    if (keypath == "")
                    {
                        keypath = array_keypath[ikp];
                    }
                    else
                    {
                        keypath = keypath + "\\" + array_keypath[ikp];
                    }
                }
                //Operation
                key_not_exist = true;
                // The legacy open and probe for \enum\ paths. Finding the value here skips both
                // RegOpenKeyEx attempts.
                if (keypath.ToLowerInvariant().Contains("\\enum\\"))
                {
                    result = csRegistry.RegOpenKey(registry_hive, ref keypath, ref hKeyHand);
                    if (result == 0)
                    {
                        result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                        if (result_regopen == 0)
                        {
                            key_not_exist = false;
                        }
                        else
                        {
                            key_not_exist = true;
                        }
                    }
                    else
                    {
                        key_not_exist = true;
                    }
                }

                // Same fallback as in GetRegStringValue: the 32-bit view is tried only after the
                // 64-bit open fails, and the method returns 0 if that also fails.
                if (key_not_exist)
                {
                    result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_READ6464, out hKeyHand);
                    if (result == 0)
                    {
                        result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                    }
                    if (result != 0 && result_regopen != 0)
                    {
                        result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_READ6432, out hKeyHand);
                        if (result == 0)
                        {
                            result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                            if (result_regopen != 0)
                            {
                                // The key was found in the 32-bit view but the value was not, so
                                // the method returns 0 with bExist untouched.
                                return result_data_int64;
                            }
                        }
                        else
                        {
                            return result_data_int64;
                        }
                    }
                }

                // Sized from the probe, so a DWORD gets 4 bytes and a QWORD 8, matching the length
                // checks below.
                key_data = new byte[length];
                ikp = 0;
                int64_scalar = 0;
                //than read key_data
                result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, key_data, ref length);
                if (result_regopen == 0)
                {
                    // Only the two integer types set a result and bExist. A string value, for
                    // example, returns 0 and leaves bExist as the caller set it.
                    switch (lp_type)
                    {
                        case REG_DWORD:
                            if (key_data.Length == 4)
                                ui_scalar = key_data[0] | (key_data[1] << 8) | (key_data[2] << 16) | (key_data[3] << 24);
                            else
                                ui_scalar = 0;
                            // Implicit widening keeps the sign of the assembled int, so FF FF FF
                            // FF becomes -1L.
                            result_data_int64 = ui_scalar;
                            bExist = true;
                            break;
                        case REG_QWORD:
                            if (key_data.Length == 8)
                                int64_scalar = key_data[0] | ((Int64)key_data[1] << 8) | ((Int64)key_data[2] << 16) | ((Int64)key_data[3] << 24) |
                                             ((Int64)key_data[4] << 32) | ((Int64)key_data[5] << 40) | ((Int64)key_data[6] << 48) | ((Int64)key_data[7] << 56);
                            else
                                int64_scalar = 0;
                            // QWORD bits are copied as they are, so a stored value above
                            // Int64.MaxValue comes back negative.
                            result_data_int64 = int64_scalar;
                            bExist = true;
                            break;


                    }


                }

                //close it
                if (IntPtr.Zero != hKeyHand)
                    csRegistry.RegCloseKey(hKeyHand);
            }
            catch (Exception)
            {
                return result_data_int64;
            }
            return result_data_int64;
        }

        public string[] GetRegMultiStringValue(string sKeyPath, string sName, ref bool bExist)
        {
            // Returns the parts of a REG_MULTI_SZ value. It returns null when the key or value
            // cannot be found or when the value has another type. Unlike the other readers, an
            // exception shows its message in a message box before the method returns.
            IntPtr hKeyHand = IntPtr.Zero;
            string sKeyName = String.Empty;
            Int32 result;
            // null is this method's not-found answer. It is distinct from the empty array that a
            // value holding no strings produces.
            string[] result_data_multistring = null;
            string[] array_keypath;
            string keypath;
            int result_regopen = -1;
            uint lp_type = 0;
            bool key_not_exist;
            RegistryHive registry_hive = RegistryHive.LocalMachine;

            byte[] key_data = null;
            UInt32 length = 0;
            int ikp;

            try
            {
                //DIVIDE THE KEYPATH
                array_keypath = sKeyPath.Split('\\');
                keypath = "";
                // Same case-insensitive hive selection as above; an unknown first segment still
                // defaults to LocalMachine.
                switch (array_keypath[0].ToUpperInvariant())
                {
                    case "HKEY_CLASSES_ROOT":
                        registry_hive = RegistryHive.ClassesRoot;
                        break;
                    case "HKEY_CURRENT_CONFIG":
                        registry_hive = RegistryHive.CurrentConfig;
                        break;
                    case "HKEY_CURRENT_USER":
                        registry_hive = RegistryHive.CurrentUser;
                        break;
                    case "HKEY_DYN_DATA":
                        registry_hive = RegistryHive.DynData;
                        break;
                    case "HKEY_LOCAL_MACHINE":
                        registry_hive = RegistryHive.LocalMachine;
                        break;
                    case "HKEY_PERFORMANCE_DATA":
                        registry_hive = RegistryHive.PerformanceData;
                        break;
                    case "HKEY_USERS":
                        registry_hive = RegistryHive.Users;
                        break;
                }
                for (ikp = 1; ikp < array_keypath.Length; ikp++)
                {
                    if (keypath == "")
                    {
                        keypath = array_keypath[ikp];
                    }
                    else
                    {
                        keypath = keypath + "\\" + array_keypath[ikp];
                    }
                }
                //Operation
                key_not_exist = true;
                // When the legacy open finds the value, both RegOpenKeyEx attempts are skipped and
                // the legacy handle is read.
                if (keypath.ToLowerInvariant().Contains("\\enum\\"))
                {
                    result = csRegistry.RegOpenKey(registry_hive, ref keypath, ref hKeyHand);
                    if (result == 0)
                    {
                        result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                        if (result_regopen == 0)
                        {
                            key_not_exist = false;
                        }
                        else
                        {
                            key_not_exist = true;
                        }
                    }
                    else
                    {
                        key_not_exist = true;
                    }
                }

                // 64-bit view first, then the 32-bit view only when the 64-bit open itself fails.
                if (key_not_exist)
                {
                    result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_READ6464, out hKeyHand);
                    if (result == 0)
                    {
                        result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                    }
                    if (result != 0 && result_regopen != 0)
                    {
                        // Last chance in the 32-bit view; a failed open or a missing value returns
                        // null.
                        result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_READ6432, out hKeyHand);
                        if (result == 0)
                        {
                            result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                            if (result_regopen != 0)
                            {
                                return result_data_multistring;
                            }
                        }
                        else
                        {
                            return result_data_multistring;
                        }
                    }
                }

                // Sized from the probe, so the whole multi-string, including its double
                // terminator, is copied into key_data.
                key_data = new byte[length];
                //than read key_data
                result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, key_data, ref length);
                if (result_regopen == 0)
                {
                    switch (lp_type)
                    {
                        case REG_MULTI_SZ:
                            // Bytes for "x", a terminator, "y", a terminator and a final
                            // terminator give {"x","y"}. An empty value, or one that starts with
                            // an empty string, gives an empty array, and bExist is still set to
                            // true.
                            result_data_multistring = ArrayToStringArray(key_data);
                            bExist = true;
                            break;
                    }

                }
                //close it
                if (IntPtr.Zero != hKeyHand)
                    csRegistry.RegCloseKey(hKeyHand);
            }
            catch (Exception ex)
            {
                // The only reader that reports exceptions to the user; the modal dialog blocks the
                // calling thread until it is dismissed.
                MessageBox.Show(ex.Message);
                return result_data_multistring;
            }
            return result_data_multistring;
        }

        public string[] GetRegEnumSubKeys(string sKeyPath)
        {
            // Lists the immediate subkey names of a key. RegQueryInfoKey gives the count, an array
            // of that size is allocated, and RegEnumKey fills it by index. Enumeration stops at
            // the first failed index, leaving the remaining entries null. If the key opens in
            // neither view the method returns null; an exception returns an empty array.
            IntPtr hKeyHand = IntPtr.Zero;
            // Starts at -99 so the later result == 0 test cannot pass unless an open call actually
            // succeeded.
            Int32 result = -99;
            string[] result_data_multistring = null;
            string[] array_keypath;
            string keypath;
            // Stays -1 because no value is queried here, so the result != 0 && result_regopen != 0
            // test below depends on result alone.
            int result_regopen = -1;
            bool key_not_exist;
            RegistryHive registry_hive = RegistryHive.LocalMachine;

            uint cnt_sub, cnt_val;
            string[] results = null;
            int i;
            char[] bufferName;
            string resultEnumKey;
            try
            {
                //DIVIDE THE KEYPATH
                array_keypath = sKeyPath.Split('\\');
                keypath = "";
                // First segment picks the hive; an unrecognised name leaves LocalMachine and is
                // still dropped from the subkey.
                switch (array_keypath[0].ToUpperInvariant())
                {
                    case "HKEY_CLASSES_ROOT":
                        registry_hive = RegistryHive.ClassesRoot;
                        break;
                    case "HKEY_CURRENT_CONFIG":
                        registry_hive = RegistryHive.CurrentConfig;
                        break;
                    case "HKEY_CURRENT_USER":
                        registry_hive = RegistryHive.CurrentUser;
                        break;
                    case "HKEY_DYN_DATA":
                        registry_hive = RegistryHive.DynData;
                        break;
                    case "HKEY_LOCAL_MACHINE":
                        registry_hive = RegistryHive.LocalMachine;
                        break;
                    case "HKEY_PERFORMANCE_DATA":
                        registry_hive = RegistryHive.PerformanceData;
                        break;
                    case "HKEY_USERS":
                        registry_hive = RegistryHive.Users;
                        break;
                }
                for (i = 1; i < array_keypath.Length; i++)
                {
                    if (keypath == "")
                    {
                        keypath = array_keypath[i];
                    }
                    else
                    {
                        keypath = keypath + "\\" + array_keypath[i];
                    }
                }

                key_not_exist = true;
                // In this method a successful legacy open does not clear key_not_exist. The
                // RegOpenKeyEx attempts below therefore run in every case, and the handle they
                // produce is the one enumerated.
                if (keypath.ToLowerInvariant().Contains("\\enum\\"))
                {
                    result = RegOpenKey(registry_hive, ref keypath, ref hKeyHand);
                    if (result != 0)
                    {
                        key_not_exist = true;
                    }
                }
                if (key_not_exist)
                {
                    // 64-bit view first. Because result_regopen is still -1, the 32-bit retry
                    // depends only on whether this open failed.
                    result = RegOpenKeyEx(registry_hive, keypath, 0, KEY_READ6464, out hKeyHand);
                    if (result != 0 && result_regopen != 0)
                    {
                        result = RegOpenKeyEx(registry_hive, keypath, 0, KEY_READ6432, out hKeyHand);
                        if (result != 0)
                        {
                            // Neither view opened, so the method returns null, whereas an
                            // exception returns an empty array.
                            return null;
                        }
                    }
                }

                if (result == 0)
                {
                    if (hKeyHand != System.IntPtr.Zero)
                    {
                        // The return code is not checked. cnt_sub is the number of immediate
                        // subkeys and sizes the result array; three subkeys give a three-slot
                        // array.
                        RegQueryInfoKey(hKeyHand, null, IntPtr.Zero, IntPtr.Zero, out cnt_sub, IntPtr.Zero, IntPtr.Zero, out cnt_val, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero);
                        results = new string[cnt_sub];
                        i = 0;
                        bufferName = new char[1024];
                        resultEnumKey = "";
                        // i advances only on success, so names fill the array from slot 0 without
                        // gaps until the first failure.
                        while (i < cnt_sub)
                        {
                            bufferName.Initialize();
                            int cchValue = bufferName.Length;
                            // RegEnumKey returns an ANSI name already trimmed at its terminator.
                            // resultEnumKey is replaced by a new string on each call, so each slot
                            // holds its own string.
                            if (RegEnumKey(hKeyHand, i, ref resultEnumKey) == 0)
                            {
                                results[i++] = resultEnumKey;
                            }
                            else
                            {
                                break;
                            }
                        }
                        result_data_multistring = results;
                    }
                    return result_data_multistring;
                }
                else
                {
                    //close it
                    if (IntPtr.Zero != hKeyHand)
                        csRegistry.RegCloseKey(hKeyHand);
                    return new String[0];
                }
            }
            catch (Exception)
            {
                // An exception, for example from a null sKeyPath, yields an empty array rather
                // than null.
                return new String[0];
            }
        }

        public string[] GetRegEnumNames(string sKeyPath)
        {
            // Lists the value names of a key in the same shape as GetRegEnumSubKeys. The value
            // count from RegQueryInfoKey sizes the array, and RegEnumValue fills it by index using
            // a 1024-character buffer. The loop stops at the first failure, leaving later slots
            // null. The method returns null when neither view opens and an empty array on an
            // exception.
            IntPtr hKeyHand = IntPtr.Zero;
            Int32 result = -99;
            string[] result_data_multistring = null;
            string[] array_keypath;
            string keypath;
            int result_regopen = -1;
            bool key_not_exist;
            RegistryHive registry_hive = RegistryHive.LocalMachine;

            uint cnt_sub, cnt_val;
            string[] results = null;
            // Declared uint because RegEnumValue takes the index as uint. It also drives the
            // path-joining loop below.
            uint i;
            char[] bufferName;
            uint cchValue;
            try
            {
                //DIVIDE THE KEYPATH
                array_keypath = sKeyPath.Split('\\');
                keypath = "";
                // Hive mapping as in the other methods; matching ignores case.
                switch (array_keypath[0].ToUpperInvariant())
                {
                    case "HKEY_CLASSES_ROOT":
                        registry_hive = RegistryHive.ClassesRoot;
                        break;
                    case "HKEY_CURRENT_CONFIG":
                        registry_hive = RegistryHive.CurrentConfig;
                        break;
                    case "HKEY_CURRENT_USER":
                        registry_hive = RegistryHive.CurrentUser;
                        break;
                    case "HKEY_DYN_DATA":
                        registry_hive = RegistryHive.DynData;
                        break;
                    case "HKEY_LOCAL_MACHINE":
                        registry_hive = RegistryHive.LocalMachine;
                        break;
                    case "HKEY_PERFORMANCE_DATA":
                        registry_hive = RegistryHive.PerformanceData;
                        break;
                    case "HKEY_USERS":
                        registry_hive = RegistryHive.Users;
                        break;
                }
                for (i = 1; i < array_keypath.Length; i++)
                {
                    if (keypath == "")
                    {
                        keypath = array_keypath[i];
                    }
                    else
                    {
                        keypath = keypath + "\\" + array_keypath[i];
                    }
                }

                key_not_exist = true;
                // As in GetRegEnumSubKeys, a successful legacy open does not stop the RegOpenKeyEx
                // attempts that follow.
                if (keypath.ToLowerInvariant().Contains("\\enum\\"))
                {
                    result = RegOpenKey(registry_hive, ref keypath, ref hKeyHand);
                    if (result != 0)
                    {
                        key_not_exist = true;
                    }
                }
                if (key_not_exist)
                {
                    // 64-bit view first; the 32-bit retry happens only when this open fails.
                    result = RegOpenKeyEx(registry_hive, keypath, 0, KEY_READ6464, out hKeyHand);
                    if (result != 0 && result_regopen != 0)
                    {
                        result = RegOpenKeyEx(registry_hive, keypath, 0, KEY_READ6432, out hKeyHand);
                        if (result != 0)
                        {
                            // Neither view opened, so the method returns null.
                            return null;
                        }
                    }
                }

                if (result == 0)
                {
                    if (hKeyHand != System.IntPtr.Zero)
                    {
                        RegQueryInfoKey(hKeyHand, null, IntPtr.Zero, IntPtr.Zero, out cnt_sub, IntPtr.Zero, IntPtr.Zero, out cnt_val, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero);
                        // cnt_val counts the key's values and sizes the result; each name is read
                        // into the same reused buffer.
                        results = new string[cnt_val];
                        i = 0;
                        bufferName = new char[1024];
                        while (i < cnt_val)
                        {
                            bufferName.Initialize();
                            // Reset before every call because RegEnumValue overwrites cchValue
                            // with the length of the name it returned. Without the reset, a long
                            // name following a short one would not fit.
                            cchValue = (uint)bufferName.Length;
                            result = RegEnumValue(hKeyHand, i, bufferName, ref cchValue, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero);
                            if (result == 0)
                            {
                                // ArrayToString(char[]) stops at the first '\0', which
                                // RegEnumValue writes after the name, so leftovers from a longer
                                // earlier name are not picked up.
                                results[i++] = ArrayToString(bufferName);
                            }
                            else
                            {
                                break;
                            }
                        }
                        result_data_multistring = results;
                    }
                    return result_data_multistring;
                }
                else
                {
                    //close it
                    if (IntPtr.Zero != hKeyHand)
                        csRegistry.RegCloseKey(hKeyHand);
                    return new String[0];
                }
            }
            catch (Exception)
            {
                // Exceptions give an empty array; the not-found case above gives null.
                return new String[0];
            }
        }


        /// <summary>
        /// Public wrapper that reads one subkey name by index through RegEnumKeyA. It passes a
        /// 300-space buffer and hands back the API's status code unchanged, which is 0 on success.
        /// The name comes back through strKeyName, with everything from the first '\0' removed by
        /// StripTerminator.
        /// </summary>
        public Int64 RegEnumKey(IntPtr hKeyHand, Int32 i, ref String strKeyName)
        {
            //Create a "Blank" string that is 300 Chr long
            String strBuffer = new String(' ', 300);
            //and do the Enum
            Int64 result = OSRegEnumKey(hKeyHand, i, ref strBuffer, strBuffer.Length);
            //return the key name and result
            strKeyName = StripTerminator(strBuffer);
            return result;
        }


        /// <summary>
        /// Cuts at the first '\0' only when it sits after at least one character. With no
        /// terminator, or with one at index 0, the input string is returned unchanged.
        /// </summary>
        private string StripTerminator(string strString)
        {
            string result = string.Empty;
            int intZeroPos = 0;
            // Find the first Chr(0).
            intZeroPos = strString.IndexOf(('\0'), 0);
            if (intZeroPos > 0)
            {
                result = strString.Substring(0, intZeroPos);
            }
            else
            {
                result = strString;
            }
            return result;
        }

        public int CountRegSubKey(string sKeyPath)
        {
            // Returns the number of immediate subkeys. It returns 0 when the key opens in neither
            // view and -1 on an exception. As in the enumerators, a successful legacy open for an
            // \enum\ path is still followed by the RegOpenKeyEx attempts, and the count comes from
            // their handle.
            IntPtr hKeyHand = IntPtr.Zero;
            string sKeyName = String.Empty;
            Int32 result = -1;
            string[] array_keypath;
            string keypath;
            bool key_not_exist;
            RegistryHive registry_hive = RegistryHive.LocalMachine;
            uint cnt_sub, cnt_val;
            int i;

            try
            {
                //DIVIDE THE KEYPATH
                array_keypath = sKeyPath.Split('\\');
                keypath = "";
                // Selects the hive from the first segment, case-insensitively, defaulting to
                // LocalMachine.
                switch (array_keypath[0].ToUpperInvariant())
                {
                    case "HKEY_CLASSES_ROOT":
                        registry_hive = RegistryHive.ClassesRoot;
                        break;
                    case "HKEY_CURRENT_CONFIG":
                        registry_hive = RegistryHive.CurrentConfig;
                        break;
                    case "HKEY_CURRENT_USER":
                        registry_hive = RegistryHive.CurrentUser;
                        break;
                    case "HKEY_DYN_DATA":
                        registry_hive = RegistryHive.DynData;
                        break;
                    case "HKEY_LOCAL_MACHINE":
                        registry_hive = RegistryHive.LocalMachine;
                        break;
                    case "HKEY_PERFORMANCE_DATA":
                        registry_hive = RegistryHive.PerformanceData;
                        break;
                    case "HKEY_USERS":
                        registry_hive = RegistryHive.Users;
                        break;
                }
                for (i = 1; i < array_keypath.Length; i++)
                {
                    if (keypath == "")
                    {
                        keypath = array_keypath[i];
                    }
                    else
                    {
                        keypath = keypath + "\\" + array_keypath[i];
                    }
                }
                //Operation
                key_not_exist = true;
                if (keypath.ToLowerInvariant().Contains("\\enum\\"))
                {
                    result = csRegistry.RegOpenKey(registry_hive, ref keypath, ref hKeyHand);
                    if (result != 0)
                    {
                        key_not_exist = true;
                    }
                }

                if (key_not_exist)
                {
                    // No value probe is involved, so an open in either view is all the count
                    // needs; the 32-bit view is the fallback.
                    result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_READ6464, out hKeyHand);
                    if (result != 0)
                    {
                        result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_READ6432, out hKeyHand);
                        if (result != 0)
                        {
                            // A key that cannot be opened is reported as 0, the same number as a
                            // key with no subkeys.
                            result = 0;
                            return result;
                        }
                    }
                }

                if (result == 0)
                {
                    // cnt_sub is a uint cast to int for the return, and the RegQueryInfoKey status
                    // is not examined.
                    RegQueryInfoKey(hKeyHand, null, IntPtr.Zero, IntPtr.Zero, out cnt_sub, IntPtr.Zero, IntPtr.Zero, out cnt_val, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero);
                    result = (int)cnt_sub;
                    return result;
                }
                else
                {
                    result = -1;
                    return result;
                }
            }
            catch
            {
                result = -1;
                return result;
            }
        }

        public int CountRegName(string sKeyPath)
        {
            // Returns the number of values in a key from RegQueryInfoKey's value count. Unlike
            // CountRegSubKey, it returns -1, not 0, when the key opens in neither view. An
            // exception also returns -1.
            IntPtr hKeyHand = IntPtr.Zero;
            string sKeyName = String.Empty;
            Int32 result = -1;
            string[] array_keypath;
            string keypath;
            bool key_not_exist;
            RegistryHive registry_hive = RegistryHive.LocalMachine;
            uint cnt_sub, cnt_val;
            int i;

            try
            {
                //DIVIDE THE KEYPATH
                array_keypath = sKeyPath.Split('\\');
                keypath = "";
                // Hive chosen from the first path segment, with LocalMachine kept for anything
                // unrecognised.
                switch (array_keypath[0].ToUpperInvariant())
                {
                    case "HKEY_CLASSES_ROOT":
                        registry_hive = RegistryHive.ClassesRoot;
                        break;
                    case "HKEY_CURRENT_CONFIG":
                        registry_hive = RegistryHive.CurrentConfig;
                        break;
                    case "HKEY_CURRENT_USER":
                        registry_hive = RegistryHive.CurrentUser;
                        break;
                    case "HKEY_DYN_DATA":
                        registry_hive = RegistryHive.DynData;
                        break;
                    case "HKEY_LOCAL_MACHINE":
                        registry_hive = RegistryHive.LocalMachine;
                        break;
                    case "HKEY_PERFORMANCE_DATA":
                        registry_hive = RegistryHive.PerformanceData;
                        break;
                    case "HKEY_USERS":
                        registry_hive = RegistryHive.Users;
                        break;
                }
                for (i = 1; i < array_keypath.Length; i++)
                {
                    if (keypath == "")
                    {
                        keypath = array_keypath[i];
                    }
                    else
                    {
                        keypath = keypath + "\\" + array_keypath[i];
                    }
                }
                //Operation
                key_not_exist = true;
                if (keypath.ToLowerInvariant().Contains("\\enum\\"))
                {
                    result = csRegistry.RegOpenKey(registry_hive, ref keypath, ref hKeyHand);
                    if (result != 0)
                    {
                        key_not_exist = true;
                    }
                }

                if (key_not_exist)
                {
                    // Opens the 64-bit view first and falls back to the 32-bit view only if that
                    // open fails.
                    result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_READ6464, out hKeyHand);
                    if (result != 0)
                    {
                        result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_READ6432, out hKeyHand);
                        if (result != 0)
                        {
                            // -1 marks a key that could not be opened; CountRegSubKey returns 0 in
                            // the same situation.
                            result = -1;
                            return result;
                        }
                    }
                }

                if (result == 0)
                {
                    RegQueryInfoKey(hKeyHand, null, IntPtr.Zero, IntPtr.Zero, out cnt_sub, IntPtr.Zero, IntPtr.Zero, out cnt_val, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero);
                    // cnt_val counts every value stored under the key and is cast to int for the
                    // return.
                    result = (int)cnt_val;
                    return result;
                }
                else
                {
                    result = -1;
                    return result;
                }
            }
            catch
            {
                result = -1;
                return result;
            }
        }

        public IntPtr FindRegHandle(string sKeyPath)
        {
            // Opens the key with read access and returns the raw handle without closing it, so a
            // handle obtained here stays open after the call. An exception returns IntPtr.Zero.
            // The open order matches FindRegKey: legacy RegOpenKey for \enum\ paths, then the
            // 64-bit and 32-bit views.
            IntPtr hKeyHand = IntPtr.Zero;
            string sKeyName = String.Empty;
            Int32 result;
            string[] array_keypath;
            string keypath;
            RegistryHive registry_hive = RegistryHive.LocalMachine;
            bool key_exist = false;
            int ikp;
            IntPtr resulthandle;

            try
            {
                //DIVIDE THE KEYPATH
                array_keypath = sKeyPath.Split('\\');
                keypath = "";
                // Same hive table as the rest of the class; the first segment is compared in upper
                // case.
                switch (array_keypath[0].ToUpperInvariant())
                {
                    case "HKEY_CLASSES_ROOT":
                        registry_hive = RegistryHive.ClassesRoot;
                        break;
                    case "HKEY_CURRENT_CONFIG":
                        registry_hive = RegistryHive.CurrentConfig;
                        break;
                    case "HKEY_CURRENT_USER":
                        registry_hive = RegistryHive.CurrentUser;
                        break;
                    case "HKEY_DYN_DATA":
                        registry_hive = RegistryHive.DynData;
                        break;
                    case "HKEY_LOCAL_MACHINE":
                        registry_hive = RegistryHive.LocalMachine;
                        break;
                    case "HKEY_PERFORMANCE_DATA":
                        registry_hive = RegistryHive.PerformanceData;
                        break;
                    case "HKEY_USERS":
                        registry_hive = RegistryHive.Users;
                        break;
                }
                for (ikp = 1; ikp < array_keypath.Length; ikp++)
                {
                    if (ikp == array_keypath.Length)
                    {
                        break;
                    }
                    if (keypath == "")
                    {
                        keypath = array_keypath[ikp];
                    }
                    else
                    {
                        keypath = keypath + "\\" + array_keypath[ikp];
                    }
                }

                //before check enum
                if (sKeyPath.ToLowerInvariant().Contains("\\enum\\"))
                {
                    // Here the \enum\ test runs on the full sKeyPath. So HKEY_LOCAL_MACHINE\Enum\X
                    // qualifies, even though its subkey path Enum\X would not pass the test used
                    // by the readers above.
                    result = csRegistry.RegOpenKey(registry_hive, ref keypath, ref hKeyHand);
                    if (result == 0)
                    {
                        key_exist = true;
                    }
                }
                //second check
                if (!key_exist)
                {
                    // Reached only if the legacy attempt was skipped or failed. The 32-bit view is
                    // tried solely after the 64-bit open fails.
                    result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_READ6464, out hKeyHand);
                    if (result == 0)
                    {
                        key_exist = true;
                    }
                    else
                    {
                        result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_READ6432, out hKeyHand);
                        if (result == 0)
                        {
                            key_exist = true;
                        }
                    }
                }

                // Whatever hKeyHand holds after the attempts is returned; key_exist is not
                // consulted.
                resulthandle = hKeyHand;
                return resulthandle;
            }
            catch (Exception)
            {
                resulthandle = IntPtr.Zero;
                return resulthandle;
            }
        }

        public bool FindRegKey(string sKeyPath)
        {
            // Reports whether the key opens in any of the three ways, closing the handle
            // afterwards. An exception returns whatever key_exist held when it was thrown.
            // CreateRegKey relies on this method to decide which path levels still need creating.
            IntPtr hKeyHand = IntPtr.Zero;
            string sKeyName = String.Empty;
            Int32 result;
            string[] array_keypath;
            string keypath;
            RegistryHive registry_hive = RegistryHive.LocalMachine;
            bool key_exist = false;
            int ikp;
            bool result_key;
            try
            {
                //DIVIDE THE KEYPATH
                array_keypath = sKeyPath.Split('\\');
                keypath = "";
                // First segment decides the hive; matching is case-insensitive and defaults to
                // LocalMachine.
                switch (array_keypath[0].ToUpperInvariant())
                {
                    case "HKEY_CLASSES_ROOT":
                        registry_hive = RegistryHive.ClassesRoot;
                        break;
                    case "HKEY_CURRENT_CONFIG":
                        registry_hive = RegistryHive.CurrentConfig;
                        break;
                    case "HKEY_CURRENT_USER":
                        registry_hive = RegistryHive.CurrentUser;
                        break;
                    case "HKEY_DYN_DATA":
                        registry_hive = RegistryHive.DynData;
                        break;
                    case "HKEY_LOCAL_MACHINE":
                        registry_hive = RegistryHive.LocalMachine;
                        break;
                    case "HKEY_PERFORMANCE_DATA":
                        registry_hive = RegistryHive.PerformanceData;
                        break;
                    case "HKEY_USERS":
                        registry_hive = RegistryHive.Users;
                        break;
                }
                for (ikp = 1; ikp < array_keypath.Length; ikp++)
                {
                    if (ikp == array_keypath.Length)
                    {
                        break;
                    }
                    if (keypath == "")
                    {
                        keypath = array_keypath[ikp];
                    }
                    else
                    {
                        keypath = keypath + "\\" + array_keypath[ikp];
                    }
                }

                //before check enum
                if (sKeyPath.ToLowerInvariant().Contains("\\enum\\"))
                {
                    result = csRegistry.RegOpenKey(registry_hive, ref keypath, ref hKeyHand);
                    if (result == 0)
                    {
                        key_exist = true;
                    }
                }
                //second check
                if (!key_exist)
                {
                    // Each attempt runs only while no earlier one has succeeded, so at most one
                    // open handle exists when the close below runs.
                    result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_READ6464, out hKeyHand);
                    if (result == 0)
                    {
                        key_exist = true;
                    }
                    else
                    {
                        result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_READ6432, out hKeyHand);
                        if (result == 0)
                        {
                            key_exist = true;
                        }
                    }
                }

                // Closing here means a presence test leaves no open handle behind.
                if (IntPtr.Zero != hKeyHand)
                    csRegistry.RegCloseKey(hKeyHand);
                result_key = key_exist;
                return result_key;
            }
            catch (Exception)
            {
                result_key = key_exist;
                return result_key;
            }
        }

        public bool FindRegName(string sKeyPath, string sName)
        {
            // Reports whether a named value exists, using the null-buffer probe: a successful
            // RegQueryValueEx with no data buffer counts as found. The legacy open for \enum\
            // paths comes first, then the 64-bit view. The 32-bit view is checked only when the
            // 64-bit open fails, so a key that exists in the 64-bit view but lacks the value
            // returns false.
            IntPtr hKeyHand = IntPtr.Zero;
            string sKeyName = String.Empty;
            Int32 result;
            bool resultbool = false;
            string[] array_keypath;
            string keypath;
            int result_regopen = -1;
            uint lp_type = 0;
            RegistryHive registry_hive = RegistryHive.LocalMachine;
            // Not read as an input by the probe; the call overwrites it with the value's size in
            // bytes.
            uint length = 1024;
            int ikp;
            bool results;
            try
            {
                //DIVIDE THE KEYPATH
                array_keypath = sKeyPath.Split('\\');
                keypath = "";
                // Hive picked from the first segment as elsewhere, defaulting to LocalMachine.
                switch (array_keypath[0].ToUpperInvariant())
                {
                    case "HKEY_CLASSES_ROOT":
                        registry_hive = RegistryHive.ClassesRoot;
                        break;
                    case "HKEY_CURRENT_CONFIG":
                        registry_hive = RegistryHive.CurrentConfig;
                        break;
                    case "HKEY_CURRENT_USER":
                        registry_hive = RegistryHive.CurrentUser;
                        break;
                    case "HKEY_DYN_DATA":
                        registry_hive = RegistryHive.DynData;
                        break;
                    case "HKEY_LOCAL_MACHINE":
                        registry_hive = RegistryHive.LocalMachine;
                        break;
                    case "HKEY_PERFORMANCE_DATA":
                        registry_hive = RegistryHive.PerformanceData;
                        break;
                    case "HKEY_USERS":
                        registry_hive = RegistryHive.Users;
                        break;
                }
                for (ikp = 1; ikp < array_keypath.Length; ikp++)
                {
                    if (ikp == array_keypath.Length)
                    {
                        break;
                    }
                    if (keypath == "")
                    {
                        keypath = array_keypath[ikp];
                    }
                    else
                    {
                        keypath = keypath + "\\" + array_keypath[ikp];
                    }
                }
                //SECOND VERIFY
                if (sKeyPath.ToLowerInvariant().Contains("\\enum\\"))
                {
                    result = csRegistry.RegOpenKey(registry_hive, ref keypath, ref hKeyHand);
                    if (result == 0)
                    {
                        result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                        if (result_regopen == 0)
                        {
                            resultbool = true;
                        }
                    }
                }
                if (!resultbool)
                {
                    result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_READ6464, out hKeyHand);
                    if (result == 0)
                    {
                        result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                        if (result_regopen == 0)
                        {
                            resultbool = true;
                        }
                    }
                    // Keyed again on the 64-bit open failing. On that path result_regopen is
                    // non-zero because it holds either -1 or the legacy probe's error.
                    if (result != 0 && result_regopen != 0)
                    {
                        result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_READ6432, out hKeyHand);
                        if (result == 0)
                        {
                            result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                            if (result_regopen == 0)
                            {
                                resultbool = true;
                            }
                        }
                    }
                }

                // The same handle variable is reused across all three attempts, and this closes
                // the one it holds last.
                if (IntPtr.Zero != hKeyHand)
                    csRegistry.RegCloseKey(hKeyHand);
                results = resultbool;
                return results;
            }
            catch (Exception)
            {
                results = resultbool;
                return results;
            }
        }

        #region Create and assign value section
        public void CreateRegKey(string sKeyPath)
        {
            // Creates every missing level of sKeyPath, one level at a time. For
            // HKEY_CURRENT_USER\A\B it first checks HKEY_CURRENT_USER\A and creates A if
            // FindRegKey says it is absent, then checks and creates A\B. Failures are not
            // reported: each missing level gets up to three RegCreateKeyEx tries, and the method
            // returns normally either way.
            UIntPtr handle_key = UIntPtr.Zero;
            Int32 result;
            string[] array_keypath;
            string keypath;
            RegistryHive registry_hive = RegistryHive.LocalMachine;
            // All fields stay zero, and the same instance is passed to every create call in the
            // loop.
            SECURITY_ATTRIBUTES securityAttributes = new SECURITY_ATTRIBUTES();

            try
            {
                //DIVIDE THE KEYPATH
                array_keypath = sKeyPath.Split('\\');
                keypath = "";
                // The hive table also serves RegCreateKeyEx here, so an unrecognised first segment
                // creates keys under LocalMachine.
                switch (array_keypath[0].ToUpperInvariant())
                {
                    case "HKEY_CLASSES_ROOT":
                        registry_hive = RegistryHive.ClassesRoot;
                        break;
                    case "HKEY_CURRENT_CONFIG":
                        registry_hive = RegistryHive.CurrentConfig;
                        break;
                    case "HKEY_CURRENT_USER":
                        registry_hive = RegistryHive.CurrentUser;
                        break;
                    case "HKEY_DYN_DATA":
                        registry_hive = RegistryHive.DynData;
                        break;
                    case "HKEY_LOCAL_MACHINE":
                        registry_hive = RegistryHive.LocalMachine;
                        break;
                    case "HKEY_PERFORMANCE_DATA":
                        registry_hive = RegistryHive.PerformanceData;
                        break;
                    case "HKEY_USERS":
                        registry_hive = RegistryHive.Users;
                        break;
                }
                RegResult result_key;
                for (int ikp = 1; ikp < array_keypath.Length; ikp++)
                {
                    if (keypath == "")
                    {
                        keypath = array_keypath[ikp];
                    }
                    else
                    {
                        keypath = keypath + "\\" + array_keypath[ikp];
                    }

                    // The prefix is rebuilt from the caller's own first segment, so FindRegKey
                    // maps it to the same hive that registry_hive holds here.
                    if (!FindRegKey(array_keypath[0] + "\\" + keypath))
                    {

                        // Tries first without a view bit, then with WOW64_64Key, then with
                        // WOW64_32Key, each only if the previous call returned non-zero. An
                        // existing key also succeeds here, and result_key records which case
                        // occurred.
                        result = RegCreateKeyEx(registry_hive, keypath, 0, "", RegOption.NonVolatile, RegSAM.AllAccess, securityAttributes, out handle_key, out result_key);
                        if (result != 0)
                        {
                            result = RegCreateKeyEx(registry_hive, keypath, 0, "", RegOption.NonVolatile, RegSAM.WOW64_64Key | RegSAM.AllAccess, securityAttributes, out handle_key, out result_key);
                            if (result != 0)
                            {
                                result = RegCreateKeyEx(registry_hive, keypath, 0, "", RegOption.NonVolatile, RegSAM.WOW64_32Key | RegSAM.AllAccess, securityAttributes, out handle_key, out result_key);
                            }

                        }
                    }
                }
                return;
            }
            catch (Exception)
            {
                return;
            }
        }

        public void CreateRegName(string sKeyPath, string sType, string sName, object sValue)
        {
            // Writes a value of the type named by sType after creating the key path. sType is
            // matched exactly, so "reg_sz" falls to the default branch and stores
            // sValue.ToString() as REG_SZ. The runtime type of sValue must match: "REG_DWORD"
            // needs a boxed int, "REG_QWORD" a long, "REG_BINARY" a byte[] and "REG_MULTI_SZ" a
            // string[]. Otherwise array_value stays null, reading its Length throws, and the catch
            // returns with nothing written.
            IntPtr hKeyHand = IntPtr.Zero;
            Int32 result;
            string[] array_keypath;
            string keypath;
            int result_regopen = -1;
            uint lp_type = 0;
            bool key_not_exist;
            RegistryHive registry_hive = RegistryHive.LocalMachine;
            uint length = 1024;

            // CreateRegKey runs before any open so the RegOpenKeyEx calls below can find the key.
            // Its failures are silent and show up here only as failed opens.
            try
            {
                // for assure to be done 
                CreateRegKey(sKeyPath);

                //DIVIDE THE KEYPATH
                array_keypath = sKeyPath.Split('\\');
                keypath = "";

                // Hive lookup as in the other methods, after CreateRegKey has already worked from
                // the same path.
                switch (array_keypath[0].ToUpperInvariant())
                {
                    case "HKEY_CLASSES_ROOT":
                        registry_hive = RegistryHive.ClassesRoot;
                        break;
                    case "HKEY_CURRENT_CONFIG":
                        registry_hive = RegistryHive.CurrentConfig;
                        break;
                    case "HKEY_CURRENT_USER":
                        registry_hive = RegistryHive.CurrentUser;
                        break;
                    case "HKEY_DYN_DATA":
                        registry_hive = RegistryHive.DynData;
                        break;
                    case "HKEY_LOCAL_MACHINE":
                        registry_hive = RegistryHive.LocalMachine;
                        break;
                    case "HKEY_PERFORMANCE_DATA":
                        registry_hive = RegistryHive.PerformanceData;
                        break;
                    case "HKEY_USERS":
                        registry_hive = RegistryHive.Users;
                        break;
                }
                for (int ikp = 1; ikp < array_keypath.Length; ikp++)
                {
                    if (ikp == array_keypath.Length)
                    {
                        break;
                    }
                    if (keypath == "")
                    {
                        keypath = array_keypath[ikp];
                    }
                    else
                    {
                        keypath = keypath + "\\" + array_keypath[ikp];
                    }
                }
                //Operation
                key_not_exist = true;
                // Legacy open for \enum\ paths. If it finds the value, the RegOpenKeyEx attempts
                // are skipped and the value is overwritten through the legacy handle.
                if (keypath.ToLowerInvariant().Contains("\\enum\\"))
                {
                    result = csRegistry.RegOpenKey(registry_hive, ref keypath, ref hKeyHand);
                    if (result == 0)
                    {
                        result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                        if (result_regopen == 0)
                        {
                            key_not_exist = false;
                        }
                        else
                        {
                            key_not_exist = true;
                        }
                    }
                    else
                    {
                        key_not_exist = true;
                    }
                }

                // Opens with full access so RegSetValueEx can write. When the 64-bit open works,
                // its handle is used whether or not the value already exists, which is how a new
                // value gets created in that view.
                if (key_not_exist)
                {
                    result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_ALL6464, out hKeyHand);
                    if (result == 0)
                    {
                        result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                    }
                    // The 32-bit view is tried only after the 64-bit open fails.
                    if (result != 0 && result_regopen != 0)
                    {
                        result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_ALL6432, out hKeyHand);
                        if (result == 0)
                        {
                            result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                            // a value that does not exist yet is created below
                            if (result_regopen != 0 && result_regopen != ERROR_FILE_NOT_FOUND)
                            {
                                return;
                            }
                        }
                        else
                        {
                            // The key opens in neither view even after CreateRegKey ran, so
                            // nothing is written.
                            return;
                        }
                    }
                }

                uint lp_type_to_set = 0;
                byte[] array_value = null;
                // sType selects the stored type code and the encoding. lp_type_to_set and
                // array_value stay 0 and null if the chosen case's type test fails.
                switch (sType)
                {
                    case "REG_SZ":
                        if (sValue is String)
                        {
                            lp_type_to_set = REG_SZ;
                            // Encodes as UTF-16LE without a terminator, so "OK" becomes 4F 00 4B
                            // 00, four bytes.
                            array_value = StringToArray((String)sValue);
                        }
                        break;
                    case "REG_DWORD":
                        if (sValue is Int32)
                        {
                            int int32_value = (Int32)sValue;
                            lp_type_to_set = REG_DWORD;
                            array_value = new byte[4];
                            // Little-endian packing by shifting: 0x12345678 is stored as 78 56 34
                            // 12.
                            array_value[0] = (byte)(int32_value);
                            array_value[1] = (byte)(int32_value >> 8);
                            array_value[2] = (byte)(int32_value >> 16);
                            array_value[3] = (byte)(int32_value >> 24);
                        }
                        break;
                    case "REG_QWORD":
                        if (sValue is Int64)
                        {
                            Int64 int64_value = (Int64)sValue;
                            lp_type_to_set = REG_QWORD;
                            array_value = new byte[8];
                            // Same pattern over eight bytes; 1L is stored as 01 followed by seven
                            // zero bytes.
                            array_value[0] = (byte)(int64_value);
                            array_value[1] = (byte)(int64_value >> 8);
                            array_value[2] = (byte)(int64_value >> 16);
                            array_value[3] = (byte)(int64_value >> 24);
                            array_value[4] = (byte)(int64_value >> 32);
                            array_value[5] = (byte)(int64_value >> 40);
                            array_value[6] = (byte)(int64_value >> 48);
                            array_value[7] = (byte)(int64_value >> 56);
                        }
                        break;
                    case "REG_BINARY":
                        if (sValue is byte[])
                        {
                            lp_type_to_set = REG_BINARY;
                            // The caller's array is passed to RegSetValueEx unchanged, and its
                            // full length is written.
                            array_value = (byte[])sValue;
                        }
                        break;
                    case "REG_MULTI_SZ":
                        if (sValue is string[])
                        {
                            lp_type_to_set = REG_MULTI_SZ;
                            // Packs each string with its terminator plus one extra terminator at
                            // the end; StringArrayToArray shows the byte count.
                            array_value = StringArrayToArray((string[])sValue);
                        }
                        break;
                    default:
                        lp_type_to_set = REG_SZ;
                        // Any other sType, including a misspelled or lower-case one, stores the
                        // text form of sValue. A null sValue throws here, and the catch skips the
                        // write.
                        array_value = StringToArray(sValue.ToString());
                        break;
                }
                // The RegSetValueEx status is not checked, so a refused write still ends the
                // method normally.
                csRegistry.RegSetValueEx(hKeyHand, sName, 0, lp_type_to_set, array_value, ((uint)array_value.Length));
            }
            catch (Exception)
            {
                return;
            }
        }

        public void SaveRegStringValue(string sKeyPath, string sName, string sValue)
        {
            // Overwrites an existing REG_SZ value with sValue. When the value cannot be found, it
            // creates the key path and a new REG_SZ value through CreateRegKey and CreateRegName.
            // An existing value of any other type, REG_EXPAND_SZ included, is left unchanged, and
            // nothing is reported.
            IntPtr hKeyHand = IntPtr.Zero;
            string sKeyPath1;
            Int32 result;
            string[] array_keypath;
            string keypath;
            int result_regopen = -1;
            uint lp_type = 0;
            bool key_not_exist;
            RegistryHive registry_hive = RegistryHive.LocalMachine;
            byte[] key_data = null;
            uint length = 1024;

            try
            {
                sKeyPath1 = sKeyPath;
                //DIVIDE THE KEYPATH
                array_keypath = sKeyPath1.Split('\\');
                keypath = "";
                // Hive chosen from the first segment, case-insensitively, with LocalMachine as the
                // fallback.
                switch (array_keypath[0].ToUpperInvariant())
                {
                    case "HKEY_CLASSES_ROOT":
                        registry_hive = RegistryHive.ClassesRoot;
                        break;
                    case "HKEY_CURRENT_CONFIG":
                        registry_hive = RegistryHive.CurrentConfig;
                        break;
                    case "HKEY_CURRENT_USER":
                        registry_hive = RegistryHive.CurrentUser;
                        break;
                    case "HKEY_DYN_DATA":
                        registry_hive = RegistryHive.DynData;
                        break;
                    case "HKEY_LOCAL_MACHINE":
                        registry_hive = RegistryHive.LocalMachine;
                        break;
                    case "HKEY_PERFORMANCE_DATA":
                        registry_hive = RegistryHive.PerformanceData;
                        break;
                    case "HKEY_USERS":
                        registry_hive = RegistryHive.Users;
                        break;
                }
                for (int ikp = 1; ikp < array_keypath.Length; ikp++)
                {
                    if (ikp == array_keypath.Length)
                    {
                        break;
                    }
                    if (keypath == "")
                    {
                        keypath = array_keypath[ikp];
                    }
                    else
                    {
                        keypath = keypath + "\\" + array_keypath[ikp];
                    }
                }
                //Operation
                key_not_exist = true;
                if (keypath.ToLowerInvariant().Contains("\\enum\\"))
                {
                    result = csRegistry.RegOpenKey(registry_hive, ref keypath, ref hKeyHand);
                    if (result == 0)
                    {
                        result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                        if (result_regopen == 0)
                        {
                            key_not_exist = false;
                        }
                        else
                        {
                            key_not_exist = true;
                        }
                    }
                    else
                    {
                        key_not_exist = true;
                    }
                }

                // The 64-bit view is tried first with full access, then the 32-bit view. Unlike
                // CreateRegName there is no early return here: every failure leaves result_regopen
                // non-zero and leads to the create branch below.
                if (key_not_exist)
                {
                    result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_ALL6464, out hKeyHand);
                    if (result == 0)
                    {
                        result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                    }
                    if (result != 0 && result_regopen != 0)
                    {
                        result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_ALL6432, out hKeyHand);
                        if (result == 0)
                        {
                            result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                            if (result_regopen != 0)
                            {
                                key_not_exist = true;
                            }
                        }
                        else
                        {
                            key_not_exist = true;
                        }
                    }
                }

                // result_regopen == 0 means the probe found the value on the current handle, and
                // lp_type holds its stored type. Otherwise the else branch builds the path and a
                // new REG_SZ value, and CreateRegName opens its own handle for that.
                if (result_regopen == 0)
                {
                    switch (lp_type)
                    {
                        case REG_SZ:
                            // Rewrites the value in place, keeping the probe's lp_type, REG_SZ;
                            // the new byte length need not match the old one.
                            key_data = StringToArray(sValue);
                            csRegistry.RegSetValueEx(hKeyHand, sName, 0, lp_type, key_data, ((uint)key_data.Length));
                            break;
                        // An existing expandable string is left as it is; no conversion to REG_SZ
                        // is attempted.
                        case REG_EXPAND_SZ:
                            break;
                        case REG_BINARY:
                        case REG_DWORD:
                        case REG_QWORD:
                        case REG_MULTI_SZ:
                            break;
                        default:
                            break;
                    }
                }
                else
                {
                    // for assure to be done 
                    CreateRegKey(sKeyPath1);

                    // now assure key val
                    CreateRegName(sKeyPath1, "REG_SZ", sName, sValue);

                }

                //close it
                if (IntPtr.Zero != hKeyHand)
                    csRegistry.RegCloseKey(hKeyHand);
                return;
            }
            catch (Exception)
            {
                return;
            }
        }

        public void SaveRegDwordValue(string sKeyPath, string sName, int iValue)
        {
            // Overwrites an existing REG_DWORD with iValue, or an existing REG_QWORD with iValue
            // widened to 64 bits. When the key opens but the value is not found, it creates the
            // path and a new REG_DWORD. If the key opens in neither view, or the 32-bit probe
            // fails with anything but ERROR_FILE_NOT_FOUND, it returns without writing. Existing
            // values of other types are left as they are.
            IntPtr hKeyHand = IntPtr.Zero;
            string sKeyPath1;
            Int32 result;
            string[] array_keypath;
            string keypath;
            int result_regopen = -1;
            uint lp_type = 0;
            bool key_not_exist;
            RegistryHive registry_hive = RegistryHive.LocalMachine;
            byte[] key_data = null;
            uint length = 1024;
            Int64 int64_value;

            try
            {
                sKeyPath1 = sKeyPath;
                //DIVIDE THE KEYPATH
                array_keypath = sKeyPath1.Split('\\');
                keypath = "";
                // Same hive selection as the other methods; the first segment is matched without
                // regard to case.
                switch (array_keypath[0].ToUpperInvariant())
                {
                    case "HKEY_CLASSES_ROOT":
                        registry_hive = RegistryHive.ClassesRoot;
                        break;
                    case "HKEY_CURRENT_CONFIG":
                        registry_hive = RegistryHive.CurrentConfig;
                        break;
                    case "HKEY_CURRENT_USER":
                        registry_hive = RegistryHive.CurrentUser;
                        break;
                    case "HKEY_DYN_DATA":
                        registry_hive = RegistryHive.DynData;
                        break;
                    case "HKEY_LOCAL_MACHINE":
                        registry_hive = RegistryHive.LocalMachine;
                        break;
                    case "HKEY_PERFORMANCE_DATA":
                        registry_hive = RegistryHive.PerformanceData;
                        break;
                    case "HKEY_USERS":
                        registry_hive = RegistryHive.Users;
                        break;
                }
                for (int ikp = 1; ikp < array_keypath.Length; ikp++)
                {
                    if (ikp == array_keypath.Length)
                    {
                        break;
                    }
                    if (keypath == "")
                    {
                        keypath = array_keypath[ikp];
                    }
                    else
                    {
                        keypath = keypath + "\\" + array_keypath[ikp];
                    }
                }
                //Operation
                key_not_exist = true;
                if (keypath.ToLowerInvariant().Contains("\\enum\\"))
                {
                    result = csRegistry.RegOpenKey(registry_hive, ref keypath, ref hKeyHand);
                    if (result == 0)
                    {
                        result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                        if (result_regopen == 0)
                        {
                            key_not_exist = false;
                        }
                        else
                        {
                            key_not_exist = true;
                        }
                    }
                    else
                    {
                        key_not_exist = true;
                    }
                }

                if (key_not_exist)
                {
                    // Full-access open in the 64-bit view. If the key is present but the value is
                    // missing, control carries on to the create branch below with result_regopen
                    // non-zero.
                    result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_ALL6464, out hKeyHand);
                    if (result == 0)
                    {
                        result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                    }
                    if (result != 0 && result_regopen != 0)
                    {
                        // 32-bit fallback with full access. Here, unlike SaveRegStringValue, a
                        // failed open returns without trying to create anything.
                        result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_ALL6432, out hKeyHand);
                        if (result == 0)
                        {
                            result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                            // a value that does not exist yet is created below
                            if (result_regopen != 0 && result_regopen != ERROR_FILE_NOT_FOUND)
                            {
                                return;
                            }
                        }
                        else
                        {
                            // The key is absent from both views, so the method ends with no create
                            // attempt.
                            return;
                        }
                    }
                }

                // lp_type from the probe decides how many bytes are written, and the new bytes
                // replace the old value under the same type code. A non-zero result_regopen
                // instead sends control to CreateRegKey and CreateRegName with "REG_DWORD" and the
                // boxed int, which passes CreateRegName's Int32 test.
                if (result_regopen == 0)
                {
                    switch (lp_type)
                    {
                        case REG_DWORD:
                            key_data = new byte[4];
                            // iValue 300, which is 0x12C, is stored as 2C 01 00 00.
                            key_data[0] = (byte)(iValue);
                            key_data[1] = (byte)(iValue >> 8);
                            key_data[2] = (byte)(iValue >> 16);
                            key_data[3] = (byte)(iValue >> 24);
                            csRegistry.RegSetValueEx(hKeyHand, sName, 0, lp_type, key_data, 4);
                            break;
                        case REG_QWORD:
                            // Widening sign-extends, so iValue -1 becomes eight FF bytes, and -2
                            // becomes FE followed by seven FF bytes.
                            int64_value = iValue;
                            key_data = new byte[8];
                            key_data[0] = (byte)(int64_value);
                            key_data[1] = (byte)(int64_value >> 8);
                            key_data[2] = (byte)(int64_value >> 16);
                            key_data[3] = (byte)(int64_value >> 24);
                            key_data[4] = (byte)(int64_value >> 32);
                            key_data[5] = (byte)(int64_value >> 40);
                            key_data[6] = (byte)(int64_value >> 48);
                            key_data[7] = (byte)(int64_value >> 56);
                            csRegistry.RegSetValueEx(hKeyHand, sName, 0, lp_type, key_data, 8);
                            break;
                    }
                }
                else
                {
                    // for assure to be done 
                    CreateRegKey(sKeyPath);

                    // now assure key val
                    CreateRegName(sKeyPath, "REG_DWORD", sName, iValue);

                }

                //close it
                if (IntPtr.Zero != hKeyHand)
                    csRegistry.RegCloseKey(hKeyHand);
                return;
            }
            catch (Exception)
            {
                return;
            }
        }

        #endregion

        public void DeleteRegKey(string sKeyPath)
        {
            // Deletes the key named by the path if it can be opened in any of the three ways. Here
            // key_not_exist starts false and turns true once an open succeeds; only then is
            // RegDeleteKey called with the hive and the rejoined subkey path. The delete's status
            // is ignored, and the method never reports whether anything was removed.
            IntPtr hKeyHand = IntPtr.Zero;
            string sKeyName = String.Empty;
            Int32 result;
            string[] array_keypath;
            string keypath;
            bool key_not_exist;
            RegistryHive registry_hive = RegistryHive.LocalMachine;

            try
            {
                //DIVIDE THE KEYPATH
                array_keypath = sKeyPath.Split('\\');
                keypath = "";
                // Hive from the first segment, as in the other methods; the subkey path that
                // follows is what gets deleted.
                switch (array_keypath[0].ToUpperInvariant())
                {
                    case "HKEY_CLASSES_ROOT":
                        registry_hive = RegistryHive.ClassesRoot;
                        break;
                    case "HKEY_CURRENT_CONFIG":
                        registry_hive = RegistryHive.CurrentConfig;
                        break;
                    case "HKEY_CURRENT_USER":
                        registry_hive = RegistryHive.CurrentUser;
                        break;
                    case "HKEY_DYN_DATA":
                        registry_hive = RegistryHive.DynData;
                        break;
                    case "HKEY_LOCAL_MACHINE":
                        registry_hive = RegistryHive.LocalMachine;
                        break;
                    case "HKEY_PERFORMANCE_DATA":
                        registry_hive = RegistryHive.PerformanceData;
                        break;
                    case "HKEY_USERS":
                        registry_hive = RegistryHive.Users;
                        break;
                }
                for (int ikp = 1; ikp < array_keypath.Length; ikp++)
                {
                    if (ikp == array_keypath.Length)
                    {
                        break;
                    }
                    if (keypath == "")
                    {
                        keypath = array_keypath[ikp];
                    }
                    else
                    {
                        keypath = keypath + "\\" + array_keypath[ikp];
                    }
                }

                //Operation
                key_not_exist = false;
                // For \enum\ paths a successful legacy open counts as proof that the key exists,
                // and the full-access attempts are skipped.
                if (keypath.ToLowerInvariant().Contains("\\enum\\"))
                {
                    result = csRegistry.RegOpenKey(registry_hive, ref keypath, ref hKeyHand);
                    if (result == 0)
                    {
                        key_not_exist = true;
                    }
                }

                if (!key_not_exist)
                {
                    // The full-access opens serve only as an existence test before the delete. The
                    // 32-bit attempt follows only when the 64-bit open fails.
                    result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_ALL6464, out hKeyHand);
                    if (result == 0)
                    {
                        key_not_exist = true;
                    }
                    else
                    {
                        result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_ALL6432, out hKeyHand);
                        if (result == 0)
                        {
                            key_not_exist = true;
                        }
                    }
                }

                //for delete original    
                if (key_not_exist)
                {
                    // RegDeleteKey takes the hive and path rather than the open handle, and that
                    // handle is closed only after the delete.
                    RegDeleteKey(registry_hive, keypath);
                }

                if (IntPtr.Zero != hKeyHand)
                    csRegistry.RegCloseKey(hKeyHand);
                return;
            }
            catch (Exception)
            {
                return;
            }
        }

        public void DeleteRegName(string sKeyPath, string sName)
        {
            // Removes the named value from the key. With the legacy or 32-bit handle, the probe
            // must find the value first. With the 64-bit handle, RegDeleteValue runs even when the
            // probe failed. If the key opens in neither view, or opens only in the 32-bit view
            // without the value, the method returns without deleting.
            IntPtr hKeyHand = IntPtr.Zero;
            string sKeyName = String.Empty;
            Int32 result;
            string[] array_keypath;
            string keypath;
            int result_regopen = -1;
            uint lp_type = 0;
            bool key_not_exist;
            RegistryHive registry_hive = RegistryHive.LocalMachine;
            uint length = 1024;

            try
            {
                //DIVIDE THE KEYPATH
                array_keypath = sKeyPath.Split('\\');
                keypath = "";
                // Maps the first segment to a hive exactly as the other methods do.
                switch (array_keypath[0].ToUpperInvariant())
                {
                    case "HKEY_CLASSES_ROOT":
                        registry_hive = RegistryHive.ClassesRoot;
                        break;
                    case "HKEY_CURRENT_CONFIG":
                        registry_hive = RegistryHive.CurrentConfig;
                        break;
                    case "HKEY_CURRENT_USER":
                        registry_hive = RegistryHive.CurrentUser;
                        break;
                    case "HKEY_DYN_DATA":
                        registry_hive = RegistryHive.DynData;
                        break;
                    case "HKEY_LOCAL_MACHINE":
                        registry_hive = RegistryHive.LocalMachine;
                        break;
                    case "HKEY_PERFORMANCE_DATA":
                        registry_hive = RegistryHive.PerformanceData;
                        break;
                    case "HKEY_USERS":
                        registry_hive = RegistryHive.Users;
                        break;
                }
                for (int ikp = 1; ikp < array_keypath.Length; ikp++)
                {
                    if (ikp == array_keypath.Length)
                    {
                        break;
                    }
                    if (keypath == "")
                    {
                        keypath = array_keypath[ikp];
                    }
                    else
                    {
                        keypath = keypath + "\\" + array_keypath[ikp];
                    }
                }
                //Operation
                key_not_exist = true;
                // A failed legacy attempt here leaves key_not_exist at its initial true without an
                // explicit else, with the same effect as in the readers.
                if (keypath.ToLowerInvariant().Contains("\\enum\\"))
                {
                    result = csRegistry.RegOpenKey(registry_hive, ref keypath, ref hKeyHand);
                    if (result == 0)
                    {
                        result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                        if (result_regopen == 0)
                        {
                            key_not_exist = false;
                        }
                    }
                }

                if (key_not_exist)
                {
                    result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_ALL6464, out hKeyHand);
                    if (result == 0)
                    {
                        result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                    }
                    if (result != 0 && result_regopen != 0)
                    {
                        // 32-bit view with full access, reached only when the 64-bit open failed;
                        // a failed open or a missing value ends the method.
                        result = csRegistry.RegOpenKeyEx(registry_hive, keypath, 0, KEY_ALL6432, out hKeyHand);
                        if (result == 0)
                        {
                            result_regopen = csRegistry.RegQueryValueEx(hKeyHand, sName, IntPtr.Zero, out lp_type, IntPtr.Zero, ref length);
                            if (result_regopen != 0)
                            {
                                return;
                            }
                        }
                        else
                        {
                            return;
                        }
                    }
                }

                // The status is not examined, so a value that does not exist simply leaves the key
                // unchanged.
                RegDeleteValue(hKeyHand, sName);

                if (IntPtr.Zero != hKeyHand)
                    csRegistry.RegCloseKey(hKeyHand);
                return;
            }
            catch (Exception)
            {
                return;
            }
        }

        /**********************************************************************/
        private static String ArrayToString(char[] array)
        {
            // Returns the text up to the first '\0' or the end of the array. {'a','b','\0','x'}
            // gives "ab", and an array starting with '\0' gives an empty string.
            int i = 0;
            while (i < array.Length && array[i] != 0)
                i++;
            return new String(array, 0, i);
        }

        private static String ArrayToString(byte[] array, ref int index)
        {
            // Decodes one UTF-16LE string starting at index. A first pass counts bytes up to a
            // two-zero-byte pair to size the StringBuilder; a second pass appends each low | high
            // << 8 pair as a char. Without a terminator the string runs to the last full pair, and
            // a trailing odd byte is dropped. For bytes 41 00 00 00 at index 0 the result is "A".
            int i = 0;
            while (index + i + 1 < array.Length && (array[index + i] != 0 || array[index + i + 1] != 0))
                i += 2;
            // i /= 2 turns the byte count into a character count for the capacity; i is then reset
            // for the second pass.
            StringBuilder s = new StringBuilder(i /= 2);
            i = 0;
            while (index + i + 1 < array.Length && (array[index + i] != 0 || array[index + i + 1] != 0))
            {
                s.Append((char)(array[index + i] | (array[index + i + 1] << 8)));
                i += 2;
            }
            // Also skips the 2-byte terminator, so repeated calls walk a multi-string. In the
            // example above index ends at 4. Near the end index may pass array.Length, and the
            // next call then returns an empty string.
            index += i + 2;
            return s.ToString();
        }

        /// <summary>
        /// Reads only the first string in the buffer and ignores any that follow.
        /// </summary>
        private static String ArrayToString(byte[] array)
        {
            int index = 0;
            return ArrayToString(array, ref index);
        }

        private static String[] ArrayToStringArray(byte[] array)
        {

            // Collects strings until the first empty one, which is how the double terminator of a
            // REG_MULTI_SZ ends the list. For example, 61 00 00 00 62 00 00 00 00 00 gives
            // {"a","b"}. An empty string inside the list ends it early as well.
            ArrayList list = new ArrayList();
            String value;
            int index = 0;

            for (; ; )
            {
                // index is advanced by each call, so the loop walks the buffer string by string.
                value = ArrayToString(array, ref index);
                if (value.Length == 0)
                    break;
                list.Add(value);
            }

            // ToArray with typeof(String) produces a typed String[], so the cast succeeds.
            return (String[])list.ToArray(typeof(String));
        }

        /************************************************************************/
        private static byte[] StringToArray(String value)
        {
            // Two bytes per UTF-16 code unit, low byte first, with no terminator. "Hi" becomes 48
            // 00 69 00, four bytes.
            byte[] array = new byte[value.Length * 2];
            for (int i = 0; i < value.Length; i++)
            {
                array[i * 2] = (byte)(value[i]);
                array[i * 2 + 1] = (byte)(value[i] >> 8);
            }

            return array;
        }

        private static byte[] StringArrayToArray(String[] value)
        {

            // The first pass sizes the buffer. Each string takes 2 bytes per char plus a 2-byte
            // terminator, a null entry takes just the 2-byte terminator, and one more 2-byte
            // terminator closes the list. {"A","BC"} needs 4 + 6 + 2 = 12 bytes, and an empty
            // input array needs 2.
            int length = 0;
            for (int i = 0; i < value.Length; i++)
            {
                string value_item = value[i];
                if (value_item != null)
                    length += value_item.Length * 2 + 2;
                else
                    length += 2;
            }

            // magic number = 2
            length += 2;

            // new byte[] is zero-filled, so the second pass writes only the characters and skips
            // two bytes for each terminator. {"A","BC"} becomes 41 00 00 00 42 00 43 00 00 00 00
            // 00.
            byte[] array = new byte[length];
            length = 0;
            for (int i = 0; i < value.Length; i++)
            {
                string value_item = value[i];
                if (value_item != null)
                {
                    for (int j = 0; j < value_item.Length; j++)
                    {
                        array[length++] = (byte)(value_item[j]);
                        array[length++] = (byte)(value_item[j] >> 8);
                    }
                    length += 2;
                }
                else
                {
                    // A null entry leaves an empty slot, which ArrayToStringArray reads back as
                    // the end of the list.
                    length += 2;
                }
            }

            return array;
        }
        #endregion
    }
}
