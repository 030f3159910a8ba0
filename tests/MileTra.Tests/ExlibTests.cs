/*
 * Tests of Exlib against the devices listed in SampleDevices.json. The static constructor names
 * that file before any Exlib is built. Each test gets a new Exlib initialised in its constructor,
 * and Dispose disconnects device slot 1. The helpers connect slot 1, read its connector table,
 * format connector 0's filter as "type@frequency/samplerate" and read one single value. Tests
 * check return codes (0 for success, -1 for failure), error strings, and ranges rather than exact
 * values, since inputs follow time-based waveforms.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using MileTra;
using Mono.Data.Sqlite;
using Xunit;

namespace MileTra.Tests
{
    /// <summary>
    /// Exlib over the sample device file. What a test assigns stays on the simulated device for
    /// the whole run, so each test changes a connector no other test reads, or puts it back.
    /// </summary>
    public class ExlibTests : IDisposable
    {
        /// <summary>
        /// Output folder that also holds SampleDevices.json and SensorDatabase.sql.
        /// </summary>
        private static readonly string Folder = AppDomain.CurrentDomain.BaseDirectory;
        private readonly Exlib _api = new Exlib();

        static ExlibTests()
        {
            // Runs before the first instance and so before the first Exlib; the device list is
            // read from this variable only once and then kept.
            Environment.SetEnvironmentVariable("SELDAVIK_DEVICES", Path.Combine(Folder, "SampleDevices.json"));
        }

        public ExlibTests()
        {
            // Without Init a Scan fails, as the scan test shows, so every instance is initialised
            // here.
            _api.Init(1.0E+07);
        }

        public void Dispose()
        {
            // Only slot 1 is disconnected here; a test that uses slot 2 disconnects it itself.
            _api.DisConnectDevice(1);
        }

        /// <summary>
        /// Connects device 1: QX-Basis (QuantumX, 127.0.0.11), PMX-Wand (127.0.0.12) or MGC-Labor (127.0.0.13).
        /// </summary>
        private void Connect(string family, string ip, int port = 5001)
        {
            Assert.Equal(0, _api.ConnectDevice(ip, family, 1, port));
        }

        private string[,] Connectors()
        {
            // Only the table is kept; the counts and sample rates are dropped.
            _api.GetConnectors(1, out string[,] connectors, out int nrOfConnectors, out double[] rates, out int nrOfRates);
            return connectors;
        }

        private string Filter()
        {
            // The filter type arrives as a char array plus a length; only the first length
            // characters form the name, as in "LinearPhase@100/100".
            _api.GetFilter(1, 0, out char[] type, out int length, out double frequency, out double samplerate);
            return string.Format("{0}@{1}/{2}", new string(type, 0, length), frequency, samplerate);
        }

        private double Single(int connector, int signal = 0)
        {
            // Reset before every read, and the read itself must return 0.
            _api.ResetSingleValues();
            Assert.Equal(0, _api.GetSingleMeasurementValue(1, connector, signal, out double value));
            return value;
        }

        [Fact]
        public void CheckLicenseIsRefused()
        {
            Assert.Equal(-1, _api.CheckLicense());
        }

        [Fact]
        public void ScanListsTheDevicesOfTheFamiliesAsked()
        {
            _api.Scan("all", out string[,] devices, out int nrOfDevices);
            // Column 0 holds the device name; cells are trimmed before comparing, and the five
            // names come back in this order.
            Assert.Equal(new[] { "MGC-Labor", "PMX-Halle", "PMX-Wand", "QX-Basis", "QX-Modul" }, Enumerable.Range(0, nrOfDevices).Select(i => devices[i, 0].Trim()));

            _api.Scan("QuantumX", out devices, out nrOfDevices);
            Assert.Equal(2, nrOfDevices);
            // Second QuantumX row, columns 1 to 7: serial number, IP, family, port, firmware,
            // hardware and model.
            Assert.Equal(new[] { "QX0002", "127.0.0.11", "QuantumX", "5002", "4.28", "1.2", "MX1615B" }, Enumerable.Range(1, 7).Select(c => devices[1, c].Trim()));
            Assert.Equal(0, _api.ScanTest());

            // A scan that throws (here: no Init before it) reports failure and no devices.
            Assert.Equal(-1, new Exlib().Scan("all", out devices, out nrOfDevices));
            // A failed scan also reports zero devices.
            Assert.Equal(0, nrOfDevices);
        }

        [Fact]
        public void ConnectSucceedsOnlyForAListedDevice()
        {
            // An IP that is not listed is refused.
            Assert.Equal(-1, _api.ConnectDevice("127.0.0.99", "pmx", 1, 0));
            // The IP belongs to a QuantumX device, so asking for family pmx is refused too.
            Assert.Equal(-1, _api.ConnectDevice("127.0.0.11", "pmx", 1, 0));
            Assert.Equal(0, _api.ConnectDevice("127.0.0.12", "pmx", 1, 0));
            Assert.Equal("Druck", Connectors()[0, 0]);

            int port = 0;
            Assert.Equal(0, _api.ConnectDeviceCpp("127.0.0.11", "quantumx", 2, "QX0002", ref port));
            Assert.Equal(5002, port);
            _api.DisConnectDevice(2);
        }

        [Fact]
        public void GetConnectorsFillsTheTableIxviZoReads()
        {
            Connect("quantumx", "127.0.0.11");
            _api.GetConnectors(1, out string[,] connectors, out int nrOfConnectors, out double[] rates, out int nrOfRates);

            // Six connectors, but row 6 of the table exists and is empty.
            Assert.Equal(6, nrOfConnectors);
            // The filter column holds the full type name of the filter class.
            Assert.Equal(new[] { "Kraft", "kN", "AnalogInChannel", "Seldavik.Api.Common.Entities.Filters.BesselFilter", "10" }, Enumerable.Range(0, 5).Select(c => connectors[0, c]));
            Assert.Equal("0", connectors[0, 6]);
            Assert.Equal(new[] { "AnalogOutChannel", "DigitalInChannel", "DigitalOutChannel" }, new[] { connectors[2, 2], connectors[3, 2], connectors[4, 2] });
            // In the CAN row column 4 holds the connector JSON, and each signal fills four cells
            // from column 5: name, index, unit and its channel JSON (column 12 for Oeltemperatur);
            // column 13 is empty, so there are two signals.
            Assert.Equal(new[] { "CanInChannel", "5", "Drehzahl", "0", "1/min" }, new[] { connectors[5, 2], connectors[5, 3], connectors[5, 5], connectors[5, 6], connectors[5, 7] });
            Assert.Equal(new[] { "Oeltemperatur", "1", "°C" }, new[] { connectors[5, 9], connectors[5, 10], connectors[5, 11] });
            Assert.Null(connectors[5, 13]);
            Assert.Null(connectors[6, 1]);
            // Only the first nrOfRates entries are filled.
            Assert.Equal(new double[] { 1, 10, 50, 100, 300, 1200, 2400 }, rates.Take(nrOfRates));
        }

        [Fact]
        public void ConnectorAndChannelJsonGoBackThroughSetConnectorAndSetChannel()
        {
            Connect("quantumx", "127.0.0.11");
            var original = Connectors();
            try
            {
                // In a single-channel row column 5 holds the connector JSON; it is edited as text
                // and sent back.
                Assert.Equal(0, _api.SetConnector(original[2, 5].Replace("\"Sollwert\"", "\"Sollwert2\""), 1, 2));
                Assert.Equal(0, _api.SetChannel(original[5, 12].Replace("\"Oeltemperatur\"", "\"Oel\""), 1, 5, 1));
                Assert.Equal(-1, _api.SetConnector("{ no json", 1, 3));
                Assert.Equal(-1, _api.SetChannel("{ no json", 1, 5, 0));
                // A cutoff that connector 0's filter does not support is refused, and the
                // connector keeps measuring.
                Assert.Equal(-1, _api.SetConnector(original[0, 5].Replace("\"CutOffFrequency\":10.0", "\"CutOffFrequency\":55.0"), 1, 0));
                Assert.InRange(Single(0), -1.5, 2.5);

                _api.DisConnectDevice(1);
                Connect("quantumx", "127.0.0.11");
                var changed = Connectors();
                // Reconnecting shows that both renames stayed on the device, while the refused
                // call left connector 3 named Taster.
                Assert.Equal(new[] { "Sollwert2", "Oel", "Taster" }, new[] { changed[2, 0], changed[5, 9], changed[3, 0] });
            }
            finally
            {
                _api.SetConnector(original[2, 5], 1, 2);
                // The whole CAN connector is restored from its connector JSON, which also undoes
                // the channel rename.
                _api.SetConnector(original[5, 4], 1, 5);
            }
            Assert.Equal("Oeltemperatur", Connectors()[5, 9]);
        }

        [Fact]
        public void FilterSettingsReachTheDevice()
        {
            Connect("pmx", "127.0.0.12");
            string json = Connectors()[0, 5];
            try
            {
                // Connector 0 of the PMX device starts as LinearPhase at 100 Hz with sample rate
                // 100.
                Assert.Equal("LinearPhase@100/100", Filter());
                _api.SetFilter(1, 0, "Butterworth", 10, 100);
                _api.SetFilter(1, 0, "Chebyshev", 100, 100);
                // The Chebyshev call did not change the filter: the Butterworth setting from the
                // line before remains.
                Assert.Equal("Butterworth@10/100", Filter());

                _api.SetChanFilterType(1, 0, 1, out string error);
                Assert.Equal("", error);
                _api.SetChanFilterFreq(1, 0, 100, out error);
                // At sample rate 100 half the rate is 50, so 100 Hz is refused.
                Assert.Equal("The frequency of the filter is higher than half the sample rate", error);
                _api.DisConnectDevice(1);
                Connect("pmx", "127.0.0.12");
                // After reconnecting, type 1 shows as Bessel and the frequency stays at 100.
                Assert.Equal("Bessel@100/100", Filter());

                _api.SetChanFilterFreq(1, 0, 55, out error);
                Assert.Equal("BesselFilter at 55 Hz is not supported", error);
                _api.SetChanFilterType(1, 0, 9, out error);
                Assert.Equal("Unknown filter type 9", error);
                _api.DisConnectDevice(1);
                Connect("pmx", "127.0.0.12");
                // Neither refused change reached the device.
                Assert.Equal("Bessel@100/100", Filter());

                _api.SetAutoFilter(1, 0, true);
                // Only the prefix is checked; the rest of the automatic filter setting is not
                // compared.
                Assert.StartsWith("Autofilter@", Filter());
            }
            finally
            {
                // Restores connector 0 from the JSON read before the changes.
                _api.SetConnector(json, 1, 0);
            }
        }

        [Fact]
        public void SetChanNameRenamesTheChannelAndRefusesAnEmptyName()
        {
            Connect("mgcplus", "127.0.0.13");
            try
            {
                _api.SetChanName(1, 1, "Haupttuer", out string error);
                Assert.Equal("", error);
                // A name of only blanks counts as empty.
                _api.SetChanName(1, 1, " ", out error);
                Assert.Equal("A channel needs a name", error);
                _api.DisConnectDevice(1);
                Connect("mgcplus", "127.0.0.13");
                Assert.Equal("Haupttuer", Connectors()[1, 0]);
            }
            finally
            {
                // Tuer is the name connector 1 has in the other tests.
                _api.SetChanName(1, 1, "Tuer", out string error);
            }
        }

        [Fact]
        public void SetChanSensorAssignsADatabaseSensor()
        {
            // A fresh database file with its own name, deleted at the end.
            string database = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".vdb5");
            using (var connection = new SqliteConnection("Data Source=" + database))
            using (var command = new SqliteCommand(File.ReadAllText(Path.Combine(Folder, "SensorDatabase.sql")), connection))
            {
                connection.Open();
                command.ExecuteNonQuery();
            }
            int port = 0;
            // QX-Modul (serial QX0002) goes into slot 1 here, so Dispose disconnects it.
            Assert.Equal(0, _api.ConnectDeviceCpp("127.0.0.11", "quantumx", 1, "QX0002", ref port));

            _api.SetChanSensor(1, 0, "Kraft 50 kN", database, out string error);
            Assert.Equal("", error);
            _api.GetUnit(1, 0, out string unit, out double factor, out double offset);
            // Unit, factor and offset come from the sensor's database record.
            Assert.Equal(new object[] { "kN", 25.0, 0.1 }, new object[] { unit, factor, offset });
            _api.ReadTEDSInfo(1, 0, out string[] teds);
            Assert.Equal(new[] { "Kraft 50 kN", "Kraftaufnehmer", "kN", "25", "0.1" }, teds);

            _api.SetChanSensor(1, 0, "Kraft 1 MN", database, out error);
            Assert.Equal("Error Sensor 'Kraft 1 MN' not found in Database", error);
            _api.SetChanSensor(1, 0, "Kraft 50 kN", database + ".missing", out error);
            Assert.StartsWith("Error opening Database", error);
            _api.DisConnectDevice(1);
            _api.SetChanSensor(1, 0, "Kraft 50 kN", database, out error);
            // Once disconnected, the message names the device that had been in slot 1.
            Assert.Equal("Device QX-Modul is not connected", error);
            // Clears pooled connections so the file can be deleted.
            SqliteConnection.ClearAllPools();
            File.Delete(database);
        }

        [Fact]
        public void SetZeroZeroesAnInputAndRefusesAnOutput()
        {
            Connect("mgcplus", "127.0.0.13");
            Assert.InRange(Single(0), 18, 24);
            _api.SetZero(1, 0, out string error);
            Assert.Equal("", error);
            // After SetZero the input reads close to zero.
            Assert.InRange(Single(0), -0.01, 0.01);

            _api.SetZero(1, 1, out error);
            // Connector 1 (Tuer) is an output and cannot be zeroed.
            Assert.Equal("Zero balance is not supported by channel Tuer", error);
        }

        [Fact]
        public void SingleValuesFollowTheWaveformsAndReadBackOutputs()
        {
            Connect("quantumx", "127.0.0.11");
            Assert.InRange(Single(0), -1.5, 2.5);
            // Connector 5 signal 0 is the CAN signal Drehzahl.
            Assert.InRange(Single(5, 0), 1400, 1600);

            Assert.Equal(0, _api.SetSingleMeasurementValue(1, 2, 0, 3.5));
            Assert.Equal(0, _api.SetSingleMeasurementValue(1, 4, 0, 1));
            // The analog output (connector 2) and the digital output (connector 4) read back
            // exactly the values set.
            Assert.Equal(3.5, Single(2));
            Assert.Equal(1, Single(4));
            // There is no connector 9.
            Assert.Equal(-1, _api.SetSingleMeasurementValue(1, 9, 0, 1));
        }

        private double[,] Measure(int index, out int nrOfSignals, out int nrOfValues)
        {
            Assert.Equal(0, _api.GetMeasurementValues(index, out double[,] values, out nrOfSignals, out nrOfValues));
            return values;
        }

        [Fact]
        public void ContinuousMeasurementDeliversTheSamplesDueAtTheSampleRate()
        {
            Connect("quantumx", "127.0.0.11");
            _api.PrepareMeasurement(0, 100);
            // The requested rate 99 is answered with 100, one of the rates listed for the device.
            Assert.Equal(0, _api.AddToMeasurement(1, 0, new[] { 0 }, new[] { 0 }, 1, 99, out double samplerate));
            Assert.Equal(100, samplerate);
            // Measurement 1 takes connector 1 signal 0 and connector 5 signal 1 (Oeltemperatur).
            Assert.Equal(0, _api.AddToMeasurement(1, 1, new[] { 1, 5 }, new[] { 0, 1 }, 2, 100, out samplerate));
            Assert.Equal(0, _api.StartMeasurement(0));

            // About 300 ms at 100 Hz gives about 30 samples; the range 20 to 60 allows for timing
            // slack.
            Thread.Sleep(300);
            _api.PrepareMeasurementBuffer();
            var kraft = Measure(0, out int nrOfSignals, out int nrOfValues);
            Assert.Equal(1, nrOfSignals);
            Assert.InRange(nrOfValues, 20, 60);
            for (int j = 1; j < nrOfValues; j++)
                Assert.InRange(kraft[0, j] - kraft[0, j - 1], -0.13, 0.13);

            var weg = Measure(1, out nrOfSignals, out nrOfValues);
            Assert.Equal(2, nrOfSignals);
            Assert.InRange(nrOfValues, 20, 60);
            // All but at most one step of connector 1 are exactly 0.05.
            Assert.True(Enumerable.Range(1, nrOfValues - 1).Count(j => Math.Abs(weg[0, j] - weg[0, j - 1] - 0.05) < 1e-9) >= nrOfValues - 2);
            Assert.InRange(weg[1, 0], 80, 85);

            _api.StopMeasurement(0);
            _api.StopMeasurement(1);
        }

        [Fact]
        public void StartMeasurementWithoutSignalsFailsWithAMessage()
        {
            int messages = 0;
            var timer = new System.Windows.Forms.Timer { Interval = 300 };
            // Counts every open form, with no exception for a progress form.
            timer.Tick += (s, e) => { foreach (Form form in Application.OpenForms.Cast<Form>().ToList()) { messages++; form.Close(); } };
            timer.Start();
            _api.PrepareMeasurement(0, 100);
            Assert.Equal(-1, _api.StartMeasurement(0));
            timer.Dispose();
            // Exactly one form is shown when the start fails.
            Assert.Equal(1, messages);
        }

        [Fact]
        public void ResetStartsAfreshAndTerminateEnds()
        {
            Connect("pmx", "127.0.0.12");
            _api.PrepareMeasurement(0, 100);
            _api.AddToMeasurement(1, 0, new[] { 0, 1 }, new[] { 0, 0 }, 2, 100, out double samplerate);
            Assert.Equal(0, _api.Reset());
            _api.PrepareMeasurement(0, 100);
            _api.AddToMeasurement(1, 0, new[] { 0 }, new[] { 0 }, 1, 100, out samplerate);
            Assert.Equal(0, _api.StartMeasurement(0));
            Thread.Sleep(300);
            _api.PrepareMeasurementBuffer();
            Measure(0, out int nrOfSignals, out int nrOfValues);
            // Only one signal arrives, so the two signals added before Reset are gone.
            Assert.Equal(1, nrOfSignals);
            Assert.True(nrOfValues > 0);
            _api.StopMeasurement(0);
            Assert.Equal(0, _api.Terminate());
            // Initialised again after Terminate, as after construction.
            _api.Init(1.0E+07);
        }

        [Fact]
        public void ProducerConsumerQueueRunsItsWorkers()
        {
            Assert.Equal(0, _api.ProducerConsumerQueue(0));
        }

        [Fact]
        public void DebugLevelTracesAndTestStructArrayIsFilled()
        {
            var trace = new StringWriter();
            var listener = new TextWriterTraceListener(trace);
            Trace.Listeners.Add(listener);
            _api.SetDebugLevel(1);
            _api.SetVirtualChannels(1);
            _api.Scan("mgcplus", out string[,] devices, out int nrOfDevices);
            Trace.Listeners.Remove(listener);
            // With debug level 1, a scan for family mgcplus traces that it found one device; the
            // listener is removed before the assertion.
            Assert.Contains("API: Found 1 Device", trace.ToString());

            _api.GetTestStructArray(out TestStruct[,] structs);
            Assert.Equal(new[] { 14, 200 }, new[] { structs.GetLength(0), structs.GetLength(1) });
            // Element [3, 7] holds 0.123 × 7 + 0.456 × 3 = 0.861 + 1.368 = 2.229, compared to nine
            // decimal places.
            Assert.Equal(0.123 * 7 + 0.456 * 3, structs[3, 7].m_double, 9);
            Assert.Equal(0, _api.Test(null));
        }
    }
}
