namespace AltaTix.Interfaces.Interface
{
    public interface IResourceLocker
    {
        bool LockMonitoring { get; set; }
        bool LockPortSearch { get; set; }
        /// <summary>
        /// A ResourceLocker did once report that Device is not Present. This causes a 
        /// to generate false positives from previous commands.
        /// These prohibit open Port for Timeout seconds.
        /// Waitfor this timeout, before open ports agen.
        /// </summary>
        DateTime PortSearchTimeout { get; set; }

        bool RequestResource(string name, int waitTime);

        Task<bool> RequestResourceAsync(string name, int waitTime);
        void ReleaseResource(string name);
    }
}
