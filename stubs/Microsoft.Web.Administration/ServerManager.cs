// Stand-in for IIS's Microsoft.Web.Administration, which is not served here. ServerManager records
// the application pools it adds in the IIS metabase that the directory stand-in serves for IIS://
// paths (the copy named by SECURITY_METABASE; metabase.ldif beside this file is its seed).
using System;
using System.Collections.Generic;
using System.DirectoryServices;

namespace Microsoft.Web.Administration {
    /// <summary>
    /// Imitates IIS application-pool management by writing each pool added since the last commit as
    /// an IIsApplicationPool entry through DirectoryEntry, unlike the real ServerManager, which
    /// saves to applicationHost.config.
    /// </summary>
    public enum ProcessModelIdentityType { LocalSystem = 0, LocalService = 1, NetworkService = 2, SpecificUser = 3, ApplicationPoolIdentity = 4 }
    public enum ManagedPipelineMode { Integrated = 0, Classic = 1 }

    public class ServerManager : IDisposable {
        public ApplicationPoolCollection ApplicationPools { get; } = new ApplicationPoolCollection();

        /// <summary>Holds nothing between calls; pools not committed are dropped.</summary>
        public void Dispose() {
            ApplicationPools.Added.Clear();
        }

        /// <summary>Writes the added pools; a pool whose name is taken fails as IIS does.</summary>
        public void CommitChanges() {
            DirectoryEntry pools = new DirectoryEntry("IIS://localhost/W3SVC/AppPools");
            foreach (ApplicationPool pool in ApplicationPools.Added) {
                DirectoryEntry entry = (DirectoryEntry)pools.Invoke("Create", "IIsApplicationPool", pool.Name);
                entry.Properties["identityType"].Value = pool.ProcessModel.IdentityType.ToString();
                // Only the user name is stored for SpecificUser; Password is never written,
                // whereas IIS saves it, encrypted, with the pool's process model.
                if (pool.ProcessModel.IdentityType == ProcessModelIdentityType.SpecificUser)
                    entry.Properties["userName"].Value = pool.ProcessModel.UserName;
                entry.Properties["managedRuntimeVersion"].Value = pool.ManagedRuntimeVersion;
                entry.Properties["autoStart"].Value = pool.AutoStart;
                entry.Properties["enable32BitAppOnWin64"].Value = pool.Enable32BitAppOnWin64;
                entry.Properties["managedPipelineMode"].Value = pool.ManagedPipelineMode.ToString();
                entry.Properties["queueLength"].Value = pool.QueueLength;
                entry.Properties["idleTimeout"].Value = pool.ProcessModel.IdleTimeout.ToString();
                entry.Properties["periodicRestartPrivateMemory"].Value = pool.Recycling.PeriodicRestart.PrivateMemory;
                entry.Properties["periodicRestartTime"].Value = pool.Recycling.PeriodicRestart.Time.ToString();
                entry.CommitChanges();
            }
            ApplicationPools.Added.Clear();
        }
    }

    public class ApplicationPoolCollection {
        internal readonly List<ApplicationPool> Added = new List<ApplicationPool>();

        public ApplicationPool Add(string name) {
            ApplicationPool pool = new ApplicationPool { Name = name };
            Added.Add(pool);
            return pool;
        }
    }

    public class ApplicationPool {
        public string Name { get; set; }
        public ApplicationPoolProcessModel ProcessModel { get; } = new ApplicationPoolProcessModel();
        public ApplicationPoolRecycling Recycling { get; } = new ApplicationPoolRecycling();
        public string ManagedRuntimeVersion { get; set; } = "v4.0";
        public bool AutoStart { get; set; } = true;
        public bool Enable32BitAppOnWin64 { get; set; }
        public ManagedPipelineMode ManagedPipelineMode { get; set; }
        public long QueueLength { get; set; } = 1000;
    }

    public class ApplicationPoolProcessModel {
        public ProcessModelIdentityType IdentityType { get; set; } = ProcessModelIdentityType.ApplicationPoolIdentity;
        public string UserName { get; set; }
        public string Password { get; set; }
        public TimeSpan IdleTimeout { get; set; } = TimeSpan.FromMinutes(20);
    }

    public class ApplicationPoolRecycling {
        public ApplicationPoolPeriodicRestart PeriodicRestart { get; } = new ApplicationPoolPeriodicRestart();
    }

    public class ApplicationPoolPeriodicRestart {
        public long PrivateMemory { get; set; }
        public TimeSpan Time { get; set; } = TimeSpan.FromMinutes(1740);
    }
}
