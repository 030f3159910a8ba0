// Stand-in for the device API's environment and measurement (Seldavik.Api.Common): scans and
// connects the simulated devices of Simulation.cs and measures their signals in process.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;
using Seldavik.Api.Common.Entities;
using Seldavik.Api.Common.Entities.ConnectionInfos;
using Seldavik.Api.Common.Entities.Problems;
using Seldavik.Api.Common.Entities.Signals;
using Seldavik.Api.Common.Enums;
using Seldavik.Api.Common.Exceptions;
using Seldavik.Api.Common.Messaging;

namespace Seldavik.Api.Common
{
    public sealed class DaqEnvironment : IDisposable
    {
        private static readonly DaqEnvironment Instance = new DaqEnvironment();

        public static DaqEnvironment GetInstance()
        {
            return Instance;
        }

        public double Overflow { get; set; }

        public List<string> GetVersionInfos()
        {
            return new List<string> { "Seldavik.Api stand-in " + typeof(DaqEnvironment).Assembly.GetName().Version };
        }

        public List<string> GetAvailableDeviceFamilyNames()
        {
            return new List<string> { "QuantumX", "PMX", "MGCplus" };
        }

        public List<Device> Scan(string familyName)
        {
            return Scan(new List<string> { familyName });
        }

        public List<Device> Scan(List<string> familyNames)
        {
            var found = new List<Device>();
            foreach (var simulation in SimulatedDevice.All.Where(d => familyNames.Any(f => string.Equals(f, d.Settings.Family, StringComparison.OrdinalIgnoreCase))))
            {
                var device = simulation.CreateDevice();
                simulation.Fill(device);
                found.Add(device);
            }
            return found;
        }

        /// <summary>
        /// Succeeds for a simulated device of the device's family at its IP address (and port,
        /// where several share the address).
        /// </summary>
        public bool Connect(Device device, out List<Problem> problems)
        {
            problems = new List<Problem>();
            var address = (EthernetConnectionInfo)device.ConnectionInfo;
            var candidates = SimulatedDevice.All.Where(d => d.Settings.IpAddress == address.IpAddress
                && string.Equals(d.Settings.Family, device.FamilyName, StringComparison.OrdinalIgnoreCase)).ToList();
            var simulation = candidates.Count > 1 ? candidates.FirstOrDefault(d => d.Settings.Port == address.Port) : candidates.FirstOrDefault();
            if (simulation == null)
            {
                problems.Add(new Error("Failed to connect to " + address.IpAddress));
                return false;
            }
            simulation.Fill(device);
            device.IsConnected = true;
            MessageBroker.Raise(true, device);
            return true;
        }

        public void Disconnect(Device device)
        {
            device.IsConnected = false;
            MessageBroker.Raise(false, device);
        }

        public void Dispose()
        {
        }
    }

    /// <summary>
    /// A continuous measurement: each FillMeasurementValues hands every signal the samples due
    /// since the last call at its sample rate.
    /// </summary>
    public sealed class DaqMeasurement : IDisposable
    {
        private readonly List<KeyValuePair<Device, Signal>> _signals = new List<KeyValuePair<Device, Signal>>();
        private readonly Dictionary<Signal, long> _delivered = new Dictionary<Signal, long>();
        private bool _prepared;
        private double _start = -1;

        public void PrepareDaq(int bufferSize, int timeout, int blockSize, bool a, bool b, int c, bool d)
        {
            _prepared = true;
        }

        public void AddSignals(Device device, List<Signal> signals)
        {
            _signals.AddRange(signals.Select(s => new KeyValuePair<Device, Signal>(device, s)));
        }

        public List<DataAcquisitionMode> GetPossibleDataAcquisitionModes()
        {
            return _prepared && _signals.Count > 0 ? new List<DataAcquisitionMode> { DataAcquisitionMode.Buffered } : new List<DataAcquisitionMode>();
        }

        public void StartDaq(DataAcquisitionMode mode, int timeout)
        {
            if (!GetPossibleDataAcquisitionModes().Contains(mode) || _signals.Any(s => !s.Key.IsConnected))
            {
                throw new DaqException("Measurement can not be started in mode " + mode);
            }
            _start = SimulatedDevice.Now;
            _delivered.Clear();
        }

        public void FillMeasurementValues(bool wait)
        {
            if (_start < 0)
            {
                throw new DaqException("Measurement is not running");
            }
            double now = SimulatedDevice.Now;
            foreach (var pair in _signals)
            {
                var signal = pair.Value;
                double rate = (double)signal.SampleRate;
                long due = (long)Math.Floor((now - _start) * rate);
                long done;
                _delivered.TryGetValue(signal, out done);
                var values = new double[due - done];
                for (long k = 0; k < values.Length; k++)
                {
                    values[k] = pair.Key.Simulation.Value(signal, _start + (done + k) / rate);
                }
                signal.ContinuousMeasurementValues.Values = values;
                signal.ContinuousMeasurementValues.UpdatedValueCount = values.Length;
                _delivered[signal] = due;
            }
        }

        public void StopDaq()
        {
            _start = -1;
        }

        public void Dispose()
        {
            _signals.Clear();
        }
    }

    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public sealed class IgnoreInTmsAttribute : Attribute
    {
    }

    /// <summary>
    /// Leaves out of the JSON every member that carries T.
    /// </summary>
    public class AttributeContractResolver<T> : DefaultContractResolver where T : Attribute
    {
        protected override JsonProperty CreateProperty(MemberInfo member, MemberSerialization memberSerialization)
        {
            var property = base.CreateProperty(member, memberSerialization);
            if (member.GetCustomAttribute<T>() != null)
            {
                property.Ignored = true;
            }
            return property;
        }
    }
}

namespace Seldavik.Api.Common.Exceptions
{
    public class DaqException : Exception
    {
        public DaqException(string message) : base(message) { }
    }
}

namespace Seldavik.Api.Common.Messaging
{
    public class DeviceEventArgs : EventArgs
    {
        public Device Device { get; set; }
    }

    public static class MessageBroker
    {
        public static event EventHandler<DeviceEventArgs> DeviceConnected;
        public static event EventHandler<DeviceEventArgs> DeviceDisconnected;

        internal static void Raise(bool connected, Device device)
        {
            (connected ? DeviceConnected : DeviceDisconnected)?.Invoke(null, new DeviceEventArgs { Device = device });
        }
    }
}
