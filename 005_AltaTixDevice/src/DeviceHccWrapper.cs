/*
 * Wraps a device property object so its requests go out as ASCII frames addressed to a numbered
 * probe, in a read-write, a read-only and a write-only form. Each form writes a probe id
 * character, a semicolon, the wrapped object's own command bytes and a space, then lets the
 * wrapped object append its parameters or data. Replies and part selection pass straight through
 * to the wrapped object. ProbeNumber and ReceiveTimeout should be set before serializing, because
 * both feed the probe id character.
 */
using System.IO;
using System.Text;

using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    /// <summary>
    /// Read-write form: part counts and reply parsing come from the wrapped object, and this class
    /// only adds the probe-addressed header in front of each request.
    /// </summary>
    public class DeviceHccWrapper<T> : PropertyBase where T : IReadable, IWriteable
    {
        /// <summary>
        /// The single wrapped object, exposed both as ReadObject and as WriteObject.
        /// </summary>
        private readonly T _IxlaViaObject;

        public override object ReadObject { get => _IxlaViaObject; }
        public override object WriteObject { get => _IxlaViaObject; }

        public override int WritePartsCount
        {
            get
            {
                return _IxlaViaObject.WritePartsCount;
            }
        }

        public override int ReadPartsCount
        {
            get
            {
                return _IxlaViaObject.ReadPartsCount;
            }
        }

        /// <summary>
        /// The wrapper reports HCC as its own command, but the frame it builds carries the wrapped
        /// object's command after the probe id.
        /// </summary>
        public override byte[] ReadCommand => Encoding.UTF8.GetBytes("HCC");
        public override byte[] WriteCommand => Encoding.UTF8.GetBytes("HCC");

        /// <summary>
        /// Probe index that GetProbeId turns into the id character.
        /// </summary>
        public int ProbeNumber { get; set; }
        /// <summary>
        /// Besides being returned as the timeout offset, this value picks the character range that
        /// GetProbeId counts from.
        /// </summary>
        public int ReceiveTimeout { get; set; }

        public DeviceHccWrapper(T ixlaViaObject)
        {
            _IxlaViaObject = ixlaViaObject;
        }

        public override int GetTimeoutOffset()
        {
            return ReceiveTimeout;
        }

        /// <summary>
        /// Maps ProbeNumber to one ASCII character by plain addition with no range check. At
        /// ReceiveTimeout 1000 or less it counts from '0', above that from 'A'. Example:
        /// ProbeNumber 3 gives '3' at 500 but 'D' at 2000, so raising the timeout changes how the
        /// same probe is addressed.
        /// </summary>
        private char GetProbeId()
        {
            if (ReceiveTimeout <= 1000)
            {
                return (char)(ProbeNumber + 48); //'0' .. '9'
            }
            else
            {
                return (char)(ProbeNumber + 65); //'A' .. Z'
            }
        }

        public override void SetReadPart(int index)
        {
            _IxlaViaObject.SetReadPart(index);
        }

        /// <summary>
        /// Builds the read request as id, ';', inner command, ' ', inner parameters, so probe 2 at
        /// a short timeout starts with "2;". The order of these writes is the frame layout.
        /// </summary>
        public override void SerializeReadParameter(MemoryStream data)
        {
            StreamExtensions.Write(data, GetProbeId());
            StreamExtensions.Write(data, ';');

            data.Write(_IxlaViaObject.ReadCommand);

            StreamExtensions.Write(data, ' ');

            // serialize command data 
            _IxlaViaObject.SerializeReadParameter(data);
        }

        public override void SetWritePart(int index)
        {
            _IxlaViaObject.SetWritePart(index);
        }

        /// <summary>
        /// Reply bytes reach the wrapped object unchanged, and no header is stripped here.
        /// </summary>
        public override void DeSerialize(MemoryStream data)
        {
            _IxlaViaObject.DeSerialize(data);
        }

        /// <summary>
        /// Uses the same header as the read request, with the wrapped object's write command and
        /// its serialized data as the body.
        /// </summary>
        public override void Serialize(MemoryStream data)
        {
            StreamExtensions.Write(data, GetProbeId());
            StreamExtensions.Write(data, ';');

            data.Write(_IxlaViaObject.WriteCommand);

            StreamExtensions.Write(data, ' ');

            _IxlaViaObject.Serialize(data);
        }
    }

    /// <summary>
    /// Read-only form with the same header. It does not override GetTimeoutOffset, so
    /// ReceiveTimeout here only affects the probe id.
    /// </summary>
    public class ReadOnlyHccWrapper<T> : ReadOnlyPropertyBase where T : IReadable
    {
        private readonly T _IxlaViaObject;

        public override object ReadObject { get => _IxlaViaObject; }

        public override int ReadPartsCount
        {
            get
            {
                return _IxlaViaObject.ReadPartsCount;
            }
        }

        public override byte[] ReadCommand => Encoding.UTF8.GetBytes("HCC");

        public int ProbeNumber { get; set; }
        public int ReceiveTimeout { get; set; }

        public ReadOnlyHccWrapper(T ixlaViaObject)
        {
            _IxlaViaObject = ixlaViaObject;
        }

        private char GetProbeId()
        {
            if (ReceiveTimeout <= 1000)
            {
                return (char)(ProbeNumber + 48); //'0' .. '9'
            }
            else
            {
                return (char)(ProbeNumber + 65); //'A' .. Z'
            }
        }

        public override void SetReadPart(int index)
        {
            _IxlaViaObject.SetReadPart(index);
        }

        public override void SerializeReadParameter(MemoryStream data)
        {
            StreamExtensions.Write(data, GetProbeId());
            StreamExtensions.Write(data, ';');

            data.Write(_IxlaViaObject.ReadCommand);

            StreamExtensions.Write(data, ' ');

            // serialize command data 
            _IxlaViaObject.SerializeReadParameter(data);
        }

        public override void DeSerialize(MemoryStream data)
        {
            _IxlaViaObject.DeSerialize(data);
        }
    }

    /// <summary>
    /// Write-only form. Its header matches the read-write form's write frame, and ReceiveTimeout
    /// also serves as the timeout offset.
    /// </summary>
    public class WriteOnlyHccWrapper<T> : WriteOnlyPropertyBase where T : IWriteable
    {
        private readonly T _IxlaViaObject;

        public override object WriteObject { get => _IxlaViaObject; }

        public override int WritePartsCount
        {
            get
            {
                return _IxlaViaObject.WritePartsCount;
            }
        }

        public override byte[] WriteCommand => Encoding.UTF8.GetBytes("HCC");

        public int ProbeNumber { get; set; }
        public int ReceiveTimeout { get; set; }

        public WriteOnlyHccWrapper(T ixlaViaObject)
        {
            _IxlaViaObject = ixlaViaObject;
        }

        public override int GetTimeoutOffset()
        {
            return ReceiveTimeout;
        }

        private char GetProbeId()
        {
            if (ReceiveTimeout <= 1000)
            {
                return (char)(ProbeNumber + 48); //'0' .. '9'
            }
            else
            {
                return (char)(ProbeNumber + 65); //'A' .. Z'
            }
        }

        public override void SetWritePart(int index)
        {
            _IxlaViaObject.SetWritePart(index);
        }

        public override void Serialize(MemoryStream data)
        {
            StreamExtensions.Write(data, GetProbeId());
            StreamExtensions.Write(data, ';');

            data.Write(_IxlaViaObject.WriteCommand);

            StreamExtensions.Write(data, ' ');

            _IxlaViaObject.Serialize(data);
        }
    }
}
