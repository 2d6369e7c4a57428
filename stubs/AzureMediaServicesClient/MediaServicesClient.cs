// Stand-in for the Azure Media Services client SDK, which is not served. It is not the real client:
// Media Services can't be had here, so each account is a folder under a local root
// (AZURE_MEDIA_STANDIN_ROOT, or a folder in local application data), each asset a folder named by
// its id holding its files and a "name" file. Encoding jobs copy their input asset. Only the
// members that AzureMediaServicesLibrary calls are here.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Microsoft.WindowsAzure.MediaServices.Client
{
    public enum AssetCreationOptions { None, StorageEncrypted, CommonEncryptionProtected, EnvelopeEncryptionProtected }

    public class MediaServicesCredentials
    {
        /// <summary>
        /// The account key is dropped, unlike the real credentials, which use it to authenticate;
        /// only the account name picks the local folder.
        /// </summary>
        public MediaServicesCredentials(string accountName, string accountKey) { AccountName = accountName; }
        public string AccountName { get; }
    }

    public interface IAssetFile { string Name { get; } string MimeType { get; } }
    public interface ILocator { string ContentAccessComponent { get; } }

    public interface IAsset
    {
        string Id { get; }
        string Name { get; }
        Uri Uri { get; }
        IList<IAssetFile> AssetFiles { get; }
        IList<ILocator> Locators { get; }
    }

    public interface IJob
    {
        void Submit();
        IList<IAsset> OutputMediaAssets { get; }
    }

    public class CloudMediaContext
    {
        public CloudMediaContext(MediaServicesCredentials credentials)
        {
            var root = Environment.GetEnvironmentVariable("AZURE_MEDIA_STANDIN_ROOT");
            if (string.IsNullOrEmpty(root))
                root = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "AzureMediaStandIn");
            Assets = new AssetCollection(Path.Combine(root, credentials.AccountName));
            Jobs = new JobCollection(Assets);
        }

        public AssetCollection Assets { get; }
        public JobCollection Jobs { get; }
    }

    public class AssetCollection : IEnumerable<IAsset>
    {
        internal AssetCollection(string folder) { Folder = folder; }
        internal string Folder { get; }

        internal IAsset Create(string name, IEnumerable<string> files)
        {
            var asset = new Asset(Path.Combine(Folder, "nb:cid:" + Guid.NewGuid().ToString("N")));
            Directory.CreateDirectory(asset.Folder);
            File.WriteAllText(Path.Combine(asset.Folder, Asset.NameFile), name);
            foreach (var file in files) File.Copy(file, Path.Combine(asset.Folder, Path.GetFileName(file)));
            return asset;
        }

        public IEnumerator<IAsset> GetEnumerator() =>
            (Directory.Exists(Folder) ? Directory.GetDirectories(Folder) : new string[0]).OrderBy(d => d, StringComparer.Ordinal)
                .Select(folder => (IAsset)new Asset(folder)).GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class JobCollection
    {
        internal JobCollection(AssetCollection assets) { Assets = assets; }
        internal AssetCollection Assets { get; }
    }

    internal class Asset : IAsset
    {
        internal const string NameFile = "name";
        internal Asset(string folder) { Folder = folder; }
        internal string Folder { get; }

        public string Id => Path.GetFileName(Folder);
        public string Name => File.ReadAllText(Path.Combine(Folder, NameFile));
        public Uri Uri => new Uri(Folder);
        internal IEnumerable<string> Files => Directory.GetFiles(Folder).Where(f => Path.GetFileName(f) != NameFile).OrderBy(f => f, StringComparer.Ordinal);
        public IList<IAssetFile> AssetFiles => Files.Select(f => (IAssetFile)new AssetFile(Path.GetFileName(f))).ToList();
        public IList<ILocator> Locators => new List<ILocator> { new Locator() };
    }

    internal class AssetFile : IAssetFile
    {
        internal AssetFile(string name) { Name = name; }
        public string Name { get; }
        public string MimeType => Path.GetExtension(Name).Equals(".mp4", StringComparison.OrdinalIgnoreCase) ? "video/mp4" : "application/octet-stream";
    }

    internal class Locator : ILocator
    {
        /// <summary>
        /// Gives an empty string, unlike a real locator, whose content access component is not
        /// empty.
        /// </summary>
        public string ContentAccessComponent => string.Empty;
    }

    internal class Job : IJob
    {
        private readonly JobCollection _jobs;
        private readonly Asset _input;
        private readonly string _name;

        internal Job(JobCollection jobs, Asset input, string name) { _jobs = jobs; _input = input; _name = name; }
        public IList<IAsset> OutputMediaAssets { get; } = new List<IAsset>();

        /// <summary>Encoding is not done here: the output asset holds the input's files.</summary>
        public void Submit() => OutputMediaAssets.Add(_jobs.Assets.Create(_name, _input.Files));
    }

    public static class MediaServicesExtensions
    {
        /// <summary>
        /// The options are ignored, so StorageEncrypted and the other choices leave the copied file
        /// as is, unlike the real SDK, which applies them.
        /// </summary>
        public static IAsset CreateFromFile(this AssetCollection assets, string filePath, AssetCreationOptions options) =>
            assets.Create(Path.GetFileName(filePath), new[] { filePath });

        /// <summary>
        /// The processor name and task configuration are ignored, so no media processor runs,
        /// unlike the real SDK.
        /// </summary>
        public static IJob CreateWithSingleTask(this JobCollection jobs, string processorName, string taskConfiguration, IAsset input, string outputAssetName, AssetCreationOptions options) =>
            new Job(jobs, (Asset)input, outputAssetName);

        public static void DownloadToFolder(this IAsset asset, string folder)
        {
            Directory.CreateDirectory(folder);
            foreach (var file in ((Asset)asset).Files) File.Copy(file, Path.Combine(folder, Path.GetFileName(file)), true);
        }
    }
}
