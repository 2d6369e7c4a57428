using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Microsoft.WindowsAzure.MediaServices.Client;

namespace AzureMediaServicesLibrary
{
    public class MediaManager
    {
        // Field for service context.
        private static MediaServicesCredentials MyMediaServicesCredentials;
        /// <summary>
        /// Both fields are static, so each new MediaManager replaces the context used by every
        /// existing instance.
        /// </summary>
        private static CloudMediaContext MyCloudMediaContext;
 
        public MediaManager(string MediaServicesAccountName, string MediaServicesAccountKey)
        {
            MyMediaServicesCredentials = new MediaServicesCredentials(MediaServicesAccountName, MediaServicesAccountKey);
            MyCloudMediaContext = new CloudMediaContext(MyMediaServicesCredentials); 
        }


        // Creates an Asset from a local file using an AssetCreationOptions setting.

        // Then returns the id property of the new asset.
        public string UploadAssetFromFile(string TargetLocalFileFullPathName, AssetCreationOptions TargetAssetCreationOptions)
        {

            IAsset myAsset = MyCloudMediaContext.Assets.CreateFromFile(TargetLocalFileFullPathName, TargetAssetCreationOptions);
            return myAsset.Id;
        }

        // Encodes an Asset for HTML5 playback
        public IAsset EncodeForHTML5Playback(IAsset TargetAsset, AssetCreationOptions TargetAssetCreationOptions)
        {
            // The job name is the asset name plus a suffix; for an asset named "Clip" it is
            // "ClipEncodeForHTML5Playback".
            IJob myJob = MyCloudMediaContext.Jobs.CreateWithSingleTask("Azure Media Encoder", "H264 Broadband 720p", TargetAsset, TargetAsset.Name + "EncodeForHTML5Playback" , TargetAssetCreationOptions);

            myJob.Submit();

            // The job is only submitted, not awaited, so this output asset is returned before
            // encoding finishes.
            return myJob.OutputMediaAssets[0];
        }

        // Adaptive 1080p encoding is not supported; always returns null.
        public IAsset EncodeForAdaptiveBitrate1080pPlayback(IAsset TargetAsset, AssetCreationOptions TargetAssetCreationOptions)
        {
            return null;
        }

        // Gets a List of IAssets based on partial string search of the Name Property
        public List<IAsset> GetAssets(string TextToSearchForInAssetName)
        {
            List<IAsset> FilteredResults = new List<IAsset>();

            foreach (IAsset item in MyCloudMediaContext.Assets.Where(item => item.Name.Contains(TextToSearchForInAssetName)))
            {
                FilteredResults.Add(item);
            }

            return FilteredResults;
        }

        // Gets an IAsset based on an Id
        private IAsset GetAsset(string TargetAssetID)
        {
            // Returns null when no asset has this id.
            return (from item in MyCloudMediaContext.Assets
                     where item.Id == TargetAssetID
                     select item).FirstOrDefault();
        }

        // Gets an IAsset based on an Asset Name
        private IAsset GetAssetByName(string TargetAssetName)
        {
            // When several assets share the name, the first one returned by the query is used;
            // null when none match.
            return (from item in MyCloudMediaContext.Assets
                           where item.Name == TargetAssetName
                           select item).FirstOrDefault();
        }

        // Get Url to asset on AzureMedia Service
        public string GetAssetPublishUrl(IAsset TargetAsset)
        {
            string TargetPublishUrl = "";
            bool UrlBuilt = false;
            string PartialPublishUrl = "";

            // A null asset, such as a failed name lookup, yields an empty string.
            if (TargetAsset != null)
            {
                if (TargetAsset.Uri.AbsoluteUri != "")
                {
                    PartialPublishUrl = TargetAsset.Uri.AbsoluteUri;

                    // We now need to loop thru the assets files and append the filename to the url.
                    // Only .mp4 files are appended. If there are more than one .mp4 files such as different bitrates, this needs to be handled differently.

                    foreach (IAssetFile assetFile in TargetAsset.AssetFiles)
                    {
                        if (assetFile.MimeType == "video/mp4")
                        {
                            PartialPublishUrl = PartialPublishUrl + "/" + assetFile.Name;

                            // Requires the asset to have at least one locator; only the first
                            // locator's access component is used.
                            if (TargetAsset.Locators[0].ContentAccessComponent != null)
                            {
                                PartialPublishUrl += TargetAsset.Locators[0].ContentAccessComponent;

                                UrlBuilt = true;
                            }
                        }
                    }
                }

                // The URL is returned only if an mp4 file was found and the locator has an access
                // component; otherwise the result is empty.
                if (UrlBuilt)
                {
                    TargetPublishUrl = PartialPublishUrl;
                }
            }



            return TargetPublishUrl;
        }

        // Get Url to asset on AzureMedia Service using a Asset Name
        public string GetAssetPublishUrlUsingAssetName(string TargetAssetName)
        {
            // Lookup Asset By Name
            return GetAssetPublishUrl(GetAssetByName(TargetAssetName));
        }

        // Download Asset To File
        public string DownloadAssetToFile(string TargetAssetId, string TargetDownloadFolder)
        {
            // Lookup Asset
            IAsset TargetAsset = null;
            // The id must exist, because a null asset makes the download call below fail.
            TargetAsset = GetAsset(TargetAssetId);

           

            // Use the following code, download an Asset from your media service to local storage.

            TargetAsset.DownloadToFolder(TargetDownloadFolder);

            // Return fullpath of downloaded asset file.

            var downloadedFile = TargetAsset.AssetFiles.FirstOrDefault();

            // The returned path names only the first asset file, even if the download wrote
            // several files to the folder.
            return System.IO.Path.Combine(TargetDownloadFolder, downloadedFile.Name);
        }
    }
}
