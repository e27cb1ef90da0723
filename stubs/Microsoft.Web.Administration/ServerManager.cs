// Stand-in for IIS's Microsoft.Web.Administration, which is not served here.
using System;

namespace Microsoft.Web.Administration {
    public enum ProcessModelIdentityType { LocalSystem = 0, LocalService = 1, NetworkService = 2, SpecificUser = 3, ApplicationPoolIdentity = 4 }
    public enum ManagedPipelineMode { Integrated = 0, Classic = 1 }

    public class ServerManager {
        public ApplicationPoolCollection ApplicationPools { get; } = new ApplicationPoolCollection();
        public void CommitChanges() { throw new NotSupportedException("IIS is not on this machine."); }
    }

    public class ApplicationPoolCollection {
        public ApplicationPool Add(string name) { return new ApplicationPool { Name = name }; }
    }

    public class ApplicationPool {
        public string Name { get; set; }
        public ApplicationPoolProcessModel ProcessModel { get; } = new ApplicationPoolProcessModel();
        public ApplicationPoolRecycling Recycling { get; } = new ApplicationPoolRecycling();
        public string ManagedRuntimeVersion { get; set; }
        public bool AutoStart { get; set; }
        public bool Enable32BitAppOnWin64 { get; set; }
        public ManagedPipelineMode ManagedPipelineMode { get; set; }
        public long QueueLength { get; set; }
    }

    public class ApplicationPoolProcessModel {
        public ProcessModelIdentityType IdentityType { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
        public TimeSpan IdleTimeout { get; set; }
    }

    public class ApplicationPoolRecycling {
        public ApplicationPoolPeriodicRestart PeriodicRestart { get; } = new ApplicationPoolPeriodicRestart();
    }

    public class ApplicationPoolPeriodicRestart {
        public long PrivateMemory { get; set; }
        public TimeSpan Time { get; set; }
    }
}
