/*
 * Turns each LocationNames value into an absolute folder path by joining one of several Windows
 * special folders with fixed segment names held in static fields. The special-folder bases are
 * read once, when the class is first used, while the segment strings stay fixed. Many enum values
 * are aliases that fall through to the same case, so different names can return the same folder.
 * Every non-empty result ends in a backslash, and only None or an undeclared integer cast to the
 * enum returns an empty string. The method only builds strings: it neither checks nor creates any
 * directory.
 */
using System;

namespace CloudVotePathsLocator
{
    public class PathsLocator
    {
        /// <summary>
        /// Path segments joined by GetFolderPath; the $ prefix has no placeholders, so each is a
        /// plain literal, and nothing in the class reassigns these fields, so they act as
        /// constants.
        /// </summary>
        private static string shadowPPTsStr = $"ShadowPPTs";
        private static string ezvoteStr = $"EZ-VOTE";
        private static string dorravoStr = $"Dorravo";
        private static string ezvoteConnectStr = $"EZ-VOTE Connect";
        private static string ezPresenterFeedStr = $"EZ-PresenterFeed";
        private static string ezvoteConnectSuiteStr = $"EZ-VOTE Connect Suite";
        private static string sessionStr = $"sessions";
        private static string datastoreVersionStr = $"v1";
        private static string accountStr = $"Account";
        private static string importedImageStr = @"ImportImages";
        private static string autoSavedStr = @"AutoSavedPL";
        /// <summary>
        /// The embedded backslash makes this one field add two directory levels, BrandLogo then
        /// Cache, and BrandLogoDefault below does the same.
        /// </summary>
        private static string brandlogoCacheStr = $"BrandLogo\\Cache";
        private static string brandlogoDefaultStr = $"BrandLogo\\Default";
        private static string lockboxLocationStr = $"LockBox";
        private static string logsStr = $"Logs";
        private static string melreTorStr = $"MelreTor";
        private static string reportsStr = $"Reports";
        private static string importStr = $"Import";
        private static string resourcesStr = $"Resources";
        private static string ffmpegStr = $"ffmpeg";
        private static string townVoteDemoPLs = $"TownVote Demo PLs";
        private static string settings = $"Settings";
        private static string townvote = $"TownVote";
        private static string coreStr = $"Core";
        private static string licensesStr = $"Licenses";
        private static string tempStr = $"Temp";
        private static string archivedShadowPptxFilesConnectStr = $"ArchivedPPTXFilesConvertedToSessions";

