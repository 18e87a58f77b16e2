/*
 * Checks Tools against real files. One test formats a 40 MiB image for drive E and reads its label
 * back with the fatlabel tool. Others close the raw handle of an open file and check the partition
 * count.
 */
using System;
using System.Diagnostics;
using System.IO;
using PellarioPartition;
using Xunit;

namespace CsTests
{
    public class ToolsTests
    {
        static string Label(string image)
        {
            using (Process fatlabel = Process.Start(new ProcessStartInfo("fatlabel", image) { UseShellExecute = false, RedirectStandardOutput = true }))
                return fatlabel.StandardOutput.ReadToEnd().Trim();
        }

        [Fact]
        public void FormatDiskLabelsTheDrivesImage()
        {
            // A fresh directory per run, exported as DRIVE_IMAGES, holds E.img but no F.img, which
            // the last assertion relies on.
            string images = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(images);
            Environment.SetEnvironmentVariable("DRIVE_IMAGES", images);
            string image = Path.Combine(images, "E.img");
            using (FileStream drive = File.Create(image))
                drive.SetLength(40 << 20);

            // Formatting the same image twice with different labels shows that the label is
            // rewritten each time.
            Assert.Equal(1, new Tools().formatDisk((sbyte)'E', Tools.FORMAT_AS_PHTDTA));
            Assert.Equal("PHTDTA", Label(image));
            Assert.Equal(1, new Tools().formatDisk((sbyte)'E', Tools.FORMAT_AS_PHTSYS));
            Assert.Equal("PHTSYS", Label(image));
            Assert.Equal(0, new Tools().formatDisk((sbyte)'F', Tools.FORMAT_AS_PHTDTA));
        }

        [Fact]
        public unsafe void CloseDiskClosesTheOpenHandle()
        {
            using (FileStream disk = File.Create(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())))
            {
                var tools = new Tools { DiskHandle = (void*)disk.SafeFileHandle.DangerousGetHandle() };
                Assert.Equal(1, tools.CloseDisk());
                Assert.Throws<IOException>(() => { disk.WriteByte(1); disk.Flush(); });
                // CloseDisk already closed this handle, so marking it invalid keeps the FileStream
                // from closing it again on dispose.
                disk.SafeFileHandle.SetHandleAsInvalid();
            }
            // A Tools with no handle still reports 1.
            Assert.Equal(1, new Tools().CloseDisk());
        }

        [Fact]
        public void DiskHasPartitionsFollowsPartitionCount()
        {
            Assert.Equal(1, new Tools { PartitionCount = 2 }.DiskHasPartitions());
            Assert.Equal(0, new Tools().DiskHasPartitions());
        }
    }
}
