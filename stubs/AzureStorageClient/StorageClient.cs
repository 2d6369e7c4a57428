// Stand-in for the Azure StorageClient 1.x SDK, which is not served. It is not the real client:
// Azure storage can't be had here, so each account is a folder under a local root, each container
// a folder in it, each blob a file, and a blob's metadata a "<blob>.metadata" file beside it
// (name=value lines). The root is AZURE_STORAGE_STANDIN_ROOT, or a folder in local application data.
// Only the members that AzureBlobLibrary calls are here.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using Microsoft.WindowsAzure.StorageClient;

namespace Microsoft.WindowsAzure
{
    public class CloudStorageAccount
    {
        private readonly string _accountFolder;

        private CloudStorageAccount(string accountFolder) { _accountFolder = accountFolder; }

        public static string StorageRoot =>
            Environment.GetEnvironmentVariable("AZURE_STORAGE_STANDIN_ROOT") is string root && root.Length > 0
                ? root
                : Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "AzureStorageStandIn");

        /// <summary>Reads AccountName out of a "key=value;..." connection string.</summary>
        public static CloudStorageAccount Parse(string connectionString)
        {
            var settings = connectionString.Split(';').Select(part => part.Split(new[] { '=' }, 2))
                .Where(pair => pair.Length == 2).ToDictionary(pair => pair[0].Trim(), pair => pair[1].Trim(), StringComparer.OrdinalIgnoreCase);
            // Only AccountName is read and AccountKey and other settings are ignored, so a string
            // such as UseDevelopmentStorage=true, which the real parser accepts, throws here for
            // lack of an AccountName.
            if (!settings.TryGetValue("AccountName", out var accountName) || accountName.Length == 0)
                throw new FormatException("No AccountName in the connection string.");
            return new CloudStorageAccount(Path.Combine(StorageRoot, accountName));
        }

        public CloudBlobClient CreateCloudBlobClient() => new CloudBlobClient(_accountFolder);
    }
}

namespace Microsoft.WindowsAzure.StorageClient
{
    public enum StorageErrorCode { None, ResourceNotFound, ContainerNotFound, BlobNotFound, ContainerAlreadyExists, BlobAlreadyExists }

    public class StorageClientException : Exception
    {
        public StorageClientException(StorageErrorCode errorCode, string message) : base(message) { ErrorCode = errorCode; }
        public StorageErrorCode ErrorCode { get; }
    }

    public enum BlobListingDetails { None, Snapshots, Metadata, UncommittedBlobs, All }
    public enum BlobContainerPublicAccessType { Off, Container, Blob }

    public class BlobContainerPermissions
    {
        public BlobContainerPublicAccessType PublicAccess { get; set; }
    }

    public class BlobRequestOptions
    {
        public bool UseFlatBlobListing { get; set; }
        public BlobListingDetails BlobListingDetails { get; set; }
    }

    public interface IListBlobItem
    {
        Uri Uri { get; }
        CloudBlobContainer Container { get; }
    }

    public class CloudBlobClient
    {
        internal const string MetadataSuffix = ".metadata";
        private readonly string _accountFolder;

        internal CloudBlobClient(string accountFolder) { _accountFolder = accountFolder; }

        public Uri BaseUri => new Uri(_accountFolder + Path.DirectorySeparatorChar);

        public CloudBlobContainer GetContainerReference(string containerName) =>
            new CloudBlobContainer(containerName, Path.Combine(_accountFolder, containerName));

        /// <summary>"container/folder/" lists the blobs and the sub folders directly in that folder.</summary>
        public IEnumerable<IListBlobItem> ListBlobsWithPrefix(string prefix)
        {
            // The part after the container is taken as a whole folder path, unlike the real
            // client, which matches blob names that begin with the prefix, so a partial name such
            // as container/fo finds nothing here.
            var parts = prefix.Split(new[] { '/' }, 2);
            var container = GetContainerReference(parts[0]);
            return container.List(parts.Length > 1 ? parts[1] : string.Empty, false);
        }
    }

    public class CloudBlobContainer
    {
        internal CloudBlobContainer(string name, string folder) { Name = name; Folder = folder; }

        public string Name { get; }
        internal string Folder { get; }

        public void FetchAttributes()
        {
            if (!Directory.Exists(Folder))
                throw new StorageClientException(StorageErrorCode.ContainerNotFound, "The specified container does not exist.");
        }

