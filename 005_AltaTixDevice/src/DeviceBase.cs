/*
 * Gives concrete devices a shared base for talking to hardware through a port driver and a
 * protocol. Read and Write, and their async forms, acquire a per-port lock from Lock and configure
 * the driver from Timing and PortSettings. They then send each part of the data through Protocol
 * with retries, report progress, and close the driver and release the lock in a finally block.
 * Outcomes come back as "OK" or "Error N: message" strings. A reflection layer fetches or creates
 * property objects by name, and DeepClone rebuilds the driver, protocol and adjust list so a copy
 * shares no transport state with its source. Subclasses supply the measurement, identification and
 * firmware members.
 */
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using System.Reflection;

namespace AltaTix.Device;

/// <summary>
/// Timing, PortDriver and Protocol must be assigned before any read or write. InitDriver,
/// CloseDriver and the transceive helpers dereference them, and Timing has no default value.
/// </summary>
public abstract class DeviceBase : IDevice
{
    /// <summary>
    /// Abort request flag. AbortTransceive sets it, InitDriver clears it at the start of every
    /// transfer, and the part loops check it only after a part has completed.
    /// </summary>
    private bool _Abort;

    /// <summary>
    /// Static members cannot be overridden. A subclass that declares static members with the same
    /// names hides these, and a caller sees the version on the type it names.
    /// </summary>
    public static string DeviceName => "DeviceBase";
    public static int Version => 1;
    public static int FirmwareId=> 0;
    public static string PortTypes => "";

    //instance
    public int ID { get; set; } = 0;
    public int Serial { get; set; } = 0;
    public int DefaultTcpPort { get; set; } = 0;

    public IDeviceTiming Timing { get; set; }
    public IPortDriver? PortDriver { get; set; } = null;
    public IProtocol? Protocol { get; set; } = null;
    public InterfaceTyp PortType { get; set; } = InterfaceTyp.None;
    /// <summary>
    /// Stays null until InitAdjust runs. DeepClone checks for null before copying it.
    /// </summary>
    public List<IAdjust> Adjust { get; set; } = null!;
    /// <summary>
    /// The expression body builds a new empty list on every access, so items added to the returned
    /// list are not kept.
    /// </summary>
    public virtual List<MeasureReferenceValue> LimitedReferenceValues => new();
    /// <summary>
    /// InitDriver copies this string onto PortDriver.Settings at the start of every transfer, so a
    /// value set directly on the driver is overwritten.
    /// </summary>
    public string PortSettings { get; set; } = "19200,n,8,1";
    
    public virtual string HiddenProperties { get; } = "";

    /// <summary>
    /// Locks are requested and released by port name. Devices that use the same locker and the same
    /// port therefore run their transfers one after another.
    /// </summary>
    public IResourceLocker Lock { get; set; } = ResourceLocker.GetInstance();

    /// <summary>
    /// Raised by OnUpdateProgress after each transferred part. DeepClone clears it so a copy does
    /// not notify the original's subscribers.
    /// </summary>
    public event EventHandler<ProgressEventArgs>? ProgressEvent;

    protected DeviceBase() 
    {
    }

    /// <summary>
    /// Replaces any existing list with an empty one, so adjust entries already present are
    /// discarded.
    /// </summary>
    public virtual void InitAdjust()
    {
        Adjust = new List<IAdjust>();
    }

    // device implementation must be overwritten
    public abstract IMeasureData MeasureData { get; }

    public abstract string ProtocolName { get; }
    public abstract IDeviceIdentify Identify { get; set; }
    public abstract IDeviceCharacteristic Characteristic { get; }

    public abstract IMeasureData ReadMeasureData();
    /// <summary>
    /// Uses the instance Timing; subclasses implement the overload that takes explicit timing.
    /// </summary>
    public virtual async Task<IMeasureData> ReadMeasureDataAsync()
    {
        return await ReadMeasureDataAsync(Timing);
    }

    public abstract Task<IMeasureData> ReadMeasureDataAsync(IDeviceTiming timing);

    /// <summary>
    /// Falls back to a normal identify read; subclasses that can identify without measuring
    /// override this.
    /// </summary>
    public virtual async Task<string> ReadIdentifyWithoutMeasurementAsync()
    {
       return await ReadIdentifyAsync();
    }

