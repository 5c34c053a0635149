using Azure.Storage.Blobs;
using System.Collections.Generic;
using System.IO;

public class zenroTro
{
    // Azure Connection
    private string _connection;
    public string Connection { get => _connection; set => _connection = value; }

    // Container name
    private string _container;
    public string Container { get => _container; set => _container = value; }

    // Blob filepath
    private string _blobPath;
    public string BlobPath { get => _blobPath; set => _blobPath = value; }

    // Local temporary filepath
    private string _localFile;
    public string LocalFile { get => _localFile; set => _localFile = value; }

    // Blob metadata
    private IDictionary<string, string> _mediaIndex; // Media file tags
    public IDictionary<string, string> MediaIndex { get => _mediaIndex; set => _mediaIndex = value; }

    private IDictionary<string, string> _mediaMeta; // MEdia File Metadata
    public IDictionary<string, string> MediaMeta { get => _mediaMeta; set => _mediaMeta = value; }

    public void SendData()
    {
        // The blob name is BlobPath, a backslash, then the file name, so "media" and
        // "C:\tmp\a.mp4" give "media\a.mp4".
        string blobPath = BlobPath + "\\";
        SendToAzure(Connection, Container, blobPath, LocalFile, MediaMeta, MediaIndex);
    }

    /// <summary>
    /// Uploads an data file to avaianble Azure account
    /// </summary>
    private void SendToAzure(string connection, string container, string blobPath, string localFile,
    IDictionary<string, string> metadata, IDictionary<string, string> tagdata)
    {
        // Create a BlobServiceClient object which will be used to create a container client
        BlobServiceClient blobServiceClient = new BlobServiceClient(connection);

        // Create the container and return a container client object
        BlobContainerClient containerClient = blobServiceClient.GetBlobContainerClient(container);
        // Creating the container first keeps the first upload to a new container from failing.
        containerClient.CreateIfNotExists();

        string fileName = Path.GetFileName(localFile);

        // Get a reference to a blob
        BlobClient blobClient = containerClient.GetBlobClient(blobPath + fileName);

        // Any existing blob with this name is replaced. Metadata and tags come afterwards because
        // the blob must already exist, and neither is set if the upload throws.
        blobClient.Upload(localFile, overwrite: true);
        blobClient.SetMetadata(metadata);
        blobClient.SetTags(tagdata);
    }
}
