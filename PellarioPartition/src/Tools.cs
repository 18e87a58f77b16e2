using System;

namespace PellarioPartition
{
    public partial class Tools
    {
        public unsafe void* DiskHandle;      // Physical Disk that is Open or Pinned in memory.
        public Int32 PartitionCount;         // Count of partitions on Open disk.
        public Int32 BytesPerSector;         // BytesPerSector is Sector Size (512, 1024, 2048, or 4096).
        public Int32 SectorsPerTrack;        // SectorsPerTrack is Sectors Per Track (63 or 255). 
        public Int32 TracksPerCylinder;      // TracksPerCylinder is Tracks Per Cylinder, usually 255.
        public static Int32 FORMAT_AS_PHTSYS = 0;    // Format parameter - PHTSYS for older systems.
        public static Int32 FORMAT_AS_PHTDTA = 1;    // Format parameter - PHTDTA for newer systems.
        public void MessageLastError()
        {
            return;
        }
        /// <summary>
        /// Does nothing when DiskHandle is null.
        /// </summary>
        public unsafe Int32 CloseDisk()
        {
            //////////////////////////////////////////////////////////
            //
            //  Close the Disk, if it is open.
            //
            //  Global Variables Used: DiskHandle
            //
            //////////////////////////////////////////////////////////
            if (DiskHandle != null)
            {
                // The handle is set back to null, so a second call closes nothing; the result of
                // the close call is not checked.
                NativeMethods.CloseHandle(DiskHandle);
                DiskHandle = null;
            }
            // Always returns 1, whether or not a handle was open.
            return (1);
        }
        public Int32 DiskHasPartitions()
        {
            //////////////////////////////////////////////////////////
            //
            //  Check if the disk has any partitions defined.
            //
            //  Global Variables Used: PartitionCount
            //
            ////////////////////////////////////////////////////////
            return ((PartitionCount > 0) ? 1 : 0);
        }
        public Int32 formatDisk(sbyte DiskLetter, Int32 AsPHTSYSorPHTDTA)
        {
            ///////////////////////////
            //
            //  Format the volume on the given drive letter.
            //  Default - PHTSYS filesystem parameter,
            //  unless the parameter chosen is 1, to create a PHTDTA.  
            //
            ///////////////////////////
            return (format_volume(DiskLetter, AsPHTSYSorPHTDTA));
        }
	}
}