    public virtual async Task<string> ReadIdentifyAsync()
    {
        return await ReadIdentifyAsync(Timing);
    }

    public abstract Task<string> ReadIdentifyAsync(IDeviceTiming timing);

    public abstract Task<string> UpdateFirmware(byte[] data);

    public abstract void ApplyMeasureData(IMeasureData measureData);

    /// <summary>
    /// Looks up a public property on the runtime type by name and returns its value. If the value
    /// is null, an instance is built with CreateInstance and stored back first, so later calls
    /// return the same object.
    /// </summary>
    public virtual T GetProperty<T>(string name)
    {
        var prop = GetType().GetProperty(name);
        if (prop == null)
        {
            throw new ApplicationException("Property " + name + " not found in " + GetType().Name);
        }

        // Instanz holen
        var obj = prop.GetValue(this);
        // A property that has no setter makes SetValue throw here instead of caching the new
        // object.
        if (obj == null)
        {
            // Instanz erzeugen
            obj = CreateInstance<T>(prop);
            prop.SetValue(this, obj);
        }

        if (obj == null)
        {
            throw new ApplicationException("Property " + name + " creation error");
        }

        // This is a direct cast, so a property whose value is not a T throws InvalidCastException.
        // GetOrCreatePropertyValue throws ApplicationException in that case instead.
        return (T)obj;
    }

    /// <summary>
    /// For a property whose type has generic arguments, works on that value's ReadObject property
    /// instead of on the property itself. Otherwise it behaves like a get-or-create on this device.
    /// </summary>
    public virtual T GetNestedProperty<T>(string propertyName)
    {
        var outerPropertyInfo = GetPropertyInfo(propertyName);

        var targetInstance = (object)this;
        var targetPropertyInfo = outerPropertyInfo;
        // The wrapper value is only read here, never created. If it is null, targetInstance
        // becomes null, no ReadObject property is found, and the ApplicationException below is
        // thrown.
        if (IsGenericType(outerPropertyInfo.PropertyType))
        {
            // Take the ReadObject to work on inside.
            targetInstance = GetPropertyValue(outerPropertyInfo, targetInstance);

            // ReadObject is looked up on the runtime type of the wrapper value, not on the
            // declared property type.
            var readObjectPropInfo = targetInstance?.GetType().GetProperty("ReadObject");
            if (readObjectPropInfo == null)
            {
                throw new ApplicationException("Property 'ReadObject' not found in " +
                                               outerPropertyInfo.PropertyType.Name);
            }

            targetPropertyInfo = readObjectPropInfo;
        }

        // Either ReadObject on the wrapper or the named property on this device, created and
        // stored if it is null.
        return GetOrCreatePropertyValue<T>(targetPropertyInfo, targetInstance);
    }


    private PropertyInfo GetPropertyInfo(string propertyName)
    {
        var propInfo = GetType().GetProperty(propertyName);
        return propInfo ??
               throw new ApplicationException("Property '" + propertyName + "' not found in " + GetType().Name);
    }

    /// <summary>
    /// True for constructed generic types such as Wrapper&lt;A&gt;; open definitions and
    /// non-generic types have no GenericTypeArguments.
    /// </summary>
    private static bool IsGenericType(Type type)
    {
        return type.GenericTypeArguments.Length > 0;
    }

    private object? GetPropertyValue(PropertyInfo propertyInfo, object? instance)
    {
        return propertyInfo.GetValue(instance);
    }

    /// <summary>
    /// Reads the property from parentInstance and, if it is null, creates and stores a new value.
    /// The result is then type-checked against T with "is", so a null or mismatched value raises
    /// ApplicationException.
    /// </summary>
    private T GetOrCreatePropertyValue<T>(PropertyInfo propertyInfo, object parentInstance)
    {
        var propertyValue = propertyInfo.GetValue(parentInstance);
        if (propertyValue == null)
        {
            propertyValue = CreateInstance<T>(propertyInfo);
            propertyInfo.SetValue(parentInstance, propertyValue);
        }

        T retVal;
        if(propertyValue is T)
        {
            //original generic type
             retVal = (T)propertyValue;
        }
        else
        {
            throw new ApplicationException("Property '" + propertyInfo.Name + "' creation error or type mismatch.");
        }
        return retVal;
    }

