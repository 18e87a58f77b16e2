using System.Runtime.InteropServices;

namespace PellarioPartition
{
    /// <summary>
    /// Windows API imports.
    /// </summary>
    public static class NativeMethods
    {
        /// <summary>
        /// Nonzero on success.
        /// </summary>
        [DllImport("kernel32.dll")]
        public static extern unsafe int CloseHandle(void* hObject);
    }
}
