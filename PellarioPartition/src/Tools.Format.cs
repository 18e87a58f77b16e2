using System;
using System.Diagnostics;

namespace PellarioPartition
{
    public partial class Tools
    {
        /// <summary>
        /// Quick-formats the volume on DiskLetter as FAT32 with Windows' format command, labelled
        /// PHTDTA for FORMAT_AS_PHTDTA and PHTSYS otherwise. Returns 1 when the command succeeds,
        /// else 0.
        /// </summary>
        Int32 format_volume(sbyte DiskLetter, Int32 AsPHTSYSorPHTDTA)
        {
            string label = (AsPHTSYSorPHTDTA == FORMAT_AS_PHTDTA) ? "PHTDTA" : "PHTSYS";
            var start = new ProcessStartInfo("format.com", (char)DiskLetter + ": /FS:FAT32 /V:" + label + " /Q /Y") { UseShellExecute = false };
            using (Process format = Process.Start(start))
            {
                format.WaitForExit();
                return (format.ExitCode == 0) ? 1 : 0;
            }
        }
    }
}