    /// <summary>
    /// Unlike GetProperty, this always builds a fresh instance and overwrites whatever the property
    /// held.
    /// </summary>
    public virtual T CreateProperty<T>(string name)
    {
        var prop = GetType().GetProperty(name);
        if (prop == null)
        {
            throw new ApplicationException("Property " + name + " not found in " + GetType().Name);
        }

        // Instanz holen
        var obj = CreateInstance<T>(prop);
        // The new object is stored before the null check, so the property is set even when the
        // check below throws.
        prop.SetValue(this, obj);
        if (obj == null)
        {
            throw new ApplicationException("Property " + name + " creation error");
        }

        return obj;
    }

    /// <summary>
    /// Builds a value for the property's declared type. For a generic type such as
    /// Wrapper&lt;A,B&gt;, it first creates new A() and new B() with their parameterless
    /// constructors. It then calls the Wrapper&lt;A,B&gt; constructor that takes those two objects
    /// in that order. Any type argument without a parameterless constructor raises an exception
    /// from Activator.
    /// </summary>
    private T CreateInstance<T>(PropertyInfo prop)
    {
        object obj;
        // A non-generic property type needs a public parameterless constructor instead.
        if (prop.PropertyType.GenericTypeArguments.Length > 0)
        {
            // Erzeuge den generischen Typ
            var genericType = prop.PropertyType;
            var arguments = new List<object>();
            foreach (var type in prop.PropertyType.GenericTypeArguments)
            {
                var argObj = Activator.CreateInstance(type);
                if (argObj == null)
                {
                    throw new ApplicationException(type.Name + " could not instantiate");
                }

                arguments.Add(argObj);
            }

            // Instanz des generischen Typs erzeugen
            obj = Activator.CreateInstance(genericType, arguments.ToArray())!;
        }
        else
        {
            obj = Activator.CreateInstance(prop.PropertyType)!;
        }

        if (obj == null)
        {
            throw new ApplicationException("Property " + prop.Name + " creation error");
        }

        return (T)obj;
    }


    /// <summary>
    /// Shallow copy: the copy shares Timing, PortDriver, Protocol, the Adjust list, the abort
    /// flag's current value and the event subscribers with this device.
    /// </summary>
    public IDevice Clone()
    {
        return (IDevice)MemberwiseClone();
    }

    /// <summary>
    /// Starts from a memberwise copy, then replaces Timing, PortDriver, Protocol and Adjust with
    /// new objects. Fields that subclasses add are still copied by reference unless an override
    /// handles them.
    /// </summary>
    public virtual IDevice DeepClone()
    {
        // Erstelle eine flache Kopie des Geräts
        var clonedDevice = (DeviceBase)MemberwiseClone();

        // Klone alle Referenzfeldtypen individuell

        if (Timing != null)
        {
            // Timing.GetClone decides how deep the timing copy goes.
            clonedDevice.Timing = Timing.GetClone();
        }

        if (PortDriver != null)
        {
            // Only the properties listed in ClonePortDriver carry over; other driver state gets
            // whatever the driver type's parameterless constructor sets.
            clonedDevice.PortDriver = ClonePortDriver(PortDriver);
        }

        if (Protocol != null)
        {
            clonedDevice.Protocol = CloneProtocol(Protocol);

            // CloneProtocol leaves the protocol's driver link unset, so it is pointed at the
            // cloned driver here. Without a driver, the cloned protocol keeps its constructor's
            // driver value.
            if (clonedDevice.PortDriver != null)
            {
                // and also here associate port driver
                clonedDevice.Protocol.PortDriver = clonedDevice.PortDriver;
            }
        }

        if (Adjust != null)
        {
            // Each cloned adjust entry gets the cloned device as its Driver, not the original.
            clonedDevice.Adjust = CloneAdjustList(Adjust, clonedDevice);
        }


        // Add necessary resets to the cloned device
        clonedDevice._Abort = false;

        // Clears the event on the copy only; the original keeps its subscribers.
        clonedDevice.ProgressEvent = null;

        return clonedDevice;
    }

