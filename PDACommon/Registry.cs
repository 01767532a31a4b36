/*
 * Holds shared RegistryKey instances for four Win32 root hives, built from their predefined handle
 * values.
 */
namespace PDACommon
{
    internal sealed class Registry
    {
        /// <summary>
        /// 0x80000002 is the predefined Win32 handle value for HKEY_LOCAL_MACHINE, and each line
        /// pairs such a handle with its hive path.
        /// </summary>
        public static readonly RegistryKey LocalMachine    = new RegistryKey(0x80000002, @"\HKEY_LOCAL_MACHINE", true, true);
        public static readonly RegistryKey CurrentUser     = new RegistryKey(0x80000001, @"\HKEY_CURRENT_USER", true, true);
        public static readonly RegistryKey ClassesRoot     = new RegistryKey(0x80000000, @"\HKEY_CLASSES_ROOT", true, true);
        public static readonly RegistryKey Users           = new RegistryKey(0x80000003, @"\HKEY_USERS", true, true);        
    }
}
