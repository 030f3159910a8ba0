// Stand-in for the device API's entities (Seldavik.Api.Common.Entities.*): plain settings objects
// that the simulated devices of Simulation.cs read and fill. Only the members the callers use.
using System.Collections.Generic;
using System.Linq;
using Seldavik.Api.Common.Entities.Channels;
using Seldavik.Api.Common.Entities.ConnectionInfos;
using Seldavik.Api.Common.Entities.Connectors;
using Seldavik.Api.Common.Entities.Filters;
using Seldavik.Api.Common.Entities.Problems;
using Seldavik.Api.Common.Entities.Signals;
using Seldavik.Api.Common.Entities.Values;
using Seldavik.Api.Common.Enums;
using Seldavik.Api.SensorDB.Entities;

namespace Seldavik.Api.Common.Entities
{
    /// <summary>
    /// A device of one family. Connect fills it from the simulated device with the same address;
    /// the Assign…, Write…, Set… calls hand settings back to that simulated device.
    /// </summary>
    public abstract class Device
    {
        protected Device(string familyName, string ipAddress, int port)
        {
            FamilyName = familyName;
            ConnectionInfo = new EthernetConnectionInfo { IpAddress = ipAddress, Port = port };
        }

        public string Name { get; set; }
        public string SerialNo { get; set; }
        public string FamilyName { get; }
        public string FirmwareVersion { get; set; }
        public string HardwareVersion { get; set; }
        public string Model { get; set; }
        public ConnectionInfo ConnectionInfo { get; }
        public List<Connector> Connectors { get; internal set; } = new List<Connector>();
        public bool IsConnected { get; internal set; }

        internal SimulatedDevice Simulation;

        public bool AssignConnector(Connector connector, out List<Problem> problems)
        {
            problems = new List<Problem>();
            int index = Connectors.IndexOf(connector);
            if (Check(problems) && index >= 0)
            {
                foreach (var channel in connector.Channels)
                {
                    Validate(channel, problems);
                }
                if (!problems.HasError())
                {
                    Simulation.Store(this, index);
                }
                else
                {
                    // A refused connector keeps measuring as the device had it.
                    SimulatedDevice.Link(this);
                }
            }
            return !problems.HasError();
        }

        public bool AssignChannel(Channel channel, out List<Problem> problems)
        {
            problems = new List<Problem>();
            int index = IndexOf(channel);
            if (Check(problems) && index >= 0)
            {
                Validate(channel, problems);
                if (!problems.HasError())
                {
                    Simulation.Store(this, index);
                }
            }
            return !problems.HasError();
        }

        public bool AssignSensor(Channel channel, out List<Problem> problems)
        {
            return AssignChannel(channel, out problems);
        }

        public bool AssignSignal(Signal signal, out List<Problem> problems)
        {
            var channel = Connectors.SelectMany(c => c.Channels).FirstOrDefault(c => c.Signals.Contains(signal));
            if (channel == null)
            {
                problems = new List<Problem> { new Error("Signal " + signal.Name + " is not a signal of " + Name) };
                return false;
            }
            return AssignChannel(channel, out problems);
        }

        public List<decimal> GetSupportedSampleRates(Signal signal, bool forMeasurement)
        {
            return Simulation?.Settings.SampleRates.ToList() ?? new List<decimal>();
        }

        /// <summary>
        /// One filter for each type and cutoff frequency the device offers.
        /// </summary>
        public List<Filter> GetSupportedFilters(Signal signal)
        {
            return Simulation.Settings.Filters.SelectMany(f => f.Value.Select(frequency => Filter.Create(f.Key, frequency))).ToList();
        }

        public void WriteTeds(Connector connector, out List<Problem> problems, Sensor sensor, object teds, object options)
        {
            problems = new List<Problem>();
            int index = Connectors.IndexOf(connector);
            if (Check(problems) && index >= 0)
            {
                Simulation.Teds[index] = sensor;
            }
        }