    /// <summary>
    /// Creates a new driver of the same runtime type through its parameterless constructor and
    /// copies address, timeouts, receive trigger, terminator and settings onto it.
    /// </summary>
    private IPortDriver ClonePortDriver(IPortDriver original)
    {
        if (original == null) throw new ArgumentNullException(nameof(original));

        // Erstelle eine neue Instanz des ursprünglichen Treibertyps
        var clone = (IPortDriver?)Activator.CreateInstance(original.GetType());
        if (clone == null)
            throw new InvalidOperationException("Could not create instance of " + original.GetType().Name);

        // Kopiere alle relevanten Eigenschaften
        clone.Address = original.Address;
        clone.ReceiveTimeout1 = original.ReceiveTimeout1;
        clone.ReceiveTimeout2 = original.ReceiveTimeout2;
        clone.TimeoutOffset = original.TimeoutOffset;
        clone.ReceiveTrigger = original.ReceiveTrigger;
        clone.ReceiveTerminator = original.ReceiveTerminator;
        clone.Settings = original.Settings;

        return clone;
    }

    /// <summary>
    /// Only DeviceAddress is carried over; the driver link is set afterwards by DeepClone.
    /// </summary>
    private IProtocol CloneProtocol(IProtocol original)
    {
        if (original == null) throw new ArgumentNullException(nameof(original));

        // Erstelle eine neue Instanz des ursprünglichen Protokolltyps
        var clone = (IProtocol?)Activator.CreateInstance(original.GetType());
        if (clone == null)
            throw new InvalidOperationException("Could not create instance of " + original.GetType().Name);

        // Kopiere die DeviceAddress-Eigenschaft
        clone.DeviceAddress = original.DeviceAddress;

        // Der PortDriver wird nicht dupliziert, da er zyklisch ist und nach |Clone()| separat verlinkt werden muss.

        return clone;
    }

    /// <summary>
    /// Builds a new list of the same length. Each entry is a new instance of the original entry's
    /// runtime type with its counters, dates and statuses copied. FactoryAdjustRefs, UserAdjustRefs
    /// and Acquired must be non-null, since each one is cloned or enumerated.
    /// </summary>
    private List<IAdjust> CloneAdjustList(List<IAdjust> originalList, IDevice newDevice)
    {
        var clonedList = new List<IAdjust>(originalList.Count);
        foreach (var originalAdjust in originalList)
        {
            // Annahme: Jede IAdjust-Implementierung hat einen parameterlosen Konstruktor
            var clonedAdjust = (IAdjust?)Activator.CreateInstance(originalAdjust.GetType());
            if (clonedAdjust == null)
                throw new InvalidOperationException("Could not create instance of " + originalAdjust.GetType().Name);

            // Manuelles Kopieren der Eigenschaften (ähnlich wie in IAdjust.GetClone())
            clonedAdjust.Index = originalAdjust.Index;
            clonedAdjust.Status = originalAdjust.Status;
            clonedAdjust.FactoryAdjustCount = originalAdjust.FactoryAdjustCount;
            clonedAdjust.FactoryAdjustDate = originalAdjust.FactoryAdjustDate;
            // Array.Clone copies the float values, so editing the clone's reference arrays leaves
            // the original untouched.
            clonedAdjust.FactoryAdjustRefs = (float[])originalAdjust.FactoryAdjustRefs.Clone();
            clonedAdjust.UserAdjustCount = originalAdjust.UserAdjustCount;
            clonedAdjust.UserAdjustDate = originalAdjust.UserAdjustDate;
            clonedAdjust.UserAdjustRefs = (float[])originalAdjust.UserAdjustRefs.Clone();

            clonedAdjust.MaxAcquireCount = originalAdjust.MaxAcquireCount;
            clonedAdjust.AcquiredCount = originalAdjust.AcquiredCount;
            // New AcquiredItem objects are built, so the two lists share no items; Time, Reference
            // and Measured are copied as values.
            clonedAdjust.Acquired = originalAdjust.Acquired.Select(item => new AcquiredItem
                { Time = item.Time, Reference = item.Reference, Measured = item.Measured }).ToList();

            // Falls notwendig, das Device-Feld an das neue Gerät anpassen:
            clonedAdjust.Driver = newDevice;

            clonedList.Add(clonedAdjust);
        }

        return clonedList;
    }