        public bool CreateIfNotExist()
        {
            if (Directory.Exists(Folder)) return false;
            Directory.CreateDirectory(Folder);
            return true;
        }

        /// <summary>
        /// Does nothing, unlike the real client, which sets the container's public access level.
        /// </summary>
        public void SetPermissions(BlobContainerPermissions permissions) { }

        public CloudBlob GetBlobReference(string blobName) => new CloudBlob(this, blobName.Replace('\\', '/').TrimStart('/'));

        /// <summary>
        /// BlobListingDetails is ignored, so listed blobs carry empty Metadata until
        /// FetchAttributes, unlike the real listing, which fills it when Metadata is asked for.
        /// </summary>
        public IEnumerable<IListBlobItem> ListBlobs(BlobRequestOptions options) =>
            List(string.Empty, options != null && options.UseFlatBlobListing);

        internal IEnumerable<IListBlobItem> List(string folderPrefix, bool flat)
        {
            var folder = Path.Combine(Folder, folderPrefix.Replace('/', Path.DirectorySeparatorChar));
            if (!Directory.Exists(folder)) yield break;
            var files = Directory.GetFiles(folder, "*", flat ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly)
                .Where(file => !file.EndsWith(CloudBlobClient.MetadataSuffix, StringComparison.Ordinal)).OrderBy(file => file, StringComparer.Ordinal);
            foreach (var file in files)
                yield return GetBlobReference(RelativeName(file));
            if (flat) yield break;
            foreach (var directory in Directory.GetDirectories(folder).OrderBy(directory => directory, StringComparer.Ordinal))
                yield return new CloudBlobDirectory(this, RelativeName(directory) + "/");
        }

        private string RelativeName(string path) =>
            path.Substring(Folder.Length).TrimStart(Path.DirectorySeparatorChar).Replace(Path.DirectorySeparatorChar, '/');
    }

    public class CloudBlobDirectory : IListBlobItem
    {
        internal CloudBlobDirectory(CloudBlobContainer container, string prefix) { Container = container; Prefix = prefix; }

        public string Prefix { get; }
        public CloudBlobContainer Container { get; }
        public Uri Uri => new Uri(Path.Combine(Container.Folder, Prefix.TrimEnd('/')) + Path.DirectorySeparatorChar);
    }

    public class CloudBlob : IListBlobItem
    {
        internal CloudBlob(CloudBlobContainer container, string name) { Container = container; Name = name; }

        public string Name { get; }
        public CloudBlobContainer Container { get; }
        public NameValueCollection Metadata { get; private set; } = new NameValueCollection();
        private string FilePath => Path.Combine(Container.Folder, Name.Replace('/', Path.DirectorySeparatorChar));
        private string MetadataPath => FilePath + CloudBlobClient.MetadataSuffix;
        public Uri Uri => new Uri(FilePath);

        public void UploadFile(string fileName)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(FilePath));
            File.Copy(fileName, FilePath, true);
        }

        public void DownloadToFile(string fileName)
        {
            EnsureExists();
            File.Copy(FilePath, fileName, true);
        }

        public void SetMetadata()
        {
            EnsureExists();
            File.WriteAllLines(MetadataPath, Metadata.AllKeys.Select(key => key + "=" + Metadata[key]));
        }

        public void FetchAttributes()
        {
            EnsureExists();
            Metadata = new NameValueCollection();
            if (!File.Exists(MetadataPath)) return;
            foreach (var pair in File.ReadAllLines(MetadataPath).Select(line => line.Split(new[] { '=' }, 2)).Where(pair => pair.Length == 2))
                Metadata[pair[0]] = pair[1];
        }

        public void Delete()
        {
            EnsureExists();
            File.Delete(FilePath);
            if (File.Exists(MetadataPath)) File.Delete(MetadataPath);
        }

        public void CopyFromBlob(CloudBlob source)
        {
            source.EnsureExists();
            Directory.CreateDirectory(Path.GetDirectoryName(FilePath));
            File.Copy(source.FilePath, FilePath, true);
            if (File.Exists(source.MetadataPath)) File.Copy(source.MetadataPath, MetadataPath, true);
        }

        private void EnsureExists()
        {
            if (!File.Exists(FilePath))
                throw new StorageClientException(StorageErrorCode.BlobNotFound, "The specified blob does not exist.");
        }
    }
}