        /// <summary>
        /// The sensor written to the connector's TEDS, or null.
        /// </summary>
        public Sensor ReadTeds(Connector connector, out List<Problem> problems)
        {
            problems = new List<Problem>();
            int index = Connectors.IndexOf(connector);
            Sensor sensor = null;
            if (Check(problems) && !Simulation.Teds.TryGetValue(index, out sensor))
            {
                problems.Add(new Warning("No TEDS on connector " + (index + 1)));
            }
            return sensor;
        }

        public void SetZeroBalance(Channel channel, out List<Problem> problems, int timeout)
        {
            problems = new List<Problem>();
            if (Check(problems))
            {
                if (channel is AnalogInChannel && channel.Signals.Count > 0)
                {
                    var signal = channel.Signals[0];
                    Simulation.ZeroOffsets[signal.Key] = Simulation.Value(signal, SimulatedDevice.Now) + Simulation.ZeroOffset(signal);
                }
                else
                {
                    problems.Add(new Error("Zero balance is not supported by channel " + channel.Name));
                }
            }
        }

        public void SetAnalogOut(AnalogOutSignal signal, decimal value)
        {
            Simulation.Outputs[signal.Key] = (double)value;
        }

        public void SetDigitalIO(DigitalSignal signal, DigitalValueType value)
        {
            Simulation.Outputs[signal.Key] = (double)value;
        }

        public void ReadSingleMeasurementValueOfAllSignals()
        {
            double now = SimulatedDevice.Now;
            foreach (var signal in Connectors.SelectMany(c => c.Channels).SelectMany(c => c.Signals))
            {
                signal.SingleValue.Value = Simulation.Value(signal, now);
            }
        }

        private int IndexOf(Channel channel)
        {
            return Connectors.FindIndex(c => c.Channels.Contains(channel));
        }

        private bool Check(List<Problem> problems)
        {
            if (!IsConnected)
            {
                problems.Add(new Error("Device " + Name + " is not connected"));
            }
            return IsConnected;
        }

        /// <summary>
        /// Sample rates, filters and names the simulated device does not offer are problems.
        /// </summary>
        private void Validate(Channel channel, List<Problem> problems)
        {
            if (string.IsNullOrWhiteSpace(channel.Name))
            {
                problems.Add(new Error("A channel needs a name"));
            }
            foreach (var signal in channel.Signals)
            {
                var rates = Simulation.Settings.SampleRates;
                if (signal.SampleRate > 0 && !rates.Contains(signal.SampleRate))
                {
                    var best = rates.OrderBy(r => System.Math.Abs(r - signal.SampleRate)).First();
                    problems.Add(new Warning(string.Format("Sample rate {0} Hz is not supported, {1} Hz is used", signal.SampleRate, best)));
                    signal.SampleRate = best;
                }
                if (signal.Filter != null && !(signal.Filter is NoFilter))
                {
                    if (!Simulation.Settings.FilterFrequencies(signal.Filter).Contains(signal.Filter.CutOffFrequency))
                    {
                        problems.Add(new Error(string.Format("{0} at {1} Hz is not supported", signal.Filter.GetType().Name, signal.Filter.CutOffFrequency)));
                    }
                    else if (signal.SampleRate > 0 && signal.Filter.CutOffFrequency > signal.SampleRate / 2)
                    {
                        problems.Add(new Warning("The frequency of the filter is higher than half the sample rate"));
                    }
                }
            }
        }
    }
}

namespace Seldavik.Api.Common.Entities.ConnectionInfos
{
    public abstract class ConnectionInfo
    {
    }

    public class EthernetConnectionInfo : ConnectionInfo
    {
        public string IpAddress { get; set; }
        public int Port { get; set; }
    }
}

namespace Seldavik.Api.Common.Entities.Problems
{
    public abstract class Problem
    {
        protected Problem(string message)
        {
            Message = message;
        }

        public string Message { get; }
    }

    public class Error : Problem
    {
        public Error(string message) : base(message) { }
    }