    /// <summary>
    /// For a generic property type, returns its first type argument: Wrapper&lt;A,B&gt; gives A.
    /// Otherwise returns the property type itself.
    /// </summary>
    public virtual Type GetPropertyType(string name)
    {
        var prop = GetType().GetProperty(name);

        if (prop == null)
        {
            throw new ApplicationException("Property " + name + " not found in " + GetType().Name);
        }

        // return the generic type, if defined
        if (prop.PropertyType.GenericTypeArguments.Length > 0)
        {
            return prop.PropertyType.GenericTypeArguments[0];
        }
        
        return prop.PropertyType;
    }

    /// <summary>
    /// The null-conditional call means progress without subscribers is simply dropped; handlers run
    /// synchronously on the thread doing the transfer.
    /// </summary>
    protected void OnUpdateProgress(int progress, int maxValue)
    {
        ProgressEvent?.Invoke(this, new ProgressEventArgs(progress, maxValue));
    }

    /// <summary>
    /// Returns "OK" on success, or "Error N: message" for timeout, port and protocol failures and
    /// for a busy port. Other exceptions propagate, but the finally block still closes the driver
    /// and releases the lock.
    /// </summary>
    public virtual string Read(IReadable deviceData)
    {
        if (Protocol == null || PortDriver == null)
        {
            throw new ApplicationException("Protocol or PortDriver not initialized");
        }

        var result = "OK";
        var portName = GetPortName();
        var partIndex = 0;
        // If the lock is not granted within Timing.ResourceTimeout, nothing is sent and the driver
        // is not opened or closed.
        if (Lock.RequestResource(portName, Timing.ResourceTimeout))
        {
            try
            {
                // Inside the try block, so a failure while configuring the driver still reaches
                // the finally block that closes it and releases the lock.
                InitDriver();

                while (partIndex < deviceData.ReadPartsCount)
                {
                    deviceData.SetReadPart(partIndex);

                    Transceive(deviceData);

                    // An abort requested during a part takes effect only after that part and its
                    // retries finish. The PortException is caught below and returned as the abort
                    // error string.
                    if (_Abort)
                    {
                        throw new PortException(ErrorCode.Abort, "Read aborted");
                    }

                    // For multipart data the delay also follows the last part. For example, 3
                    // parts with a 50 ms delay add 150 ms.
                    if (deviceData.ReadPartsCount > 1 && Timing.MultipartDelay> 0)
                    {
                        Task.Delay(Timing.MultipartDelay).Wait();
                    }

                    partIndex++;
                    // Reports parts completed so far: with 3 parts the calls are (1,3), (2,3),
                    // (3,3).
                    OnUpdateProgress(partIndex, deviceData.ReadPartsCount);
                }

                // Set only when every part succeeds; a failed read leaves the previous timestamp.
                deviceData.LastRead = DateTime.UtcNow;
            }
            catch (TimeoutException e)
            {
                // Timeout exceptions carry no code of their own, so the Timeout enum value is
                // used.
                result = $"Error {(int)ErrorCode.Timeout}: {e.Message}";
            }
            catch (PortException e)
            {
                result = $"Error {(int)e.ResultCode}: {e.Message}";
            }
            catch (ProtocolException e)
            {
                result = $"Error {e.ResultCode}: {e.Message}";
            }
            finally
            {
                // Runs even on an unhandled exception, so the port lock is released on every path
                // once it has been acquired.
                CloseDriver();
                Lock.ReleaseResource(portName);
            }
        }
        else
        {
            // The lock is keyed by port name, but this message reports the driver address.
            result = $"Error {(int)ErrorCode.ResourceLocked}: Resource {PortDriver.Address} not available";
        }

        return result;
    }

    protected void InitDriver()
    {
        InitDriver(Timing);
    }

    /// <summary>
    /// Copies receive timeouts and PortSettings onto the driver, links Protocol to it, and clears
    /// the abort flag. An abort requested before a transfer starts is therefore discarded.
    /// </summary>
    protected void InitDriver(IDeviceTiming timing)
    {
        PortDriver.ReceiveTimeout1 = timing.ReceiveTimeout1;
        PortDriver.ReceiveTimeout2 = timing.ReceiveTimeout2;
        PortDriver.Settings = PortSettings;
        Protocol.PortDriver = PortDriver;
        _Abort = false;
    }

