/*
 * Uploads a temporary .mp4 through zenroTro to the local blob emulator, then reads the blob back
 * with the Azure SDK to check its content, its metadata from MediaMeta and its index tags from
 * MediaIndex.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Azure.Storage.Blobs;
using Xunit;

namespace zenroTroTests
{
    /// <summary>Needs Azurite's blob service on 127.0.0.1:10000 (.ci/run starts it).</summary>
    public class ZenroTroTests
    {
        /// <summary>
        /// The standard connection string for the local development storage emulator.
        /// </summary>
        private const string Dev = "UseDevelopmentStorage=true";

        [Fact]
        public void SendData_UploadsFileWithMetadataAndTags()
        {
            string file = Path.Combine(Path.GetTempPath(), "clip_" + Guid.NewGuid().ToString("N") + ".mp4");
            File.WriteAllText(file, "video bytes");
            var sender = new zenroTro
            {
                Connection = Dev,
                Container = "media",
                BlobPath = "scans",
                LocalFile = file,
                MediaMeta = new Dictionary<string, string> { { "device", "CS3000" } },
                MediaIndex = new Dictionary<string, string> { { "kunde", "4711" } }
            };
            sender.SendData();

            // The expected blob name is BlobPath, a backslash, then the local file name.
            var blob = new BlobContainerClient(Dev, "media").GetBlobClient("scans\\" + Path.GetFileName(file));
            Assert.Equal("video bytes", blob.DownloadContent().Value.Content.ToString());
            Assert.Equal("CS3000", blob.GetProperties().Value.Metadata["device"]);
            Assert.Equal("4711", blob.GetTags().Value.Tags["kunde"]);
        }
    }
}