        /// <summary>
        /// Evaluated once during type initialization; with the default option GetFolderPath returns
        /// an empty string for a folder that does not exist, and every path built on it would then
        /// start with a bare backslash.
        /// </summary>
        private static string localAppDataFolderPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
        /// <summary>
        /// Personal is the user's Documents folder, so the Old and Roaming locations below live
        /// under Documents, not under roaming AppData.
        /// </summary>
        private static string myDocumentsFolderPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
        /// <summary>
        /// On a 32-bit system this is the ordinary Program Files folder; the install-side paths
        /// built from it belong to the installed suite, not to per-user data.
        /// </summary>
        private static string programFilesX86FolderPath = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86);
        private static string programDataFolderPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
        /// <summary>
        /// Members take implicit numbers in declaration order, so inserting one in the middle
        /// renumbers every member after it; each member except None has a case in GetFolderPath.
        /// </summary>
        public enum LocationNames
        {
            None,
            SessionFolderRoot,
            OldSessionFolderRoot,
            EzvotePolledPptx,
            EzvotePolledPptxArchived,
            GamesFolderRoot,
            CloudVoteImportedImages,
            DorravoRoot,
            AutoSavedPl,
            BrandLogoCache,
            OldBrandLogoCache,
            BrandLogoDefault,
            LockboxLocation,
            OldLockboxLocation,
            CloudVoteLogging,
            EzvoteLogging,
            EZPresenterFeedLogging,
            MelreTorLogging,
            Reports,
            CloudvoteImport,
            FFmpeg,
            TutorialMedia,
            TownVoteDemoPLs,
            DorravoProgramDataRoot,
            ConnectAppSettings,
            TownvoteSettings,
            EzvoteCore,
            BrandLogoImage,
            CloudLocalCachedLogoFolder,
            CloudVoteAppRoot,
            CloudVoteCachedLogo,
            Configuration,
            EZVoteDefaultInstallationPath,
            ElectionData,
            HardwarePollingManagerHiddenFolder,
            ImportSlideImageFolder,
            ImportedPPTXImageFiles,
            Licenses,
            LocalLockBoxFolder,
            LocalSessionsFolder,
            Logs,
            RoamingLockBoxFolder,
            RoamingSessionsFolder,
            Temp,
            TownVoteFolder,
            Tutorial_Video,
            UserAppDataFolder,
            UserRoamingDataFolder,
            MelreTor,
            ToCloudVote,
            DataCache,
            LocalAppData,
            LocalCacheRoot,
            Sessions,
            SessionsCache,
            ExcelHTMLReportsDirectory,
            LogFolder,
            CloudVoteImportDirectory,
            QuestionResponseSummaries,
            ImportedParticipantsListFolder,
            ProgramData,
            DorravoLockboxPath,
            UserProfile,
        }
        /// <summary>
        /// Sets one string in a switch and returns it; callers can append a file name directly
        /// because each non-empty result already ends in a separator.
        /// </summary>
        public static string GetFolderPath(LocationNames locationName)
        {
            // Stays empty for None and for any integer cast to LocationNames that no case lists,
            // since the default branch leaves it untouched.
            var locationPath = string.Empty;
            switch (locationName)
            {
                // For example, a local app data base of C:\X\Local yields C:\X\Local\ followed by
                // the dorravoStr segment and a trailing backslash; almost every per-user path
                // below starts from this folder.
                case LocationNames.DorravoRoot:
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\";
                    break;
                case LocationNames.SessionFolderRoot:
                case LocationNames.LocalSessionsFolder:
                case LocationNames.DataCache:
                case LocationNames.LocalCacheRoot:
                case LocationNames.Sessions:
                case LocationNames.SessionsCache:
                // The game service (016) keeps its sessions here, in v1\Account{key}\App{id}, the GamesFolderRoot the
                // start-up conversion walks; the data store joins its cloud downloads under the same v1 root.
                case LocationNames.ProgramData:
                // Despite its name, LocalAppData returns the sessions folder here, not the bare
                // local app data folder; UserAppDataFolder is the case that returns that base
                // alone.
                case LocationNames.LocalAppData:
                    // ProgramData also lands in this per-user sessions folder; only
                    // DorravoProgramDataRoot uses programDataFolderPath.
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{sessionStr}\";
                    break;
                case LocationNames.OldSessionFolderRoot:
                case LocationNames.RoamingSessionsFolder:
                    // Both names resolve under Documents, so RoamingSessionsFolder is unrelated to
                    // the ApplicationData folder used by UserRoamingDataFolder.
                    locationPath = $@"{myDocumentsFolderPath}\{dorravoStr}\{sessionStr}\";
                    break;
                case LocationNames.GamesFolderRoot:
                    // Nested inside the SessionFolderRoot path as sessions\v1\Account\, so
                    // deleting or moving the sessions folder also takes this one with it.
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{sessionStr}\{datastoreVersionStr}\{accountStr}\";
                    break;
                case LocationNames.EzvotePolledPptx:
                    // Polled files sit under the ezvoteStr folder, while the archived copies in
                    // the next case sit under ezvoteConnectStr, so the two folders are not
                    // siblings.
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{ezvoteStr}\{shadowPPTsStr}\";
                    break;
                case LocationNames.EzvotePolledPptxArchived:
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{ezvoteConnectStr}\{archivedShadowPptxFilesConnectStr}\";
                    break;
                case LocationNames.CloudVoteImportedImages:
                case LocationNames.ImportSlideImageFolder:
                case LocationNames.ImportedPPTXImageFiles:
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{ezvoteConnectStr}\{importedImageStr}\";
                    break;
                case LocationNames.AutoSavedPl:
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{ezvoteConnectStr}\{autoSavedStr}\";
                    break;
                case LocationNames.BrandLogoCache:
                case LocationNames.BrandLogoImage:
                case LocationNames.CloudLocalCachedLogoFolder:
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{ezvoteConnectStr}\{brandlogoCacheStr}\";
                    break;
                case LocationNames.OldBrandLogoCache:
                case LocationNames.CloudVoteCachedLogo:
                    // The older logo cache lives under Documents with an extra resourcesStr level,
                    // giving Documents\{dorravoStr}\Resources\BrandLogo\Cache\.
                    locationPath = $@"{myDocumentsFolderPath}\{dorravoStr}\{resourcesStr}\{brandlogoCacheStr}\";
                    break;
                case LocationNames.BrandLogoDefault:
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{ezvoteConnectStr}\{brandlogoDefaultStr}\";
                    break;
                case LocationNames.LockboxLocation:
                case LocationNames.LocalLockBoxFolder:
                case LocationNames.DorravoLockboxPath:
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{lockboxLocationStr}\";
                    break;
                case LocationNames.OldLockboxLocation:
                case LocationNames.RoamingLockBoxFolder:
                    // The older lockbox sits under Documents, and its local counterpart above sits
                    // under local app data; both end in the same lockboxLocationStr segment.
                    locationPath = $@"{myDocumentsFolderPath}\{dorravoStr}\{lockboxLocationStr}\";
                    break;
                case LocationNames.CloudVoteLogging:
                case LocationNames.Logs:
                case LocationNames.LogFolder:
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{ezvoteConnectStr}\{logsStr}\";
                    break;
                case LocationNames.EzvoteLogging:
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{ezvoteStr}\{logsStr}\";
                    break;
                case LocationNames.EZPresenterFeedLogging:
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{ezPresenterFeedStr}\{logsStr}\";
                    break;
                case LocationNames.MelreTorLogging:
                case LocationNames.MelreTor:
                    // This folder is nested inside the CloudVoteLogging folder, so anything that
                    // clears that log folder also reaches it.
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{ezvoteConnectStr}\{logsStr}\{melreTorStr}\";
                    break;
                case LocationNames.Reports:
                case LocationNames.ExcelHTMLReportsDirectory:
                case LocationNames.QuestionResponseSummaries:
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{ezvoteConnectStr}\{reportsStr}\";
                    break;
                case LocationNames.CloudvoteImport:
                case LocationNames.CloudVoteImportDirectory:
                case LocationNames.ImportedParticipantsListFolder:
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{ezvoteConnectStr}\{importStr}\";
                    break;
                case LocationNames.FFmpeg:
                    // The install-side paths nest ezvoteConnectStr inside ezvoteConnectSuiteStr
                    // under Program Files (x86), unlike the per-user paths, which use
                    // ezvoteConnectStr directly.
                    locationPath = $@"{programFilesX86FolderPath}\{dorravoStr}\{ezvoteConnectSuiteStr}\{ezvoteConnectStr}\{ffmpegStr}\";
                    break;
                case LocationNames.TownVoteDemoPLs:
                    // This is the TutorialMedia folder plus one more segment, so the demo folder
                    // sits inside the tutorial media folder.
                    locationPath = $@"{programFilesX86FolderPath}\{dorravoStr}\{ezvoteConnectSuiteStr}\{ezvoteConnectStr}\{resourcesStr}\{townVoteDemoPLs}\";
                    break;
                case LocationNames.TutorialMedia:
                case LocationNames.Tutorial_Video:
                    locationPath = $@"{programFilesX86FolderPath}\{dorravoStr}\{ezvoteConnectSuiteStr}\{ezvoteConnectStr}\{resourcesStr}\";
                    break;
                case LocationNames.DorravoProgramDataRoot:
                    locationPath = $@"{programDataFolderPath}\{dorravoStr}\";
                    break;
                case LocationNames.ConnectAppSettings:
                case LocationNames.Configuration:
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{ezvoteConnectStr}\{settings}\";
                    break;
                case LocationNames.TownvoteSettings:
                case LocationNames.ElectionData:
                case LocationNames.TownVoteFolder:
                    // Adds a townvote level under the ConnectAppSettings folder, so these three
                    // names resolve inside the configuration folder.
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{ezvoteConnectStr}\{settings}\{townvote}\";
                    break;
                case LocationNames.EzvoteCore:
                    // This is EZVoteDefaultInstallationPath plus a coreStr level.
                    locationPath = $@"{programFilesX86FolderPath}\{dorravoStr}\{ezvoteConnectSuiteStr}\{ezvoteStr}\{coreStr}\";
                    break;
                case LocationNames.CloudVoteAppRoot:
                case LocationNames.ToCloudVote:
                    // Parent of most per-user folders in this switch; a change to ezvoteConnectStr
                    // moves all of them together.
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{ezvoteConnectStr}\";
                    break;
                case LocationNames.HardwarePollingManagerHiddenFolder:
                    // Uses melreTorStr directly under the app root, so it differs from the
                    // MelreTor logging folder, which sits under Logs.
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{ezvoteConnectStr}\{melreTorStr}\";
                    break;
                case LocationNames.Licenses:
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{ezvoteConnectStr}\{licensesStr}\";
                    break;
                case LocationNames.Temp:
                    locationPath = $@"{localAppDataFolderPath}\{dorravoStr}\{ezvoteConnectStr}\{tempStr}\";
                    break;
                case LocationNames.EZVoteDefaultInstallationPath:
                    locationPath = $@"{programFilesX86FolderPath}\{dorravoStr}\{ezvoteConnectSuiteStr}\{ezvoteStr}\";
                    break;
                case LocationNames.UserAppDataFolder:
                    locationPath = $@"{localAppDataFolderPath}\";
                    break;
                case LocationNames.UserRoamingDataFolder:
                    // Read on each call rather than cached in a static field, so it follows the
                    // current value of the roaming ApplicationData folder; UserProfile below works
                    // the same way.
                    locationPath = $@"{Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)}\";
                    break;
                case LocationNames.UserProfile:
                    locationPath = $@"{Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)}\";
                    break;
                default:
                    break;
            }
            // Callers must handle the empty string from the default branch, because appending a
            // file name to it gives a relative path.
            return locationPath;
        }

    }
}