    protected void CloseDriver()
    {
        PortDriver.Close(Timing.CloseDelay);
    }

    /// <summary>
    /// Makes Timing.Retries + 1 attempts in total. With Retries = 2, a failing call runs three
    /// times with RetryDelay between attempts, then rethrows the last exception. Success sets retry
    /// to 0, so the post-decrement test fails and the loop ends. Retries of 0 or less means one
    /// attempt.
    /// </summary>
    private void Transceive(IReadable deviceData)
    {
        var retry = Timing.Retries;
        do
        {
            try
            {
                Protocol.Transceive(deviceData);

                retry = 0;
            }
            catch (Exception e)
            {
                if (retry > 0)
                {
                    Task.Delay(Timing.RetryDelay).Wait();
                }
                else
                {
                    throw;
                }
            }
        } while (retry-- > 0);
    }
    
    /*Async*/

    public virtual async Task<string> ReadAsync(IReadable deviceData)
    {
        return await ReadAsync(deviceData, Timing);
    }

    /// <summary>
    /// Lock timeout, receive timeouts, retry count and multipart delay come from the timing
    /// argument. The retry delay in TransceiveAsync and the close delay in CloseDriver are read
    /// from the Timing property.
    /// </summary>
    public virtual async Task<string> ReadAsync(IReadable deviceData, IDeviceTiming timing)
    {
        if (Protocol == null || PortDriver == null)
        {
            throw new ApplicationException("Protocol or PortDriver not initialized");
        }

        string result = "OK";
        var portName = GetPortName();
        var partIndex = 0;
        if(await Lock.RequestResourceAsync(portName, timing.ResourceTimeout))
        {
            try
            {
                InitDriver(timing);

                while (partIndex < deviceData.ReadPartsCount)
                {
                    deviceData.SetReadPart(partIndex);

                    // The retry count is passed in, so attempts follow timing.Retries + 1 as
                    // traced in the synchronous Transceive.
                    await TransceiveAsync(deviceData, timing.Retries);

                    if (_Abort)
                    {
                        throw new PortException(ErrorCode.Abort, "Read aborted");
                    }

                    if (deviceData.ReadPartsCount > 1 && timing.MultipartDelay > 0)
                    {
                        await Task.Delay(timing.MultipartDelay);
                    }

                    partIndex++;
                    OnUpdateProgress(partIndex, deviceData.ReadPartsCount);
                }

                deviceData.LastRead = DateTime.UtcNow;
            }
            catch (TimeoutException e)
            {
                result = $"Error {(int)ErrorCode.Timeout}: {e.Message}";
            }
            catch (PortException e)
            {
                result = $"Error {(int)e.ResultCode}: {e.Message}";
            }
            catch (ProtocolException e)
            {
                result = $"Error {e.ResultCode}: {e.Message}";
            }
            finally
            {
                CloseDriver();
                Lock.ReleaseResource(portName);
            }
        }
        else
        {
            result = $"Error {(int)ErrorCode.ResourceLocked}: Resource {PortDriver.Address} not available";
        }

        return result;
    }


    /// <summary>
    /// The same retry loop as the synchronous version, with the count taken from the parameter;
    /// RetryDelay still comes from Timing.
    /// </summary>
    protected async Task TransceiveAsync(IReadable deviceData, int retry)
    {
        do
        {
            try
            {
                await Protocol.TransceiveAsync(deviceData);

                retry = 0;
            }
            catch (Exception e)
            {
                if (retry > 0)
                {
                    await Task.Delay(Timing.RetryDelay);
                }
                else
                {
                    throw;
                }
            }
        } while (retry-- > 0);
    }

    /// <summary>
    /// Only sets the flag; the running transfer stops after its current part completes.
    /// </summary>
    public void AbortTransceive()
    {
        _Abort = true;
    }

