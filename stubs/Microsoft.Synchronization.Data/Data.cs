// Stand-in for Microsoft Sync Framework 2.1 (Microsoft.Synchronization.Data).
