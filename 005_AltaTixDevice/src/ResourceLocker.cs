/*
 * Hands out named locks as a process-wide singleton from GetInstance. Each resource name gets a
 * SemaphoreSlim with a count of one, created the first time that name is requested, so only one
 * holder can own a name at a time. Requests whose names contain "USB" or "COM" first poll, every
 * 50 ms, until the matching counter is zero or the wait time runs out. The remaining wait time is
 * then used to acquire the semaphore. Every successful RequestResource or RequestResourceAsync
 * must be matched by one ReleaseResource with the same name.
 */
using System.Collections.Concurrent;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device;

public class ResourceLocker : IResourceLocker
{
    private readonly ConcurrentDictionary<string, SemaphoreSlim> _Semaphores;
    private long _LockCountUsb;
    private long _LockCountCom;

    private static ResourceLocker? _Instance;

    public static ResourceLocker GetInstance()
    {
        // The instance is created on first use, and later calls return the same object.
        return _Instance ?? (_Instance = new ResourceLocker());
    }

    private ResourceLocker()
    {
        // "COM*" and "USB*" are entered up front, so releasing either name finds a semaphore even
        // if it was never requested.
        _Semaphores = new ConcurrentDictionary<string, SemaphoreSlim>
                      {
                              ["COM*"] = new SemaphoreSlim(1, 1), ["USB*"] = new SemaphoreSlim(1, 1)
                      };
    }
    public bool LockMonitoring { get; set; }
    public bool LockPortSearch { get; set; }
    public DateTime PortSearchTimeout { get; set; }

    private readonly object _SemaphoresAccessLock = new object();

    /// <summary>
    /// Blocks the calling thread until the async request finishes.
    /// </summary>
    public bool RequestResource(string name, int waitTime)
    {
        return RequestResourceAsync(name, waitTime).GetAwaiter().GetResult();
    }

    /// <summary>
    /// A name that contains both "USB" and "COM" takes only the USB branch. A name with neither
    /// skips the counter wait and goes straight to the semaphore.
    /// </summary>
    public async Task<bool> RequestResourceAsync(string name, int waitTime)
    {
        var isUsbDevice = name.Contains("USB");
        var isComDevice = name.Contains("COM");

        if (isUsbDevice)
        {
            while (Interlocked.Read(ref _LockCountUsb) != 0 && waitTime > 0)
            {
                await Task.Delay(50);
                // Each pass costs 50 ms of the budget. With waitTime 120 the values are 70, 20,
                // then -30, and the check below then returns false even if the counter has just
                // reached zero.
                waitTime -= 50;
            }

            if (Interlocked.Read(ref _LockCountUsb) != 0 || waitTime < 0)
            {
                return false;
            }
        }
        else if (isComDevice)
        {
            while (Interlocked.Read(ref _LockCountCom) != 0 && waitTime > 0)
            {
                await Task.Delay(50);
                waitTime -= 50;
            }

            if (Interlocked.Read(ref _LockCountCom) != 0 || waitTime < 0)
            {
                return false;
            }
        }

        SemaphoreSlim semaphore;
        // The lookup and the insert are done under one lock, so two callers asking for a new name
        // at once get the same semaphore.
        lock (_SemaphoresAccessLock)
        {
            if (!_Semaphores.TryGetValue(name, out semaphore!))
            {
                semaphore = _Semaphores[name] = new SemaphoreSlim(1, 1);  // Create a new semaphore for this device
            }
        }

        // For names without "USB" or "COM", a waitTime of -1 waits with no time limit, and other
        // negative values make SemaphoreSlim throw.
        var hasAcquired = await semaphore.WaitAsync(waitTime);
        if (!hasAcquired)
        {
            return false;
        }

        if (isUsbDevice)
        {
            Interlocked.Increment(ref _LockCountCom);  // Increment lock count
        }
        else if (isComDevice)
        {
            Interlocked.Increment(ref _LockCountUsb);  // Increment lock count
        }

        return true;
    }

    /// <summary>
    /// An unknown name throws KeyNotFoundException. Because each semaphore has a maximum count of
    /// one, releasing a name that is not held throws SemaphoreFullException.
    /// </summary>
    public void ReleaseResource(string name)
    {
        lock (_SemaphoresAccessLock)
        {
            if (!_Semaphores.TryGetValue(name, out var semaphore))
            {
                throw new KeyNotFoundException(nameof(_Semaphores));
            }

            semaphore.Release();
        }
        var isUsbDevice = name.Contains("USB");
        var isComDevice = name.Contains("COM");
        if (isUsbDevice)
        {
            Interlocked.Decrement(ref _LockCountCom);  // Decrement lock count
        }
        else if (isComDevice)
        {
            Interlocked.Decrement(ref _LockCountUsb);  // Decrement lock count
        }
    }
}