    /// <summary>
    /// Mirrors Read for IWriteable data and returns the same "OK" or "Error N: message" strings.
    /// </summary>
    public virtual string Write(IWriteable deviceData)
    {
        if (Protocol == null || PortDriver == null)
        {
            throw new ApplicationException("Protocol or PortDriver not initialized");
        }

        var partIndex = 0;
        var result = "OK";
        var portName = GetPortName();
        if (Lock.RequestResource(portName, Timing.ResourceTimeout))
        {
            try
            {
                InitDriver();

                while (partIndex < deviceData.WritePartsCount)
                {
                    // Before each part, the driver's TimeoutOffset is set from that part. Read
                    // does not change it, so the value left by a write's last part stays on the
                    // driver.
                    deviceData.SetWritePart(partIndex);

                    //adapt possible increase of timeout
                    PortDriver.TimeoutOffset = deviceData.GetTimeoutOffset();

                    Transceive(deviceData);

                    if (_Abort)
                    {
                        throw new PortException(ErrorCode.Abort, "Write aborted");
                    }

                    if (deviceData.WritePartsCount > 1 && Timing.MultipartDelay > 0)
                    {
                        Task.Delay(Timing.MultipartDelay).Wait();
                    }

                    partIndex++;
                    OnUpdateProgress(partIndex, deviceData.WritePartsCount);
                }

                // Set only after every part has been written.
                deviceData.LastWrite = DateTime.UtcNow;
            }
            catch (TimeoutException e)
            {
                result = $"Error {(int)ErrorCode.Timeout}: {e.Message}";
            }
            catch (PortException e)
            {
                result = $"Error {(int)e.ResultCode}: {e.Message}";
            }
            catch (ProtocolException e)
            {
                result = $"Error {e.ResultCode}: {e.Message}";
            }
            finally
            {
                CloseDriver();
                Lock.ReleaseResource(portName);
            }
        }
        else
        {
            result = $"Error {(int)ErrorCode.ResourceLocked}: Resource {PortDriver.Address} not available";
        }

        return result;
    }

    /// <summary>
    /// Same attempt counting as the read Transceive: Timing.Retries + 1 attempts in total, with the
    /// last exception rethrown.
    /// </summary>
    private void Transceive(IWriteable deviceData)
    {
        var retry = Timing.Retries;
        do
        {
            try
            {
                Protocol.Transceive(deviceData);

                retry = 0;
            }
            catch (Exception e)
            {
                if (retry > 0)
                {
                    Task.Delay(Timing.RetryDelay).Wait();
                }
                else
                {
                    throw;
                }
            }
        } while (retry-- > 0);
    }

    /// <summary>
    /// Uses the instance Timing throughout; there is no overload with explicit timing.
    /// </summary>
    public virtual async Task<string> WriteAsync(IWriteable deviceData)
    {
        if (Protocol == null || PortDriver == null)
        {
            throw new ApplicationException("Protocol or PortDriver not initialized");
        }

        var partIndex = 0;
        string result = "OK";
        var portName = GetPortName();

        if (await Lock.RequestResourceAsync(portName, Timing.ResourceTimeout))
        {
            try
            {
                InitDriver();

                while (partIndex < deviceData.WritePartsCount)
                {
                    deviceData.SetWritePart(partIndex);

                    //adapt possible increase of timeout
                    PortDriver.TimeoutOffset = deviceData.GetTimeoutOffset();

                    await TransceiveAsync(deviceData);

                    if (_Abort)
                    {
                        throw new PortException(ErrorCode.Abort, "Write aborted");
                    }

                    if (deviceData.WritePartsCount > 1 && Timing.MultipartDelay > 0)
                    {
                        await Task.Delay(Timing.MultipartDelay);
                    }

                    partIndex++;
                    OnUpdateProgress(partIndex, deviceData.WritePartsCount);
                }

                deviceData.LastWrite = DateTime.UtcNow;
            }
            catch (TimeoutException e)
            {
                result = $"Error {(int)ErrorCode.Timeout}: {e.Message}";
            }
            catch (PortException e)
            {
                result = $"Error {(int)e.ResultCode}: {e.Message}";
            }
            catch (ProtocolException e)
            {
                result = $"Error {e.ResultCode}: {e.Message}";
            }
            finally
            {
                CloseDriver();
                Lock.ReleaseResource(portName);
            }
        }
        else
        {
            result = $"Error {(int)ErrorCode.ResourceLocked}: Resource {PortDriver.Address} not available";
        }

        return result;
    }

