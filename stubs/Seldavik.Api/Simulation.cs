// Stand-in for the measurement devices themselves: the devices listed in the JSON file named by
// the environment variable SELDAVIK_DEVICES (sample: stubs/Seldavik.Api/SampleDevices.json).
// What the callers assign, write or set stays on the simulated device for the rest of the
// process; inputs measure the waveform the file gives them.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Newtonsoft.Json;
using Seldavik.Api.Common;
using Seldavik.Api.Common.Entities;
using Seldavik.Api.Common.Entities.Channels;
using Seldavik.Api.Common.Entities.Connectors;
using Seldavik.Api.Common.Entities.Filters;
using Seldavik.Api.Common.Entities.Signals;
using Seldavik.Api.Mgc;
using Seldavik.Api.Pmx;
using Seldavik.Api.QuantumX;
using Seldavik.Api.SensorDB.Entities;

namespace Seldavik.Api
{
    internal class DeviceSettings
    {
        public string Family, Name, SerialNo, IpAddress, Firmware, Hardware, Model;
        public int Port;
        public List<decimal> SampleRates = new List<decimal>();
        public Dictionary<string, List<decimal>> Filters = new Dictionary<string, List<decimal>>();
        public List<ConnectorSettings> Connectors = new List<ConnectorSettings>();

        public List<decimal> FilterFrequencies(Filter filter)
        {
            List<decimal> frequencies;
            return Filters.TryGetValue(filter.GetType().Name, out frequencies) ? frequencies : new List<decimal>();
        }
    }

    /// <summary>
    /// A connector (Kind AnalogIn, AnalogOut, DigitalIn, DigitalOut or CanIn) or one CAN signal.
    /// </summary>
    internal class ConnectorSettings
    {
        public string Kind, Name, Unit, Filter = "NoFilter";
        public decimal FilterFrequency, SampleRate;
        public Sensor Sensor;
        public Waveform Waveform = new Waveform();
        public List<ConnectorSettings> Signals = new List<ConnectorSettings>();
    }

    /// <summary>
    /// Shape sine, square (between Offset and Offset + Amplitude) or ramp (one rise per period).
    /// </summary>
    internal class Waveform
    {
        public string Shape = "sine";
        public double Amplitude, Frequency, Offset;

        public double At(double t)
        {
            double phase = Frequency * t - Math.Floor(Frequency * t);
            switch (Shape)
            {
                case "square": return Offset + (phase < 0.5 ? Amplitude : 0);
                case "ramp": return Offset + Amplitude * phase;
                default: return Offset + Amplitude * Math.Sin(2 * Math.PI * Frequency * t);
            }
        }
    }

    internal class SimulatedDevice
    {
        private static readonly Stopwatch Clock = Stopwatch.StartNew();
        private static List<SimulatedDevice> _all;

        internal static readonly JsonSerializerSettings Json = new JsonSerializerSettings
        {
            TypeNameHandling = TypeNameHandling.Objects,
            ContractResolver = new AttributeContractResolver<IgnoreInTmsAttribute>()
        };

        public readonly DeviceSettings Settings;
        public readonly List<string> Connectors;
        public readonly Dictionary<int, Sensor> Teds = new Dictionary<int, Sensor>();
        public readonly Dictionary<string, double> ZeroOffsets = new Dictionary<string, double>();
        public readonly Dictionary<string, double> Outputs = new Dictionary<string, double>();
        private readonly Dictionary<string, Waveform> _waveforms = new Dictionary<string, Waveform>();

        private SimulatedDevice(DeviceSettings settings)
        {
            Settings = settings;
            Connectors = settings.Connectors.Select((c, i) => JsonConvert.SerializeObject(Create(c, i), Json)).ToList();
        }

        /// <summary>
        /// Seconds since the process started: the time axis of every waveform.
        /// </summary>
        public static double Now => Clock.Elapsed.TotalSeconds;

        public static List<SimulatedDevice> All
        {
            get
            {
                if (_all == null)
                {
                    var file = Environment.GetEnvironmentVariable("SELDAVIK_DEVICES");
                    var settings = string.IsNullOrEmpty(file) ? new List<DeviceSettings>() : JsonConvert.DeserializeObject<List<DeviceSettings>>(File.ReadAllText(file));
                    _all = settings.Select(s => new SimulatedDevice(s)).ToList();
                }
                return _all;
            }
        }