    public class Warning : Problem
    {
        public Warning(string message) : base(message) { }
    }

    public static class ProblemExtensions
    {
        public static bool HasError(this List<Problem> problems)
        {
            return problems.Any(p => p is Error);
        }
    }
}

namespace Seldavik.Api.Common.Entities.Connectors
{
    public class Connector
    {
        public string Name { get; set; }
        public List<Channel> Channels { get; set; } = new List<Channel>();
    }

    public class AnalogInConnector : Connector { }
}

namespace Seldavik.Api.Common.Entities.Channels
{
    public abstract class Channel
    {
        public string Name { get; set; }
        public List<Signal> Signals { get; set; } = new List<Signal>();
    }

    public class AnalogInChannel : Channel
    {
        public Sensor Sensor { get; set; }
    }

    public class AnalogOutChannel : Channel { }

    public class DigitalInChannel : Channel { }

    public class DigitalOutChannel : Channel { }

    public class CanInChannel : Channel { }
}

namespace Seldavik.Api.Common.Entities.Signals
{
    public abstract class Signal
    {
        public string Name { get; set; }
        public string Unit { get; set; }
        public decimal SampleRate { get; set; }
        public Filter Filter { get; set; }
        public bool AutoFilter { get; set; }

        [IgnoreInTms]
        public MeasurementValuesBase<double> ContinuousMeasurementValues { get; } = new MeasurementValuesBase<double>();

        [IgnoreInTms]
        internal MeasurementValueBase<double> SingleValue { get; } = new MeasurementValueBase<double>();

        /// <summary>
        /// Where the signal sits on its simulated device: "connector/channel/signal".
        /// </summary>
        internal string Key;

        public MeasurementValueBase<double> GetSingleMeasurementValue()
        {
            return SingleValue;
        }
    }

    public class AnalogInSignal : Signal { }

    public class AnalogOutSignal : Signal { }

    public class DigitalSignal : Signal { }

    public class CanSignal : Signal { }
}

namespace Seldavik.Api.Common.Entities.Filters
{
    public abstract class Filter
    {
        public decimal CutOffFrequency { get; set; }

        /// <summary>
        /// A filter of the class named typeName in this namespace.
        /// </summary>
        internal static Filter Create(string typeName, decimal cutOffFrequency)
        {
            var filter = (Filter)System.Activator.CreateInstance(typeof(Filter).Assembly.GetType(typeof(Filter).Namespace + "." + typeName));
            filter.CutOffFrequency = cutOffFrequency;
            return filter;
        }
    }

    public class NoFilter : Filter { }

    public class BesselFilter : Filter { }

    public class ButterworthFilter : Filter { }

    public class ButterworthFirFilter : Filter { }

    public class LinearPhaseFilter : Filter { }
}

namespace Seldavik.Api.Common.Entities.Values
{
    public class MeasurementValueBase<T>
    {
        public T Value { get; set; }
    }

    public class MeasurementValuesBase<T>
    {
        public T[] Values { get; set; } = new T[0];
        public int UpdatedValueCount { get; set; }
    }
}

namespace Seldavik.Api.Common.Enums
{
    public enum DataAcquisitionMode
    {
        NotSupported,
        Raw,
        Buffered
    }

    public enum DigitalValueType
    {
        Low = 0,
        High = 1
    }
}

namespace Seldavik.Api.Mgc
{
    public class MgcDevice : Common.Entities.Device
    {
        public MgcDevice(string ipAddress, int port) : base("MGCplus", ipAddress, port) { }
    }
}

namespace Seldavik.Api.Pmx
{
    public class PmxDevice : Common.Entities.Device
    {
        public PmxDevice(string ipAddress, int port) : base("PMX", ipAddress, port) { }
    }
}

namespace Seldavik.Api.QuantumX
{
    public class QuantumXDevice : Common.Entities.Device
    {
        public QuantumXDevice(string ipAddress, int port, int streamingPort, int httpPort) : base("QuantumX", ipAddress, port) { }
    }
}