    /// <summary>
    /// Successful transaction sets retry to 0, so the post-decrement loop test stops; attempts
    /// total Timing.Retries + 1.
    /// </summary>
    protected async Task TransceiveAsync(IWriteable deviceData)
    {
        var retry = Timing.Retries;
        do
        {
            try
            {
                await Protocol.TransceiveAsync(deviceData);

                // Erfolg – Transaktion fehlerfrei
                retry = 0;
            }
            catch (Exception e)
            {
                if (retry > 0)
                {
                    // Warte eine festgelegte Zeit, bevor ein erneuter Versuch gestartet wird.
                    await Task.Delay(Timing.RetryDelay);
                }
                else
                {
                    // Letzter Versuch fehlgeschlagen: Weiterwerfen, sodass der Aufrufer informiert wird.
                    throw;
                }
            }
        } while (retry-- > 0);
    }

    /// <summary>
    /// Both Protocol and PortDriver must be set, even though only the driver address is returned.
    /// </summary>
    public string GetAddress()
    {
        if (Protocol == null || PortDriver == null)
        {
            throw new ApplicationException("Protocol or PortDriver not initialized");
        }
        return PortDriver.Address;
    }

    /// <summary>
    /// This name is the key for the resource lock in Read and Write, so it is validated before any
    /// locking happens.
    /// </summary>
    public string GetPortName()
    {
        if (PortDriver == null)
        {
            throw new ApplicationException("PortDriver not initialized");
        }

        if (!IsValidPortName(PortDriver.PortName))
        {
            throw new ApplicationException("PortName invalid: "+ PortDriver.PortName);
        }
        return PortDriver.PortName;
    }

    /// <summary>
    /// Rejects names ending in three question marks; for example "COM???" fails and "COM3" passes.
    /// </summary>
    public static bool IsValidPortName(string portName)
    {
        return !(portName.EndsWith("???"));
    }


    /*Device specific */
    public virtual async Task<string> WriteAsync(IWriteable deviceData, string password)
    {
        // The base implementation ignores the password.
        return await WriteAsync(deviceData);
    }

    /// <summary>
    /// These setters are not async, so the NotSupportedException is thrown at the call itself, not
    /// stored in a returned task.
    /// </summary>
    public virtual Task<string> SetDeviceProtectionAsync(bool status, string password)
    {
        throw new NotSupportedException("SetDeviceProtection not supported");
    }

    /// <summary>
    /// Returns a completed task holding false, not null, when a device does not override it.
    /// </summary>
    public virtual Task<bool?> GetDeviceProtectionAsync()
    {
        return Task.FromResult<bool?>(false);
    }

    public virtual int GetRs485Address()
    {
        return 0;
    }

    public virtual Task<string> SetRs485AddressAsync(int address)
    {
        throw new NotSupportedException("SetRs485Address not supported");
    }

    public virtual Task<string> SwitchRelaisAsync(int index, bool state)
    {
        throw new NotSupportedException("SwitchRelais not supported");
    }
    public virtual Task<string> SetSwitchLockAsync(bool status, string password)
    {
        throw new NotSupportedException("SetSwitchLock not supported");
    }

    public virtual Task<bool?> GetSwitchLockAsync()
    {
        return Task.FromResult<bool?>(false);
    }
    
    public virtual Task<bool?> GetMaintenanceModeAsync()
    {
        return Task.FromResult<bool?>(false);
    }

    public virtual Task<string> SetMaintenanceModeAsync(bool status)
    {
        throw new NotSupportedException("SetMaintenanceMode not supported");
    }

    /// <summary>
    /// Accepts every enum value unless a device overrides it.
    /// </summary>
    public virtual bool IsEnumValueSupported(Type enumType, string enumValueName)
    {
        return true;
    }

    /// <summary>
    /// Returns an empty collection, so there are no extra attributes for any property by default.
    /// </summary>
    public virtual IEnumerable<Attribute> GetAdditionalPropertyAttributes(string propertyName, object? propertyData = null) => [];
}