        public Device CreateDevice()
        {
            switch (Settings.Family.ToLower())
            {
                case "mgcplus": return new MgcDevice(Settings.IpAddress, Settings.Port);
                case "pmx": return new PmxDevice(Settings.IpAddress, Settings.Port);
                default: return new QuantumXDevice(Settings.IpAddress, Settings.Port, -1, -1);
            }
        }

        /// <summary>
        /// Gives the device this simulated device's data and a copy of its connectors.
        /// </summary>
        public void Fill(Device device)
        {
            device.Name = Settings.Name;
            device.SerialNo = Settings.SerialNo;
            device.FirmwareVersion = Settings.Firmware;
            device.HardwareVersion = Settings.Hardware;
            device.Model = Settings.Model;
            device.Simulation = this;
            device.Connectors = Connectors.Select(c => JsonConvert.DeserializeObject<Connector>(c, Json)).ToList();
            Link(device);
        }

        /// <summary>
        /// Keeps the settings of the device's connector Index.
        /// </summary>
        public void Store(Device device, int index)
        {
            Connectors[index] = JsonConvert.SerializeObject(device.Connectors[index], Json);
            Link(device);
        }

        public double ZeroOffset(Signal signal)
        {
            double offset;
            return ZeroOffsets.TryGetValue(signal.Key, out offset) ? offset : 0;
        }

        /// <summary>
        /// An output reads back what was set, an input its waveform at time t less its zero.
        /// </summary>
        public double Value(Signal signal, double t)
        {
            Waveform waveform;
            if (_waveforms.TryGetValue(signal.Key, out waveform))
            {
                return waveform.At(t) - ZeroOffset(signal);
            }
            double value;
            Outputs.TryGetValue(signal.Key, out value);
            return value;
        }

        internal static void Link(Device device)
        {
            for (int c = 0; c < device.Connectors.Count; c++)
                for (int ch = 0; ch < device.Connectors[c].Channels.Count; ch++)
                    for (int s = 0; s < device.Connectors[c].Channels[ch].Signals.Count; s++)
                        device.Connectors[c].Channels[ch].Signals[s].Key = c + "/" + ch + "/" + s;
        }

        private Connector Create(ConnectorSettings settings, int index)
        {
            var connector = settings.Kind == "AnalogIn" ? new AnalogInConnector() : new Connector();
            connector.Name = settings.Name;
            if (settings.Kind == "CanIn")
            {
                connector.Channels.AddRange(settings.Signals.Select((s, k) => Create(s, new CanInChannel(), new CanSignal(), index + "/" + k + "/0")));
            }
            else
            {
                switch (settings.Kind)
                {
                    case "AnalogIn": connector.Channels.Add(Create(settings, new AnalogInChannel { Sensor = settings.Sensor }, new AnalogInSignal(), index + "/0/0")); break;
                    case "AnalogOut": connector.Channels.Add(Create(settings, new AnalogOutChannel(), new AnalogOutSignal(), index + "/0/0")); break;
                    case "DigitalIn": connector.Channels.Add(Create(settings, new DigitalInChannel(), new DigitalSignal(), index + "/0/0")); break;
                    case "DigitalOut": connector.Channels.Add(Create(settings, new DigitalOutChannel(), new DigitalSignal(), index + "/0/0")); break;
                }
            }
            return connector;
        }

        private Channel Create(ConnectorSettings settings, Channel channel, Signal signal, string key)
        {
            channel.Name = settings.Name;
            signal.Name = settings.Name;
            signal.Unit = settings.Unit;
            signal.SampleRate = settings.SampleRate;
            signal.Filter = Filter.Create(settings.Filter, settings.FilterFrequency);
            if (!(signal is AnalogOutSignal) && !(channel is DigitalOutChannel))
            {
                _waveforms[key] = settings.Waveform;
            }
            channel.Signals.Add(signal);
            return channel;
        }
    }
}
