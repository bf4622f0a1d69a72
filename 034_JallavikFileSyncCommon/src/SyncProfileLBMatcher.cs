/*
 * Decides whether two load-balancing profiles, or a profile and one file-sync identifier, refer to
 * the same content. One check compares the sending and receiving server-and-site-path pairs of two
 * profiles. The other compares synced folders and picks its rule by where each profile came from.
 * An ESync call carries SyncingFolders with a path source, while a remote load balancer carries
 * plain folder strings in LBWorkQueueUniqueFolders. All string comparisons ignore case, and a null
 * argument yields false.
 */
namespace Jallavik.FileSync.Common
{
    using System.IO;
    using System;

    public static class SyncProfileLBMatcher
    {
        /// <summary>
        /// Addresses sync loops - IOW, the same content profile moving from site to site around the main ring
        /// </summary>
        /// <param name="profile1"></param>
        /// <param name="profile2"></param>
        /// <returns></returns>
        public static bool ServerNamesAndSitePathsMatchedForLB(ILoadBalancingProfile profile1, ILoadBalancingProfile profile2)
        {
            // A match needs both the server name and the site path of the chosen pair to be equal,
            // ignoring case. The four checks cover sending/sending, sending/receiving,
            // receiving/receiving and receiving/sending, so swapping the two arguments gives the
            // same answer.
            if (profile1 != null && profile2 != null)
            {
                //this comes form the sender
                if (String.Compare(profile1.SyncSendingServerName, profile2.SyncSendingServerName, true) == 0 &&
                    String.Compare(profile1.SyncSendingSitePhysicalPath, profile2.SyncSendingSitePhysicalPath, true) == 0)
                {
                    return true;
                }

                //this comes form the sender's receiver
                if (String.Compare(profile1.SyncSendingServerName, profile2.SyncReceivingServerName, true) == 0 &&
                    String.Compare(profile1.SyncSendingSitePhysicalPath, profile2.SyncReceivingSitePhysicalPath, true) == 0)
                {
                    return true;
                }

                //this comes form the sender's receiver
                if (String.Compare(profile1.SyncReceivingServerName, profile2.SyncReceivingServerName, true) == 0 &&
                    String.Compare(profile1.SyncReceivingSitePhysicalPath, profile2.SyncReceivingSitePhysicalPath, true) == 0)
                {
                    return true;
                }

                //this comes form the Receiver's Sender -- IOW, the receiver is going to sync this
                if (String.Compare(profile1.SyncReceivingServerName, profile2.SyncSendingServerName, true) == 0 &&
                    String.Compare(profile1.SyncReceivingSitePhysicalPath, profile2.SyncSendingSitePhysicalPath, true) == 0)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Addresses sync loops - IOW, the same content path moving from site to site around the main ring
        /// </summary>
        /// <param name="profile1"></param>
        /// <param name="profile2"></param>
        /// <returns></returns>
        public static bool SyncedFolderPathsOverlapForLB(ILoadBalancingProfile profile1, ILoadBalancingProfile profile2)
        {
            if (profile1 != null && profile2 != null)
            {
                // The branch is chosen by the origin of each profile, and the first branch whose
                // conditions hold wins. A profile that reports neither origin falls through to
                // false.
                if (profile1.IsFromESyncCall() && profile2.IsFromESyncCall())
                {
                    //they are from same server's sync -- we have another check for this.
                    if (String.Compare(profile1.SyncSendingServerName, profile2.SyncSendingServerName, true) == 0)
                    {
                        return false;
                    }

                    // Two ESync profiles overlap only on an exact folder match: the same
                    // PathSource and the same path, ignoring case.
                    for (int ctr = 0; ctr < profile1.SyncingFolders.Count; ++ctr)
                    {
                        var p1 = profile1.SyncingFolders[ctr];
                        if (profile2.SyncingFolders.Exists(p2 => p2.PathSource == p1.PathSource && String.Compare(p2.Path, p1.Path, true) == 0))
                        {
                            return true;
                        }
                    }
                }
                else if (profile1.IsFromESyncCall() && profile2.IsFromRemoteLoadBalancer())
                {
                    // Profiles sent from the same server are not treated as overlapping here,
                    // whatever their folders.
                    if (String.Compare(profile1.SyncSendingServerName, profile2.LBWorkQueueSendingServerName, true) == 0)
                    {
                        return false;
                    }
                    
                    for (int ctr = 0; ctr < profile1.SyncingFolders.Count; ++ctr)
                    {
                        //profile 2 comes from a remote-LB, so its path will be an exactmatch, so it will always catch a
                        //finer-grained path, but sometimes it will also overreach it's little path
                        var p1 = profile1.SyncingFolders[ctr];
                        // Lower-casing both sides turns IndexOf into a case-insensitive
                        // containment test. An LB folder "C:\Site\Img\Thumbs" contains the synced
                        // path "c:\site\img", so the two overlap. Only the LB folder is searched
                        // for the ESync path, not the other way round.
                        if(profile2.LBWorkQueueUniqueFolders.Exists(p2 => String.Compare(p2, p1.Path, true) == 0 || p2.ToLower().IndexOf(p1.Path.ToLower()) > -1))
                        {
                            return true;
                        }
                    }
                }
                else if (profile1.IsFromRemoteLoadBalancer() && profile2.IsFromESyncCall())
                {
                    if (String.Compare(profile1.LBWorkQueueSendingServerName, profile2.SyncSendingServerName, true) == 0)
                    {
                        return false;
                    }

                    for (int ctr = 0; ctr < profile1.LBWorkQueueUniqueFolders.Count; ++ctr)
                    {
                        var p1 = profile1.LBWorkQueueUniqueFolders[ctr];
                        // Mirrors the branch above with the roles swapped: here profile1's LB
                        // folder must equal or contain profile2's ESync path.
                        if(profile2.SyncingFolders.Exists(p2 => String.Compare(p2.Path, p1, true) == 0 || p1.ToLower().IndexOf(p2.Path.ToLower()) > -1))
                        {
                            return true;
                        }
                    }
                }
                else if ((profile1.IsFromRemoteLoadBalancer() && profile2.IsFromRemoteLoadBalancer()))
                {
                    if (String.Compare(profile1.LBWorkQueueSendingServerName, profile2.LBWorkQueueSendingServerName, true) == 0)
                    {
                        return false;
                    }

                    for (int ctr = 0; ctr < profile1.LBWorkQueueUniqueFolders.Count; ++ctr)
                    {
                        var p1 = profile1.LBWorkQueueUniqueFolders[ctr];
                        // Between two LB profiles, containment is tested both ways, so either
                        // folder lying inside the other counts as overlap.
                        if (profile2.LBWorkQueueUniqueFolders.Exists(p2 => String.Compare(p2, p1, true) == 0 || p2.ToLower().IndexOf(p1.ToLower()) > -1 || p1.ToLower().IndexOf(p2.ToLower()) > -1))
                        {
                            return true;
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Matches one file identifier against a profile, using both its local path and its remote
        /// path.
        /// </summary>
        public static bool SyncedFolderPathsOverlapForLB(UniqueFileSyncIdentifier syncIdentifier, ILoadBalancingProfile profile)
        {
            if (syncIdentifier != null && profile != null)
            {
                if (profile.IsFromESyncCall())
                {
                    // For an ESync profile, only an exact case-insensitive match between a synced
                    // folder and either path counts. A file below a synced folder does not match.
                    if (profile.SyncingFolders.Exists(p => String.Compare(p.Path, syncIdentifier.LocalFilePath, true) == 0 || String.Compare(p.Path, syncIdentifier.RemoteFilePath, true) == 0))
                    {
                        return true;
                    }
                }
                else if (profile.IsFromRemoteLoadBalancer())
                {
                    // For an LB profile, any equality or containment in either direction with
                    // either path counts. For example, the folder "d:\web\a" overlaps the local
                    // path "d:\web\a\x.txt" because the path contains the folder.
                    if ((profile.LBWorkQueueUniqueFolders.Exists(p => String.Compare(p, syncIdentifier.LocalFilePath, true) == 0 || 
                                                                      String.Compare(p, syncIdentifier.RemoteFilePath, true) == 0 || 
                                                                      p.ToLower().IndexOf(syncIdentifier.LocalFilePath.ToLower()) > -1 || 
                                                                      p.ToLower().IndexOf(syncIdentifier.RemoteFilePath.ToLower()) > -1 ||
                                                                      syncIdentifier.LocalFilePath.ToLower().IndexOf(p.ToLower()) > -1 ||
                                                                      syncIdentifier.RemoteFilePath.ToLower().IndexOf(p.ToLower()) > -1)))
                    {
                        return true;
                    }
                }
            }

            return false;
        }

    }

}
