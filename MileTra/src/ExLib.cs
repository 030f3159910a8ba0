/*
 * Wraps a data acquisition library behind flat calls that return codes and out parameters: 0 or ""
 * on success, -1 or a message on failure, with most exceptions written to Trace. Init creates the
 * DaqEnvironment singleton, four measurement slots and 2000 empty device slots. Devices are then
 * scanned or connected into slots by DeviceNo, and their connectors, channels, filters and sensors
 * are set up. A measurement runs through AddToMeasurement for each measurement index, then
 * PrepareMeasurement, StartMeasurement, repeated GetMeasurementValues and StopMeasurement, with
 * Reset or Terminate at the end. All measurement indexes share slot 0's DaqMeasurement and one
 * flat signal list, which FillMeasurementBuffer splits back into one buffer per index using the
 * group order that AddToMeasurement records.
 */
using Seldavik.Api.Common;
using Seldavik.Api.Common.Enums;
using Seldavik.Api.Common.Entities.ConnectionInfos;
using Seldavik.Api.Common.Entities;
using Seldavik.Api.Common.Entities.Problems;
using Seldavik.Api.Common.Entities.Signals;
using Seldavik.Api.Common.Entities.Channels;
using Seldavik.Api.Common.Entities.Connectors;
using Seldavik.Api.Common.Entities.Filters;
using Seldavik.Api.Common.Entities.Values;
using Seldavik.Api.Common.Messaging;
using Seldavik.Api.Mgc;
using Seldavik.Api.Pmx;
using Seldavik.Api.QuantumX;
using Seldavik.Api.SensorDB;
using Seldavik.Api.SensorDB.Entities;
using Seldavik.LicenseManager;
using Seldavik.LicenseManager.Entities;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Serialization;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using IO = System.IO;
using IOC = System.IO.Compression;


namespace MileTra
{
    /// <summary>
    /// Holds all device, measurement and buffer state for one caller, so every method except Init
    /// and GetTestStructArray depends on Init having allocated the arrays first.
    /// </summary>
    public class Exlib : IExlib
    {
        /// <summary>
        /// Singleton taken from DaqEnvironment.GetInstance in Init; Scan, ConnectDevice and
        /// DisConnectDevice go through it, and Terminate disposes it.
        /// </summary>
        private DaqEnvironment _daqEnvironment;
        /// <summary>
        /// Four slots, recreated by Init and Reset; every acquisition call uses slot 0, whose
        /// SELDAVIKSignals list holds the signals in the order AddToMeasurement appended them.
        /// </summary>
        private SELDAVIKMeasurement[] SELDAVIKMeasurements;
        /// <summary>
        /// Device slots addressed by the caller's DeviceNo (0 to 1999), all null after Init and
        /// filled by ConnectDevice or ConnectDeviceCpp.
        /// </summary>
        private Device[] Devices;
        /// <summary>
        /// Result of the latest ScanTest or Scan, sorted by device name; no method puts these
        /// devices into the Devices slots.
        /// </summary>
        private List<Device> _deviceList;
        /// <summary>
        /// Device numbers already read since the last ResetSingleValues, so each device does one
        /// ReadSingleMeasurementValueOfAllSignals per round.
        /// </summary>
        private List<int> SingleValuesRead;

        /// <summary>
        /// Indexed [measurement index, signal within that index, value]; FillMeasurementBuffer
        /// rebuilds it and StopMeasurement drops it.
        /// </summary>
        private double[, ,] SignalBuffer;
        /// <summary>
        /// Signals added per measurement index; -1 means none yet, so the first AddToMeasurement
        /// sets the count and later ones add to it.
        /// </summary>
        private int[] arrNumberOfSignals;
        /// <summary>
        /// Entry k is the measurement index that owns the k-th group of signals in slot 0's list;
        /// -1 marks an unused group.
        /// </summary>
        private int[] arrBufferPointer;
        /// <summary>
        /// Values per measurement index from the last fill; GetMeasurementValues sets the count
        /// back to 0 once it has handed them out.
        /// </summary>
        private int[] arrNumberOfValues;
        /// <summary>
        /// Cursor into arrBufferPointer, pointing at the group that AddToMeasurement is currently
        /// filling.
        /// </summary>
        private int bufferOrder;
        /// <summary>
        /// Number of signal groups counted by AddToMeasurement, kept between 1 and 4 there;
        /// GetMeasurementValues checks DataCollected only below this count.
        /// </summary>
        private int NumberOfTasks;
        /// <summary>
        /// True once an index has read the current fill, or when it is idle; a new fill happens
        /// only when all counted indexes are true.
        /// </summary>
        private bool[] DataCollected;
        /// <summary>
        /// Set by StopMeasurement, so after a fill a stopped index is marked collected and cannot
        /// hold back later fills.
        /// </summary>
        private bool[] MeasurementStopped;
        /// <summary>
        /// Set by AddToMeasurement, so after each fill a running index is marked as still owing a
        /// read.
        /// </summary>
        private bool[] MeasurementStarted;
        /// <summary>
        /// Makes PrepareMeasurement act only once until StopMeasurement of the last task or Reset
        /// clears it.
        /// </summary>
        private bool blnPrepared;
        /// <summary>
        /// Makes StartMeasurement act only once per prepared run.
        /// </summary>
        private bool blnStarted;

        /// <summary>
        /// Above 0 traces API calls; exactly 3 traces value counts only for signals that received
        /// values; above 3 also traces each buffer fill and every signal's count.
        /// </summary>
        public int intDebug = 0;
        /// <summary>
        /// Set only through SetVirtualChannels.
        /// </summary>
        public bool blnUseVirtualChannels = false;

        private delegate void VisualizeDeviceEventHandler(DeviceEventArgs e);

        /// <summary>
        /// Returns 0 when LicenseChecker accepts the license and -1 otherwise; for evaluation
        /// licenses it only traces the day counts and does not change the result.
        /// </summary>
        public int CheckLicense()
        {
            int ReturnCode = 0;

            if (intDebug > 0)
                Trace.WriteLine(string.Format("CheckLicense"));

            LicenseInfo licenseInfo;
            // The empty string is passed through unchanged as the checker's second argument.
            if (LicenseChecker.CheckLicense(out licenseInfo, ""))
            {
                if (licenseInfo.IsEvaluationLicense)
                {
                    int maxEvaluationDays = licenseInfo.EvaluationInfo.MaxEvaluationDays;
                    int currentEvaluationDays = licenseInfo.EvaluationInfo.CurrentEvaluationDays;
                    if (intDebug > 0)
                        Trace.WriteLine(string.Format("License: MaxEvaluationDays: {0}", maxEvaluationDays));
                    if (intDebug > 0)
                        Trace.WriteLine(string.Format("License: CurrentEvaluationDays: {0}", currentEvaluationDays));
                }
            }
            else
            {
                // On a failed check licenseInfo may be null, so it is tested before its evaluation
                // details are read.
                if (licenseInfo is object && licenseInfo.IsEvaluationLicense)
                {
                    int maxEvaluationDays = licenseInfo.EvaluationInfo.MaxEvaluationDays;
                    int currentEvaluationDays = licenseInfo.EvaluationInfo.CurrentEvaluationDays;
                    if (intDebug > 0)
                        Trace.WriteLine(string.Format("License: MaxEvaluationDays: {0}", maxEvaluationDays));
                    if (intDebug > 0)
                        Trace.WriteLine(string.Format("License: CurrentEvaluationDays: {0}", currentEvaluationDays));
                }

                //The application or active function can not be used / is not to be used in evaluation mode - step back.
                ReturnCode = -1;
            }
            return ReturnCode;           
        }

        //Array member cannot accept .NET Structure(s) or Class(es). Please convert the Structure(s) to 'VARIANT'(s)
        public void GetTestStructArray(
            out TestStruct[,] test_struct_array
            )
        {
            // Fills a fixed 14 by 200 array in which each element stores its own indexes and
            // m_double = 0.123*j + 0.456*i, so element [2,10] gets 1.23 + 0.912 = 2.142.
            int outer_Dim = 14;
            int inner_Dim = 200;
            test_struct_array = new TestStruct[outer_Dim, inner_Dim];

            Trace.WriteLine("1. Dimension: " + test_struct_array.GetLength(0));
            Trace.WriteLine("2. Dimension: " + test_struct_array.GetLength(1));

            for (int i = 0; i < test_struct_array.GetLength(0); i++)
            {
                for (int j = 0; j < test_struct_array.GetLength(1); j++)
                {
                    test_struct_array[i, j].Kanal = i;
                    test_struct_array[i, j].Index = j;
                    test_struct_array[i, j].m_double = 0.123 * j + 0.456 * i;
                }
            }
        }

        /// <summary>
        /// Traces and stores the level only when it differs from the current one, so repeated calls
        /// with the same level stay silent.
        /// </summary>
        public void SetDebugLevel(
            int intDebugLevel)
        {
            if (intDebug != intDebugLevel)
            {
                Trace.WriteLine(string.Format("API: DebugLevel: {0}", intDebugLevel));
                intDebug = intDebugLevel;
            }
        }

        public void SetVirtualChannels(
            int UseVirtualChannels)
        {
            // Only the value 1 enables the flag; 0, 2, -1 and every other value disable it.
            if (UseVirtualChannels == 1)
                blnUseVirtualChannels = true;
            else
                blnUseVirtualChannels = false;
        }

        /// <summary>
        /// Disposes and recreates every measurement slot and restores the same per-index defaults
        /// that Init sets, while connected devices stay in their slots. Returns 0 and needs Init to
        /// have run first.
        /// </summary>
        public int Reset()
        {
            if (intDebug > 0)
                Trace.WriteLine("API: Reset");

            //cleanup all devices and objects
            for (int i = 0; i < SELDAVIKMeasurements.Length; i++)
            {
                // All four DaqMeasurement objects are disposed in one loop before any replacement
                // is created in the next.
                SELDAVIKMeasurements[i].daqMeasurement.Dispose();
            }

            for (int i = 0; i < SELDAVIKMeasurements.Length; i++)
            {
                SELDAVIKMeasurements[i].daqMeasurement = new DaqMeasurement();
                SELDAVIKMeasurements[i].SELDAVIKSignals = new List<Signal>();
                // -1 makes the next AddToMeasurement for this index replace the signal count
                // instead of adding to it.
                arrNumberOfSignals[i] = -1;
                arrBufferPointer[i] = -1;
                arrNumberOfValues[i] = 0;
                // Idle indexes count as collected, so they never stop GetMeasurementValues from
                // triggering a fill.
                DataCollected[i] = true;
                MeasurementStopped[i] = false;
                MeasurementStarted[i] = false;
            }

            // With the group cursor and the task count at 0, the next AddToMeasurement starts
            // again from group 0.
            bufferOrder = 0;
            NumberOfTasks = 0;

            GC.Collect();

            // Clearing both flags lets the next PrepareMeasurement and StartMeasurement do their
            // work again.
            blnPrepared = false;
            blnStarted = false;

            return 0;
        }

        /// <summary>
        /// Detaches the broker handlers, disposes the measurement objects and the environment, and
        /// empties the device slots, leaving Devices null so that Init must run again before any
        /// slot is used.
        /// </summary>
        public int Terminate()
        {
            if (intDebug > 0)
                Trace.WriteLine("API: Terminate");

            // Detaches the two empty handlers declared at the end of this class from the static
            // MessageBroker events.
            Seldavik.Api.Common.Messaging.MessageBroker.DeviceConnected -= MessageBroker_DeviceConnected;
            Seldavik.Api.Common.Messaging.MessageBroker.DeviceDisconnected -= MessageBroker_DeviceDisconnected;

            //cleanup all devices and objects
            for (int i = 0; i < SELDAVIKMeasurements.Length; i++)
            {
                SELDAVIKMeasurements[i].daqMeasurement.Dispose();
            }
            // The environment is disposed only if Init assigned it.
            if (_daqEnvironment != null)
            {
                _daqEnvironment.Dispose();
            }

            // Each slot is nulled before the array reference itself is dropped.
            for (int i = 0; i < Devices.Length; i++)
            {
                Devices[i] = null;
            }
            Devices = null;

            GC.Collect();

            return 0;
        }

        /// <summary>
        /// NoValueValue becomes the environment's Overflow value. Any exception during setup is
        /// traced and returns -1, and in that case the prepared and started flags are left as they
        /// were.
        /// </summary>
        public int Init(double NoValueValue)
        {
            try
            {
                Trace.WriteLine("API: Init");

                // Every later scan, connect and disconnect goes through this shared instance.
                _daqEnvironment = DaqEnvironment.GetInstance();

                // Information on all DLLs that are used:
                List<string> infos = _daqEnvironment.GetVersionInfos();
                foreach (string info in infos)
                    Trace.WriteLine("API: " + info);

                // Stored before any device is connected.
                _daqEnvironment.Overflow = NoValueValue;

                SingleValuesRead = new List<int>();

                // Four slots, so every MeasurementIndex argument in later calls must be 0 to 3.
                SELDAVIKMeasurements = new SELDAVIKMeasurement[4];
                arrNumberOfSignals = new int[4];
                arrBufferPointer = new int[4];
                arrNumberOfValues = new int[4];
                DataCollected = new bool[4];
                MeasurementStopped = new bool[4];
                MeasurementStarted = new bool[4];

                for (int i = 0; i < SELDAVIKMeasurements.Length; i++)
                {
                    SELDAVIKMeasurements[i].daqMeasurement = new DaqMeasurement();
                    SELDAVIKMeasurements[i].SELDAVIKSignals = new List<Signal>();
                    arrNumberOfSignals[i] = -1;
                    arrBufferPointer[i] = -1;
                    arrNumberOfValues[i] = 0;
                    DataCollected[i] = true;
                    MeasurementStopped[i] = false;
                    MeasurementStarted[i] = false;
                }
                bufferOrder = 0;
                NumberOfTasks = 0;

                // 2000 slots, so DeviceNo must be 0 to 1999; they stay null until a connect call
                // fills them.
                Devices = new Device[2000];

                if (intDebug > 0)
                    Trace.WriteLine("API: DaqEnvironment and DaqMeasurement objects initialized");

            }
            catch (Exception ex)
            {
                // Both the message and the full exception text are traced.
                Trace.WriteLine(string.Format("{0} - {1}", ex.Message, ex));
                return -1;
            }

            // Reached only when setup succeeds.
            blnPrepared = false;
            blnStarted = false;

            return 0;
        }

        /// <summary>
        /// Ignores its argument and returns 0.
        /// </summary>
        public int Test(VariantWrapper[] Numbers)
        {
            return 0;
        }

        /// <summary>
        /// Replaces one channel of a connector with the one described by the JSON, then hands it to
        /// the device with AssignChannel. Returns -1 on an exception (bad JSON, an empty slot or an
        /// index out of range) or when the problems include an error; warnings are only traced.
        /// </summary>
        public int SetChannel(string serializedChannel, int DeviceNo, int Connector, int Channel)
        {
            if (intDebug > 0)
                Trace.WriteLine(string.Format("API: SetChannel"));

            List<Problem> problems;
            // Same settings GetConnectors uses to write connector and channel JSON, so a string
            // taken from there can be passed back here. Object type names in the JSON restore the
            // concrete channel class, and enums travel as names.
            var settings = new JsonSerializerSettings()
            {
                TypeNameHandling = TypeNameHandling.Objects,
                ContractResolver = new AttributeContractResolver<IgnoreInTmsAttribute>()
            };
            settings.Converters.Add(new StringEnumConverter());

            try
            {
                // The new object is stored in the connector before AssignChannel runs, so it stays
                // there even if the device reports an error.
                Devices[DeviceNo].Connectors[Connector].Channels[Channel] = JsonConvert.DeserializeObject<Channel>(serializedChannel, settings);

                Devices[DeviceNo].AssignChannel(Devices[DeviceNo].Connectors[Connector].Channels[Channel], out problems);
                if (problems.Count > 0)
                {
                    Trace.WriteLine(string.Format("API: Problems in AssignChannel:"));
                    foreach (Problem problem in problems)
                    {
                        Trace.WriteLine(string.Format("API: Problem: {0}", problem.Message));
                    }
                    // Problems that are not errors let the call return 0.
                    if (problems.HasError())
                    {
                        Trace.WriteLine("AssignChannel terminated (due to error).");
                        return -1;
                    }
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(string.Format("{0} - {1}", ex.Message, ex));
                return -1;
            }

            return 0;
        }


        /// <summary>
        /// Does for a whole connector what SetChannel does for one channel: deserialize with the
        /// same settings, store it, call AssignConnector, and return -1 on an exception or an
        /// error-level problem.
        /// </summary>
        public int SetConnector(string serializedConnector, int DeviceNo, int Connector)
        {
            if (intDebug > 0)
                Trace.WriteLine(string.Format("API: SetConnector"));

            List<Problem> problems;
            var settings = new JsonSerializerSettings()
            {
                TypeNameHandling = TypeNameHandling.Objects,
                ContractResolver = new AttributeContractResolver<IgnoreInTmsAttribute>()
            };
            settings.Converters.Add(new StringEnumConverter());

            try
            {
                // The deserialized connector replaces the old entry before the device has checked
                // it.
                Devices[DeviceNo].Connectors[Connector] = JsonConvert.DeserializeObject<Connector>(serializedConnector, settings);

                Devices[DeviceNo].AssignConnector(Devices[DeviceNo].Connectors[Connector], out problems);
                if (problems.Count > 0)
                {
                    Trace.WriteLine(string.Format("API: Problems in AssignConnector:"));
                    foreach (Problem problem in problems)
                    {
                        Trace.WriteLine(string.Format("API: Problem: {0}", problem.Message));
                    }
                    if (problems.HasError())
                    {
                        Trace.WriteLine("AssignConnector terminated (due to error).");
                        return -1;
                    }
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(string.Format("{0} - {1}", ex.Message, ex));
                return -1;
            }

            return 0;
        }

        /// <summary>
        /// Scans every available device family into _deviceList and traces the count. Returns -1
        /// only when the scan throws; a failed sort is traced and the call still returns 0.
        /// </summary>
        public int ScanTest()
        {
            bool scanAllDeviceFamilies = false;

            int NrOfDevices;

            if (intDebug > 0)
                Trace.WriteLine("API: Scanning...");

            // Forcing the flag true makes the all-families branch the only one taken.
            scanAllDeviceFamilies = true;
            try
            {
                try
                {
                    if (scanAllDeviceFamilies)
                    {
                        List<string> familyNames = _daqEnvironment.GetAvailableDeviceFamilyNames();
                        _deviceList = _daqEnvironment.Scan(familyNames);
                    }
                }
                catch (Exception ex)
                {
                    Trace.WriteLine(string.Format("{0} - {1}", ex.Message, ex));
                    return -1;
                }
                // Sorting by Name gives a stable order for Scan's output rows.
                _deviceList = _deviceList.OrderBy(n => n.Name).ToList();
            }
            catch (Exception ex)
            {
                Trace.WriteLine(string.Format("{0} - {1}", ex.Message, ex));

            }
            // Count is read from whatever _deviceList holds at this point.
            NrOfDevices = _deviceList.Count;
            if (NrOfDevices == 1)
            {
                if (intDebug > 0)
                    Trace.WriteLine(string.Format("API: Found {0} Device", NrOfDevices.ToString()));
            }
            else
            {
                if (intDebug > 0)
                    Trace.WriteLine(string.Format("API: Found {0} Devices", NrOfDevices.ToString()));
            }
            return 0;
        }

        /// <summary>
        /// Family "all", in any letter case, scans every available family; any other string is
        /// passed to the environment as a single family name. Inside this method Devices is the out
        /// table, not the device slot array, so scanning never fills slots.
        /// </summary>
        public int Scan(string Family, out string[,] Devices, out int NrOfDevices)
        {
            int i;

            bool scanAllDeviceFamilies = false;

            if (intDebug > 0)
                Trace.WriteLine("API: Scanning...");

            // ToLower lets "ALL" or "All" select every family.
            if (Family.ToLower() == "all")
                scanAllDeviceFamilies = true;

            try
            {
                try
                {
                    if (scanAllDeviceFamilies)
                    {
                        List<string> familyNames = _daqEnvironment.GetAvailableDeviceFamilyNames();
                        _deviceList = _daqEnvironment.Scan(familyNames);
                    }
                    else
                    {
                        _deviceList = _daqEnvironment.Scan(Family);
                    }
                }
                catch (Exception ex)
                {
                    Trace.WriteLine(string.Format("{0} - {1}", ex.Message, ex));
                    // On scan failure the caller gets an empty table with 0 rows and 8 columns,
                    // plus a count of 0.
                    Devices = new string[0, 8];
                    NrOfDevices = 0;
                    return -1;
                }
                // Rows come out ordered by device name.
                _deviceList = _deviceList.OrderBy(n => n.Name).ToList();
            }
            catch (Exception ex)
            {
                Trace.WriteLine(string.Format("{0} - {1}", ex.Message, ex));

            }
            NrOfDevices = _deviceList.Count;
            if (NrOfDevices == 1)
            {
                if (intDebug > 0)
                    Trace.WriteLine(string.Format("API: Found {0} Device", NrOfDevices.ToString()));
            }
            else
            {
                if (intDebug > 0)
                    Trace.WriteLine(string.Format("API: Found {0} Devices", NrOfDevices.ToString()));
            }

            // One row per device and 8 columns: name, serial number, IP address, family, port,
            // firmware, hardware version, model.
            Devices = new string[NrOfDevices, 8];
            i = 0;
            foreach (Device device in _deviceList)
            {
                // Padding gives fixed widths (name 22, serial 16, IP 16, family 22) so the rows
                // line up when printed as text.
                Devices[i, 0] = device.Name.PadRight(22);
                Devices[i, 1] = device.SerialNo.PadRight(16);
                // IP address and port are read from the device's EthernetConnectionInfo.
                Devices[i, 2] = (device.ConnectionInfo as EthernetConnectionInfo).IpAddress.PadRight(16);
                Devices[i, 3] = device.FamilyName.PadRight(22);
                Devices[i, 4] = (device.ConnectionInfo as EthernetConnectionInfo).Port.ToString();
                // Firmware, hardware version and model are optional; a null value becomes an empty
                // cell instead of a padded one.
                if (device.FirmwareVersion != null)
                    Devices[i, 5] = device.FirmwareVersion.PadRight(22);
                else
                    Devices[i, 5] = "";
                if (device.HardwareVersion != null)
                    Devices[i, 6] = device.HardwareVersion.PadRight(22);
                else
                    Devices[i, 6] = "";
                if (device.Model != null)
                    Devices[i, 7] = device.Model.PadRight(22);
                else
                    Devices[i, 7] = "";
                if (intDebug > 0)
                    Trace.WriteLine(string.Format("API: Scan Test: Name {0}, Port {1}", Devices[i, 0], Devices[i, 4]));
                // At debug level the class name of each connector's first channel is traced.
                if (intDebug > 0)
                {
                    foreach (Connector connector in device.Connectors)
                    {
                        if (intDebug > 0)
                            Trace.WriteLine(string.Format("API: Scan Test: Connector is {0}", connector.Channels[0].GetType().ToString()));
                    }
                }
                i++;
            }
            return 0;
        }

        /// <summary>
        /// Opens the sensor database read-only, finds a sensor by exact description, attaches it to
        /// the first channel of connector ChannelNo, assigns it on the device and writes it to the
        /// connector's TEDS. ErrorInfo stays "" on success.
        /// </summary>
        public void SetChanSensor(int DeviceNo, int ChannelNo, string SensorName, string DBName, out string ErrorInfo)
        {
            Sensor sensor = null;
            ISensorDB SensorDB;


            ErrorInfo = "";

            try
            {
                // DBName is inserted into the data source of the connection string with the
                // non-exclusive read-only open mode; a failure to open returns a message naming
                // the database.
                SensorDB = new SensorDBManager("de", @"Data Source=" + DBName + @";Open Mode=NonExclusiveReadOnly;", "System.Data.VistaDB5");
            }
            catch (Exception)
            {
                ErrorInfo = "Error opening Database " + DBName;
                return;
            }

            // All sensors are loaded, then filtered in memory.
            var sensors = SensorDB.GetSensors();

            try
            {
                // Match is case-sensitive and exact on Description; First throws when nothing
                // matches, and that is turned into the not-found message.
                sensor = sensors.Where(p => p.Description == SensorName).First();
            }
            catch (Exception)
            {
                ErrorInfo = "Error Sensor '" + SensorName + "' not found in Database";
                return;
            }

            // The database reference is dropped and a collection forced before the device is
            // touched.
            SensorDB = null;
            GC.Collect();

            if (sensor is object)
            {

                // ChannelNo is used here as a connector index; the sensor is set on that
                // connector's channel 0, which must be an AnalogInChannel.
                var Connector = Devices[DeviceNo].Connectors[ChannelNo];
                (Connector.Channels[0] as AnalogInChannel).Sensor = sensor;

                List<Problem> problems;
                // Problems are traced; the first problem's message is returned only when the list
                // contains an error.
                Devices[DeviceNo].AssignSensor(Connector.Channels[0], out problems);
                if (problems.Count > 0)
                {
                    Trace.WriteLine(string.Format("API: Problems in AssignChannel in SetFilter:"));
                    foreach (Problem problem in problems)
                    {
                        Trace.WriteLine(string.Format("API: Problem: {0}", problem.Message));
                    }
                    if (problems.HasError())
                    {
                        Trace.WriteLine("AssignChannel terminated (due to error).");
                        ErrorInfo = problems[0].Message;
                        return;
                    }
                }
                // The TEDS write runs only after the sensor assignment produced no error, and
                // reports its own problems the same way.
                Devices[DeviceNo].WriteTeds(Connector, out problems, sensor, null, null);
                if (problems.Count > 0)
                {
                    Trace.WriteLine(string.Format("API: Problems in AssignChannel in SetFilter:"));
                    foreach (Problem problem in problems)
                    {
                        Trace.WriteLine(string.Format("API: Problem: {0}", problem.Message));
                    }
                    if (problems.HasError())
                    {
                        Trace.WriteLine("AssignChannel terminated (due to error).");
                        ErrorInfo = problems[0].Message;
                        return;
                    }
                }
            }
            else
            {
                ErrorInfo = "Error: Sensor '" + SensorName + "' not found"; 
            }
        }

        /// <summary>
        /// Runs a zero balance on the first channel of the connector; ErrorInfo gets the first
        /// problem's message, warning or error, or "" when there are none.
        /// </summary>
        public void SetZero(int DeviceNo, int Connector, out string ErrorInfo)
        {
            // The trace shows a 1-based channel number, so connector 0 appears as Channel (1).
            Trace.WriteLine(string.Format("API: SetZero Channel ({0})", (Connector + 1)));

            List<Problem> problems;
            Devices[DeviceNo].SetZeroBalance(Devices[DeviceNo].Connectors[Connector].Channels[0], out problems, 1);

            ErrorInfo = "";
            if (problems.Count != 0)
                ErrorInfo = problems[0].Message;
        }

        /// <summary>
        /// Filter names as IxviZo reads them; SetChanFilterType's codes are their indexes.
        /// </summary>
        private static readonly Type[] FilterTypes = { typeof(NoFilter), typeof(BesselFilter), typeof(ButterworthFilter), typeof(ButterworthFirFilter), typeof(LinearPhaseFilter) };
        /// <summary>
        /// Parallel to FilterTypes: the name at index i belongs to the class at index i, and
        /// GetFilter and SetFilter both depend on this pairing.
        /// </summary>
        private static readonly string[] FilterNames = { "NoFilter", "Bessel", "Butterworth", "ButterworthFir", "LinearPhase" };

        /// <summary>
        /// One row per connector, and one empty row after them. Columns: 0 channel name, 1 unit
        /// ("-1": no channel), 2 channel class, 3 filter class, 4 filter frequency in the current
        /// culture, 5 connector JSON, 6 connector index, 7 unit. CAN rows: 3 connector index,
        /// 4 connector JSON, then per channel k from column 5+4k: name, index k, unit, channel
        /// JSON, ended by an empty cell.
        /// </summary>
        public void GetConnectors(int DeviceNo, out string[,] Connectors, out int NrOfConnectors, out double[] Rates, out int NrOfRates)
        {
            if (intDebug > 0)
                Trace.WriteLine(string.Format("API: GetConnectors: {0}", DeviceNo));

            var settings = new JsonSerializerSettings()
            {
                TypeNameHandling = TypeNameHandling.Objects,
                ContractResolver = new AttributeContractResolver<IgnoreInTmsAttribute>()
            };
            settings.Converters.Add(new StringEnumConverter());

            List<Connector> connectors = Devices[DeviceNo].Connectors;
            NrOfConnectors = connectors.Count;
            // Starts at 8 columns for plain rows and widens for CAN connectors, reserving one
            // extra empty group of four: a CAN connector with 3 channels needs 5 + 4*4 = 21
            // columns, channels fill columns 5 to 16, and column 17 stays empty to end the list.
            int columns = 8;
            foreach (Connector connector in connectors)
                columns = Math.Max(columns, 5 + 4 * (connector.Channels.Count + 1));
            // One row more than there are connectors, so the last row stays null.
            Connectors = new string[NrOfConnectors + 1, columns];

            for (int i = 0; i < NrOfConnectors; i++)
            {
                Connector connector = connectors[i];
                // A connector without channels reports its own name and the unit marker "-1".
                if (connector.Channels.Count == 0)
                {
                    Connectors[i, 0] = connector.Name;
                    Connectors[i, 1] = "-1";
                    continue;
                }
                Channel channel = connector.Channels[0];
                Connectors[i, 0] = channel.Name;
                Connectors[i, 2] = channel.GetType().Name;
                // CAN rows use the per-channel layout; every other channel type fills the fixed
                // eight columns.
                if (channel is CanInChannel)
                {
                    Connectors[i, 3] = i.ToString();
                    Connectors[i, 4] = JsonConvert.SerializeObject(connector, settings);
                    for (int k = 0; k < connector.Channels.Count; k++)
                    {
                        Connectors[i, 5 + 4 * k] = connector.Channels[k].Name;
                        Connectors[i, 6 + 4 * k] = k.ToString();
                        // The unit comes from each channel's first signal, with null turned into
                        // "".
                        Connectors[i, 7 + 4 * k] = connector.Channels[k].Signals[0].Unit ?? "";
                        Connectors[i, 8 + 4 * k] = JsonConvert.SerializeObject(connector.Channels[k], settings);
                    }
                }
                else
                {
                    // Filter data comes from the first signal of the first channel.
                    Filter filter = channel.Signals[0].Filter;
                    Connectors[i, 1] = UnitOf(channel);
                    // Column 3 holds the filter's namespace-qualified class name, or "" when there
                    // is no filter.
                    Connectors[i, 3] = filter != null ? filter.GetType().FullName : "";
                    // Formatted in the current culture, so 100.5 reads "100,5" under a culture
                    // that uses a decimal comma.
                    Connectors[i, 4] = filter != null ? ((double)filter.CutOffFrequency).ToString(CultureInfo.CurrentCulture) : "";
                    Connectors[i, 5] = JsonConvert.SerializeObject(connector, settings);
                    Connectors[i, 6] = i.ToString();
                    // Column 7 repeats the unit from column 1.
                    Connectors[i, 7] = Connectors[i, 1];
                }
            }

            // Supported rates are asked for the whole device, with no signal given, and converted
            // from decimal to double.
            Rates = Devices[DeviceNo].GetSupportedSampleRates(null, false).Select(r => (double)r).ToArray();
            NrOfRates = Rates.Length;
        }

        /// <summary>
        /// For an analog input with a sensor, the sensor's unit wins over the signal's unit; a null
        /// result becomes "".
        /// </summary>
        private static string UnitOf(Channel channel)
        {
            var sensor = (channel as AnalogInChannel)?.Sensor;
            return (sensor != null ? sensor.Unit : channel.Signals[0].Unit) ?? "";
        }

        /// <summary>
        /// Reads TEDS from the connector and returns either an empty array when no sensor is found,
        /// or five strings: description, category description, unit, factor and offset. Problems
        /// are only traced.
        /// </summary>
        public void ReadTEDSInfo(int DeviceNo, int Connector, out string[] TedsInfo)
        {
            Trace.WriteLine(string.Format("API: ReadTEDSInfo Channel ({0})", (Connector + 1)));

            List<Problem> problems;
            Sensor sensor = Devices[DeviceNo].ReadTeds(Devices[DeviceNo].Connectors[Connector], out problems);
            foreach (Problem problem in problems)
                Trace.WriteLine(string.Format("API: Problem: {0}", problem.Message));

            TedsInfo = new string[0];
            // Factor and offset use the invariant culture, so 0.5 is always "0.5"; a missing
            // category gives "".
            if (sensor is object)
                TedsInfo = new[] { sensor.Description, sensor.Category?.Description ?? "", sensor.Unit,
                    sensor.Factor.ToString(CultureInfo.InvariantCulture), sensor.Offset.ToString(CultureInfo.InvariantCulture) };
        }

        /// <summary>
        /// Without a sensor the factor is 1 and the offset 0, which leaves values unscaled.
        /// </summary>
        public void GetUnit(int DeviceNo, int Connector, out string Unit, out double factor, out double offset)
        {
            Channel channel = Devices[DeviceNo].Connectors[Connector].Channels[0];
            var sensor = (channel as AnalogInChannel)?.Sensor;
            Unit = UnitOf(channel);
            factor = sensor != null ? sensor.Factor : 1;
            offset = sensor != null ? sensor.Offset : 0;
        }

        /// <summary>
        /// Filter type: one of FilterNames, or "Autofilter".
        /// </summary>
        public void GetFilter(int DeviceNo, int Connector, out char[] oFilterType, out int FilterTypeLen, out double Frequency, out double Samplerate)
        {
            // Only the first signal of the connector's first channel is read.
            Signal signal = Devices[DeviceNo].Connectors[Connector].Channels[0].Signals[0];
            // AutoFilter takes precedence over any filter object; otherwise the filter's exact
            // runtime class is looked up in FilterTypes and its name returned, with a missing
            // filter reported as "NoFilter".
            string filterType = signal.AutoFilter ? "Autofilter" : signal.Filter == null ? FilterNames[0] : FilterNames[Array.IndexOf(FilterTypes, signal.Filter.GetType())];
            // Returned as characters plus a length for callers that take a buffer and a size.
            oFilterType = filterType.ToCharArray();
            FilterTypeLen = oFilterType.Length;
            // Frequency is 0 when there is no filter object; the sample rate is converted from
            // decimal.
            Frequency = signal.Filter != null ? (double)signal.Filter.CutOffFrequency : 0;
            Samplerate = (double)signal.SampleRate;
        }

        /// <summary>
        /// strFilterType: one of FilterNames or a filter class name; a sample rate of 0 keeps the rate.
        /// </summary>
        public void SetFilter(int DeviceNo, int Connector, string strFilterType, double dblFrequency, double dblSamplerate)
        {
            // Compares case-insensitively with both the short name and the class name, so
            // "butterworth" and "ButterworthFilter" both give 2; if both lists matched at
            // different indexes, the later index would win.
            int intFiltertype = -1;
            for (int i = 0; i < FilterTypes.Length; i++)
                if (FilterNames[i].Equals(strFilterType, StringComparison.OrdinalIgnoreCase) || FilterTypes[i].Name.Equals(strFilterType, StringComparison.OrdinalIgnoreCase))
                    intFiltertype = i;
            // An unknown name only writes a trace and leaves the signal unchanged.
            if (intFiltertype < 0)
            {
                Trace.WriteLine(string.Format("API: SetFilter: unknown filter type {0}", strFilterType));
                return;
            }
            Signal signal = Devices[DeviceNo].Connectors[Connector].Channels[0].Signals[0];
            // Choosing an explicit filter turns auto filtering off.
            signal.AutoFilter = false;
            // A new filter object is created each time, so no other filter settings carry over;
            // only the cutoff is set.
            signal.Filter = (Filter)Activator.CreateInstance(FilterTypes[intFiltertype]);
            signal.Filter.CutOffFrequency = (decimal)dblFrequency;
            // 0 or a negative rate leaves the current sample rate in place.
            if (dblSamplerate > 0)
                signal.SampleRate = (decimal)dblSamplerate;
            // Any problem message from the device is traced and dropped here.
            AssignFirstChannel(DeviceNo, Connector, "SetFilter");
        }

        /// <summary>
        /// The new name is stored first and then assigned; ErrorInfo gets the first problem's
        /// message or "".
        /// </summary>
        public void SetChanName(int DeviceNo, int Connector, string ChName, out string ErrorInfo)
        {
            Devices[DeviceNo].Connectors[Connector].Channels[0].Name = ChName;
            ErrorInfo = AssignFirstChannel(DeviceNo, Connector, "SetChanName");
        }

        /// <summary>
        /// intFiltertype: 0 NoFilter, 1 Bessel, 2 Butterworth, 3 ButterworthFir, 4 LinearPhase;
        /// the cutoff frequency stays.
        /// </summary>
        public void SetChanFilterType(int DeviceNo, int Connector, int intFiltertype, out string ErrorInfo)
        {
            // Codes outside 0 to 4 are rejected before the signal is touched.
            if (intFiltertype < 0 || intFiltertype >= FilterTypes.Length)
            {
                ErrorInfo = string.Format("Unknown filter type {0}", intFiltertype);
                return;
            }
            Signal signal = Devices[DeviceNo].Connectors[Connector].Channels[0].Signals[0];
            // The old cutoff frequency, or 0 with no filter, is moved to the new filter object.
            decimal frequency = signal.Filter != null ? signal.Filter.CutOffFrequency : 0;
            signal.Filter = (Filter)Activator.CreateInstance(FilterTypes[intFiltertype]);
            signal.Filter.CutOffFrequency = frequency;
            ErrorInfo = AssignFirstChannel(DeviceNo, Connector, "SetChanFilterType");
        }

        public void SetChanFilterFreq(int DeviceNo, int Connector, int intFrequency, out string ErrorInfo)
        {
            Signal signal = Devices[DeviceNo].Connectors[Connector].Channels[0].Signals[0];
            // A NoFilter object is created if needed so there is somewhere to store the frequency.
            if (signal.Filter == null)
                signal.Filter = new NoFilter();
            // The integer argument becomes the cutoff frequency unchanged, so 500 sets 500.
            signal.Filter.CutOffFrequency = intFrequency;
            ErrorInfo = AssignFirstChannel(DeviceNo, Connector, "SetChanFilterFreq");
        }

        /// <summary>
        /// Sets or clears auto filtering on the first signal; problems are only traced.
        /// </summary>
        public void SetAutoFilter(int DeviceNo, int Connector, bool blnValue)
        {
            Devices[DeviceNo].Connectors[Connector].Channels[0].Signals[0].AutoFilter = blnValue;
            AssignFirstChannel(DeviceNo, Connector, "SetAutoFilter");
        }

        /// <summary>
        /// Hands the connector's first channel to the device; returns the first problem's message, else "".
        /// </summary>
        private string AssignFirstChannel(int DeviceNo, int Connector, string strCall)
        {
            // The trace uses a 1-based channel number.
            if (intDebug > 0)
                Trace.WriteLine(string.Format("API: {0} Channel ({1})", strCall, (Connector + 1)));

            List<Problem> problems;
            Devices[DeviceNo].AssignChannel(Devices[DeviceNo].Connectors[Connector].Channels[0], out problems);
            foreach (Problem problem in problems)
                Trace.WriteLine(string.Format("API: Problem in {0}: {1}", strCall, problem.Message));
            // Because severity is not checked, a warning also comes back as a non-empty message.
            return problems.Count != 0 ? problems[0].Message : "";
        }

        /// <summary>
        /// Connects a device into slot DeviceNo and reports the port it used through Port. A slot
        /// that already holds a connected device returns 0 and its port at once. Families are
        /// matched as exact lower-case strings, and any other string is treated as "mgcplus".
        /// </summary>
        public int ConnectDeviceCpp(
            string IPAdress,
            string Family,
            int DeviceNo,
            string SerialNumber,
            ref int Port)
        {
            int ErrorCode;

            if (intDebug > 0)
                Trace.WriteLine(string.Format("API: ConnectDevice1: {0} {1} {2}",
                IPAdress, Family, DeviceNo));

            ErrorCode = 0;
            // A slot that is empty or holds a disconnected device falls through to a fresh
            // connect.
            if (Devices[DeviceNo] != null)
                if (Devices[DeviceNo].IsConnected)
                {
                    Port = ((EthernetConnectionInfo)Devices[DeviceNo].ConnectionInfo).Port;
                    Trace.WriteLine(string.Format("API: IsConnected: IP {0} Port {1} SerNo {2}",
                        IPAdress, Port, SerialNumber));
                    return ErrorCode;
                }


            // The "mgcplus" and "pmx" families are built on fixed ports 7 and 55000.
            if (Family == "mgcplus")
                Devices[DeviceNo] = new MgcDevice(IPAdress, 7);
            else if (Family == "pmx")
                Devices[DeviceNo] = new PmxDevice(IPAdress, 55000);
            else if (Family == "quantumx")
            {
                // The quantumx family is scanned to find the device with this serial number so its
                // current port can be read.
                var devicesFound = _daqEnvironment.Scan(Family);
                // FirstOrDefault leaves the slot null when no scanned device has the serial
                // number.
                Devices[DeviceNo] = devicesFound.Where(i => i.SerialNo == SerialNumber).FirstOrDefault();
                try
                {
                    // If no device was found, the cast fails, the exception is traced, and Port
                    // keeps the caller's value.
                    Port = ((EthernetConnectionInfo)Devices[DeviceNo].ConnectionInfo).Port;
                    Trace.WriteLine(string.Format("API: Scanned: IP {0} Port {1} SerNo {2}",
                        IPAdress, Port, SerialNumber));
                }
                catch (Exception)
                {
                    Trace.WriteLine(string.Format("API: Scanned Info not available: IP {0} Port {1} SerNo {2}",
                        IPAdress, Port, SerialNumber));
                }
                // The scanned device is then replaced by a new QuantumXDevice built from the given
                // IP and the port just found.
                Devices[DeviceNo] = new QuantumXDevice(IPAdress, Port, 58000, 80); // with dynamic Port
            }
            else
                Devices[DeviceNo] = new MgcDevice(IPAdress, 7);

            try
            {
                List<Problem> problems = new List<Problem>();
                // Connect returns false along with a problem list; that gives -1 and traces each
                // problem.
                if (_daqEnvironment.Connect(Devices[DeviceNo], out problems))
                {
                    if (intDebug > 0)
                        Trace.WriteLine(string.Format("API: Device {0} is connected", Devices[DeviceNo].Name));
                }
                else
                {
                    ErrorCode = -1;
                    foreach (Problem problem in problems)
                    {
                        Trace.WriteLine(string.Format("API: Problem: {0}", problem.Message));
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorCode = -1;
                Trace.WriteLine(string.Format("{0} - {1}", ex.Message, ex));

            }
            return ErrorCode;
        }

        /// <summary>
        /// Like ConnectDeviceCpp, but the caller supplies the QuantumX port and no port is reported
        /// back; a slot that is already connected returns 0 unchanged.
        /// </summary>
        public int ConnectDevice(
            string IPAdress,
            string Family,
            int DeviceNo,
            int Port)
        {
            if (intDebug > 0)
                Trace.WriteLine(string.Format("API: ConnectDevice1: {0} {1} {2}",
                IPAdress, Family, DeviceNo));

            int ErrorCode = 0;

            // Only an existing connected device skips the reconnect.
            if (Devices[DeviceNo] != null)
                if (Devices[DeviceNo].IsConnected)
                    return ErrorCode;

            // Family choice and fixed ports match ConnectDeviceCpp, except that a QuantumX device
            // is built directly with the caller's port.
            if (Family == "mgcplus")
                Devices[DeviceNo] = new MgcDevice(IPAdress, 7);
            else if (Family == "pmx")
                Devices[DeviceNo] = new PmxDevice(IPAdress, 55000);
            else if (Family == "quantumx")
                Devices[DeviceNo] = new QuantumXDevice(IPAdress, Port, -1, -1);
            else
                Devices[DeviceNo] = new MgcDevice(IPAdress, 7);

            try
            {
                List<Problem> problems = new List<Problem>();
                if (_daqEnvironment.Connect(Devices[DeviceNo], out problems))
                {
                    if (intDebug > 0)
                        Trace.WriteLine(string.Format("API: Device {0} is connected", Devices[DeviceNo].Name));
                }
                else
                {
                    ErrorCode = -1;
                    foreach (Problem problem in problems)
                    {
                        Trace.WriteLine(string.Format("API: Problem: {0}", problem.Message));
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorCode = -1;
                Trace.WriteLine(string.Format("{0} - {1}", ex.Message, ex));

            }
            return ErrorCode;
        }


        /// <summary>
        /// Connects a device that is not put into any slot and hands it back through devDevice,
        /// even when the connection fails.
        /// </summary>
        public int ConnectDevice(
            out Device devDevice,
            string IPAdress,
            string Family)
        {
            int ErrorCode = 0;

            if (intDebug > 0)
                Trace.WriteLine(string.Format("API: ConnectDevice2: {0} {1} ",
                IPAdress, Family));

            // QuantumX uses fixed ports here instead of a scanned or given one.
            if (Family == "mgcplus")
                devDevice = new MgcDevice(IPAdress, 7);
            else if (Family == "pmx")
                devDevice = new PmxDevice(IPAdress, 55000);
            else if (Family == "quantumx")
                devDevice = new QuantumXDevice(IPAdress, 5001, 7411, 80);
            else
                devDevice = new MgcDevice(IPAdress, 7);

            try
            {
                List<Problem> problems = new List<Problem>();
                // A false result or an exception gives -1.
                if (_daqEnvironment.Connect(devDevice, out problems))
                {
                    if (intDebug > 0)
                        Trace.WriteLine(string.Format("API: Device {0} is connected", devDevice.Name));
                }
                else
                {
                    ErrorCode = -1;
                    foreach (Problem problem in problems)
                    {
                        Trace.WriteLine(string.Format("API: Problem: {0}", problem.Message));
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorCode = -1;
                Trace.WriteLine(string.Format("{0} - {1}", ex.Message, ex));

            }
            return ErrorCode;
        }

        /// <summary>
        /// Disconnects the device in the slot; any exception, including one from an empty slot, is
        /// only traced, and the slot keeps its object.
        /// </summary>
        public void DisConnectDevice(
            int DeviceNo
            )
        {
            if (intDebug > 0)
                Trace.WriteLine(string.Format("API: DisConnectDevice: {0}", DeviceNo));

            try
            {
                _daqEnvironment.Disconnect(Devices[DeviceNo]);
            }
            catch (Exception ex)
            {
                Trace.WriteLine(string.Format("{0} - {1}", ex.Message, ex));

            }
        }

        /// <summary>
        /// Only the first call after Init, Reset or the last StopMeasurement does any work;
        /// MeasurementIndex and Samplerate are traced but not otherwise used.
        /// </summary>
        public void PrepareMeasurement(int MeasurementIndex, int Samplerate)
        {
            if (!blnPrepared)
            {
                if (intDebug > 0)
                    Trace.WriteLine(string.Format("API: PrepareMeasurement: {0} {1} ", MeasurementIndex, Samplerate));

                try
                {
                    // Preparation always applies to slot 0 and the signals added there so far.
                    SELDAVIKMeasurements[0].daqMeasurement.PrepareDaq(10000, 3, 1000, true, true, 0, false);
                }
                catch (Exception ex)
                {
                    if (intDebug > 0)
                        Trace.WriteLine(string.Format("API: Problems in PrepareMeasurement:"));
                    Trace.WriteLine(string.Format("{0} - {1}", ex.Message, ex));

                }
                // Clearing blnStarted lets the following StartMeasurement start the run.
                blnStarted = false;
            }
            // Set even when PrepareDaq threw, so a later call does not try again.
            blnPrepared = true;
        }

        /// <summary>
        /// Adds NumberOfSignals signals from one device to measurement index MeasurementIndex.
        /// Signal i is channel CanSignalnumber[i] of connector Signalnumber[i]. Each one gets the
        /// requested rate, is appended to slot 0's list and is assigned to the device.
        /// SetSamplerate returns the requested rate, or the nearest supported rate when the device
        /// reports a problem.
        /// </summary>
        public int AddToMeasurement(
            int DeviceNo,
            int MeasurementIndex,
            int[] Signalnumber,
            int[] CanSignalnumber,
            int NumberOfSignals,
            double Samplerate,
            out double SetSamplerate)
        {
            if (intDebug > 0)
                Trace.WriteLine(string.Format("API: AddToMeasurement: Samplerate: {0} DeviceNo: {1} MeasurementIndex: {2}", Samplerate, DeviceNo, MeasurementIndex));

            // The group cursor wraps back to 0 after the fourth group.
            if (bufferOrder > 3)
                bufferOrder = 0;

            // If the current group belongs to another index, the cursor moves to a new group and
            // the task count grows. Example: index 0 adds first (group 0, 1 task), then index 2
            // adds (group 1, 2 tasks), then index 2 adds again and stays in group 1 with no new
            // task.
            if ((arrBufferPointer[bufferOrder] >= 0) && (arrBufferPointer[bufferOrder] != MeasurementIndex))
            {
                bufferOrder++;
                if ((NumberOfTasks < 0) || (NumberOfTasks > 3))
                    NumberOfTasks = 0;
                NumberOfTasks++;
            }
            else if (arrBufferPointer[bufferOrder] < 0)
            {
                // An unused group starts the first task; values outside 0 to 3 reset the count
                // before it is incremented, so it stays between 1 and 4.
                if ((NumberOfTasks < 0) || (NumberOfTasks > 3))
                    NumberOfTasks = 0;
                NumberOfTasks++;
            }

            // The first contribution replaces -1; later ones add, so adding 3 and then 2 signals
            // to one index gives 5.
            if (arrNumberOfSignals[MeasurementIndex] < 0)
                arrNumberOfSignals[MeasurementIndex] = NumberOfSignals;
            else
                arrNumberOfSignals[MeasurementIndex] = arrNumberOfSignals[MeasurementIndex] + NumberOfSignals;
            // Records which index owns the current group, the mapping FillMeasurementBuffer uses
            // to split the flat list.
            arrBufferPointer[bufferOrder] = MeasurementIndex;

            List<Signal> signals = new List<Signal>();
            SetSamplerate = Samplerate;

            // A lookup that fails for one entry is traced and skipped, and the loop moves on to
            // the next entry.
            for (int i = 0; i < NumberOfSignals; i++)
            {
                try
                {
                    signals.Add(Devices[DeviceNo].Connectors[Signalnumber[i]].Channels[CanSignalnumber[i]].Signals[0]);
                    if (intDebug > 0)
                        Trace.WriteLine(string.Format("API: AddToMeasurement: Added {0}.Connector: {1} Signal {2}", i, Signalnumber[i], CanSignalnumber[i]));
                }
                catch (Exception ex)
                {
                    Trace.WriteLine(string.Format("{0} - {1}", ex.Message, ex));

                }
            }
            List<Problem> problems;
            List<decimal> samplerateList;
            decimal bestSamplerate;
            foreach (Signal signal in signals)
            {
                // The requested rate is set before assignment so the device checks that rate.
                signal.SampleRate = (decimal)Samplerate;
                try
                {
                    // Appending in group order is required, because FillMeasurementBuffer walks
                    // the list in sequence, assuming each group's signals are consecutive.
                    SELDAVIKMeasurements[0].SELDAVIKSignals.Add(signal);
                }
                catch (Exception ex)
                {
                    Trace.WriteLine(string.Format("{0} - {1}", ex.Message, ex));

                }
                try
                {
                    Devices[DeviceNo].AssignSignal(signal, out problems);
                    if (problems.Count > 0)
                    {
                        Trace.WriteLine(string.Format("API: Problems in AddToMeasurement:"));
                        foreach (Problem problem in problems)
                        {
                            Trace.WriteLine(string.Format("API: Problem: {0}", problem.Message));
                            // For any problem whose text does not mention the filter frequency,
                            // the supported rate nearest the request is reported. With 1000
                            // requested and rates 600, 1200 and 2400, the distances are 400, 200
                            // and 1400, so 1200 is returned, while the signal keeps 1000.
                            if (!problem.Message.ToLower().Contains("the frequency of the filter"))
                            {
                                samplerateList = Devices[DeviceNo].GetSupportedSampleRates(signal, false);
                                var demandedSamplerate = signal.SampleRate;
                                bestSamplerate = samplerateList.OrderBy(item => Math.Abs(demandedSamplerate - item)).First();
                                SetSamplerate = (double)bestSamplerate;
                            }
                        }
                        // Only an error-level problem ends the call with -1; at that point the
                        // signals already appended stay in slot 0's list.
                        if (problems.HasError())
                        {
                            Trace.WriteLine("Preparation terminated (due to error).");
                            return -1;
                        }
                    }
                }
                catch (Exception ex)
                {
                    Trace.WriteLine(string.Format("{0} - {1}", ex.Message, ex));

                }
            }
            // The whole batch is registered with the measurement under this device.
            SELDAVIKMeasurements[0].daqMeasurement.AddSignals(Devices[DeviceNo], signals);
            // The index now owes a read, which holds back the next fill until it has collected.
            DataCollected[MeasurementIndex] = false;
            MeasurementStopped[MeasurementIndex] = false;
            MeasurementStarted[MeasurementIndex] = true;
            return 0;
        }

        /// <summary>
        /// Prefers Raw, then Buffered, and returns NotSupported when neither is offered.
        /// </summary>
        private DataAcquisitionMode ChooseBestPossibleDataAcquisitionMode(List<DataAcquisitionMode> possibleDataAcquisitionModes)
        {
            if (possibleDataAcquisitionModes.Contains(DataAcquisitionMode.Raw))
                return DataAcquisitionMode.Raw;
            else if (possibleDataAcquisitionModes.Contains(DataAcquisitionMode.Buffered))
                return DataAcquisitionMode.Buffered;
            else
                return DataAcquisitionMode.NotSupported;
        }

        /// <summary>
        /// Starts the acquisition in slot 0 once per prepared run, waiting first when an MgcDevice
        /// is among the slots. Returns -1 after tracing the failure and showing a modal error box.
        /// </summary>
        public int StartMeasurement(
            int MeasurementIndex
            )
        {
            int ErrorCode = 0;
            if (!blnStarted)
            {
                if (intDebug > 0)
                    Trace.WriteLine(string.Format("API: StartMeasurement"));

                try
                {
                    //ACHTUNG Zeitverzögerung MGC
                    for (int i = 1; i < Devices.Length; i++)
                    {
                        // The search starts at slot 1 and ends at the first empty slot, so only a
                        // block of consecutive filled slots is checked.
                        if (Devices[i] == null)
                        {
                            break;
                        }

                        if (Devices[i] is MgcDevice)
                        {
                            Trace.WriteLine(string.Format("MGC found"));
                            // A single 1.5 second pause covers all MgcDevices, because the loop
                            // breaks at the first one.
                            Thread.Sleep(1500); //1.5 so the device can change it's state.
                            break;
                        }
                    }

                    // The mode is chosen from those the prepared measurement offers.
                    var usedDataAcquisitionMode = ChooseBestPossibleDataAcquisitionMode(SELDAVIKMeasurements[0].daqMeasurement.GetPossibleDataAcquisitionModes());
                    Trace.WriteLine(string.Format("UsedDataAcquisitionMode: {0}", usedDataAcquisitionMode.ToString()));

                    // The value 8000 is passed through unchanged as StartDaq's second argument.
                    if (usedDataAcquisitionMode != DataAcquisitionMode.NotSupported)
                    {
                        SELDAVIKMeasurements[0].daqMeasurement.StartDaq(usedDataAcquisitionMode, 8000);
                        blnStarted = true;
                    }
                    else
                    {
                        // An unsupported mode throws inside the try, so it takes the same path as
                        // a start failure.
                        blnStarted = false;
                        throw new InvalidEnumArgumentException(usedDataAcquisitionMode.ToString() + " not supported.");
                    }
                }
                catch (Exception ex)
                {
                    blnStarted = false;
                    Trace.WriteLine(string.Format("{0} - {1}", ex.Message, ex));
                    // MessageBox.Show blocks the calling thread until the user closes the box.
                    MessageBox.Show(string.Format("{0} - {1}", ex.Message, ex), "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    ErrorCode = -1;

                }
            }
            return ErrorCode;
        }

        /// <summary>
        /// After this, the next GetSingleMeasurementValue for each device reads fresh values from
        /// the hardware.
        /// </summary>
        public int ResetSingleValues()
        {
            SingleValuesRead.Clear();
            return 0;
        }

        /// <summary>
        /// Returns one signal's latest single value. Signalnumber is a connector index and
        /// CanSignalnumber a signal index within that connector's channel 0. The first call per
        /// device since ResetSingleValues reads every signal of the device at once.
        /// </summary>
        public int GetSingleMeasurementValue(int DeviceNo, int Signalnumber, int CanSignalnumber, out double dblValue)
        {
            int ErrorCode = 0;

            // Later calls for the same device return values from that earlier read, so several
            // signals come from one hardware read.
            if (!SingleValuesRead.Contains(DeviceNo))
            {
                Devices[DeviceNo].ReadSingleMeasurementValueOfAllSignals();
                SingleValuesRead.Add(DeviceNo);
            }

            // dblValue stays 0 when the lookup or the cast fails, and the code becomes -1.
            dblValue = 0;
            try
            {
                // The value object must be a MeasurementValueBase<double>; any other type throws
                // and is caught.
                dblValue = ((MeasurementValueBase<double>)Devices[DeviceNo].Connectors[Signalnumber].Channels[0].Signals[CanSignalnumber].GetSingleMeasurementValue()).Value;
            }
            catch
            (Exception ex)
            {
                ErrorCode = -1;
                Trace.WriteLine(string.Format("{0} - {1}", ex.Message, ex));

            }
            return ErrorCode;
        }

        /// <summary>
        /// Writes an output value to one signal, using the same connector and signal indexing as
        /// GetSingleMeasurementValue.
        /// </summary>
        public int SetSingleMeasurementValue(int DeviceNo, int Signalnumber, int CanSignalnumber, double dblValue)
        {
            int ErrorCode = 0;

            try
            {
                var signal = Devices[DeviceNo].Connectors[Signalnumber].Channels[0].Signals[CanSignalnumber];

                // Analog outputs get the value as decimal; digital signals get it cast to
                // DigitalValueType, so 1.0 becomes enum value 1. Other signal types are ignored
                // and 0 is returned.
                if (signal is AnalogOutSignal)
                    Devices[DeviceNo].SetAnalogOut(signal as AnalogOutSignal, (decimal)dblValue);
                else if (signal is DigitalSignal)
                    Devices[DeviceNo].SetDigitalIO(signal as DigitalSignal, (DigitalValueType)dblValue);
            }
            catch
            (Exception ex)
            {
                ErrorCode = -1;
                Trace.WriteLine(string.Format("{0} - {1}", ex.Message, ex));

            }
            return ErrorCode; 
        }

        /// <summary>
        /// Hands out the values buffered for one measurement index. A new fill happens only after
        /// every counted index has collected the current one, so each fill serves each index once.
        /// Example with indexes 0 and 1 running: the first reads return nothing; then 0 triggers a
        /// fill and reads, 1 reads the same fill, and the next read by 0 fills again.
        /// </summary>
        public int GetMeasurementValues(
            int MeasurementIndex,
            out double[,] Signalvalues,
            out int NumberOfSignals,
            out int NumberOfValues)
        {
            int ErrorCode = 0;

            // Task counts are used as measurement indexes here, so the check covers indexes 0 to
            // NumberOfTasks-1.
            bool blnLastUsed = true;
            for (int i = 0; i < NumberOfTasks; i++)
                if (!DataCollected[i])
                    blnLastUsed = false;

            if (blnLastUsed)
            {
                // A fill error is returned as the code, but the values copied from that fill are
                // still handed out.
                ErrorCode = FillMeasurementBuffer();
                // After a fill, stopped indexes count as collected and running ones owe a read.
                for (int i = 0; i < NumberOfTasks; i++)
                {
                    if (MeasurementStopped[i])
                    {
                        DataCollected[i] = true;      // nicht die aktive Messung; Häkchen setzen, damit beim letzten ersetzt wird.
                    }
                    else
                        if (MeasurementStarted[i])
                        DataCollected[i] = false;
                }
            }

            // The calling index is marked as having read this fill.
            if (!DataCollected[MeasurementIndex])
                DataCollected[MeasurementIndex] = true;

            if (intDebug > 3)
                Trace.WriteLine(string.Format("API: GetMeasurementValues {0} ", MeasurementIndex));

            // Counts come from the last fill for this index; a value count of 0 gives a null
            // array.
            NumberOfSignals = arrNumberOfSignals[MeasurementIndex];
            NumberOfValues = arrNumberOfValues[MeasurementIndex];


            Signalvalues = null;
            // The result is copied into a new [signal, value] array sized exactly to this index's
            // counts.
            if (NumberOfValues > 0)
            {
                GC.Collect();
                Signalvalues = new double[NumberOfSignals, NumberOfValues];
                for (int i = 0; i < NumberOfSignals; i++)
                {
                    for (int j = 0; j < NumberOfValues; j++)
                    {
                        Signalvalues[i, j] = SignalBuffer[MeasurementIndex, i, j];
                    }
                }
            }
            // A second read before the next fill therefore returns null.
            arrNumberOfValues[MeasurementIndex] = 0;         //No more values left

            return ErrorCode;
        }

        /// <summary>
        /// Runs a fill without changing any collected flags.
        /// </summary>
        public void PrepareMeasurementBuffer()
        {
            FillMeasurementBuffer();
        }

        /// <summary>
        /// Pulls new values into slot 0's signals, splits the flat signal list into the groups
        /// recorded by AddToMeasurement, and copies each group into SignalBuffer under its
        /// measurement index. Returns -1 if the pull threw, but the copy still runs on whatever
        /// values the signals hold.
        /// </summary>
        private int FillMeasurementBuffer()
        {
            int ErrorCode;
            int valueCount;
            int i = 0;

            ErrorCode = 0;
            if (intDebug > 3)
                Trace.WriteLine(string.Format("API: FillMeasurementBuffer", intDebug));

            try
            {
                // The false argument is passed through unchanged to FillMeasurementValues.
                SELDAVIKMeasurements[0].daqMeasurement.FillMeasurementValues(false);
            }
            catch (Exception ex)
            {
                ErrorCode = -1;
                Trace.WriteLine(string.Format("FillMeasurementValues {0} - {1}", ex.Message, ex));

            }

            // Für jeden Task den Maximalwert bestimmen-----------------------------
            int NumberOfSignals = SELDAVIKMeasurements[0].SELDAVIKSignals.Count;
            // Tracks the largest updated count over all signals; it sizes the third dimension of
            // the buffer.
            int maxValueCount = 0;
            bufferOrder = 0;
            // SigCounter is the 1-based position of the current signal within its group.
            int SigCounter = 1;
            for (int ch = 0; ch < NumberOfSignals; ch++)
            {
                // Example: index 0 added 2 signals, then index 2 added 3. Signals 0 and 1 map to
                // index 0; at signal 2 the counter reaches 3, more than 2, so the cursor moves to
                // group 1 (index 2) and the counter restarts at 1.
                i = arrBufferPointer[bufferOrder];
                if (SigCounter > arrNumberOfSignals[i])
                {
                    bufferOrder++;
                    i = arrBufferPointer[bufferOrder];
                    SigCounter = 1;
                }
                SigCounter++;
                // Each signal's updated count overwrites the index's count, so the last signal in
                // a group sets the count for the whole group.
                valueCount = ((MeasurementValuesBase<double>)SELDAVIKMeasurements[0].SELDAVIKSignals[ch].ContinuousMeasurementValues).UpdatedValueCount;
                arrNumberOfValues[i] = valueCount;
                // Level 3 traces only signals that received values; levels above 3 trace every
                // signal.
                if ((intDebug == 3) && (valueCount > 0))
                {
                    Trace.WriteLine(string.Format("API: UpdatedValueCount Task {0}: {1} ", i, valueCount));
                    Trace.WriteLine(string.Format("API: UpdatedValueCount Signal {0}: {1} ", ch, valueCount));
                }
                if (intDebug > 3)
                {
                    Trace.WriteLine(string.Format("API: UpdatedValueCount Task {0}: {1} ", i, valueCount));
                    Trace.WriteLine(string.Format("API: UpdatedValueCount Signal {0}: {1} ", ch, valueCount));
                }
                // Taking the maximum lets one array hold every group.
                if (valueCount > maxValueCount)
                    maxValueCount = valueCount;
            }
            // Buffer für alle Messungen löschen--------------------------------------
            SignalBuffer = null;
            // The old buffer is released and collected before the new one is allocated, so both
            // are not held at once.
            GC.Collect();

            // Buffer (neu)erstellen--------------------------------------------------
            SignalBuffer = new double[SELDAVIKMeasurements.Length, NumberOfSignals, maxValueCount];

            // Messwerte reinkopieren-------------------------------------------------
            bufferOrder = 0;
            // The second pass walks the groups exactly as the first did.
            SigCounter = 1;
            for (int ch = 0; ch < NumberOfSignals; ch++)
            {
                i = arrBufferPointer[bufferOrder];
                if (SigCounter > arrNumberOfSignals[i])
                {
                    bufferOrder++;
                    i = arrBufferPointer[bufferOrder];
                    SigCounter = 1;
                }
                // Copies only as many values as this index's count, even if this signal has more.
                for (int iterator = 0; iterator < arrNumberOfValues[i]; iterator++)
                {
                    // The signal's position within its group becomes the second index, so each
                    // index's signals start at row 0.
                    SignalBuffer[i, SigCounter - 1, iterator] =
                        ((MeasurementValuesBase<double>)SELDAVIKMeasurements[0].SELDAVIKSignals[ch].ContinuousMeasurementValues).Values[iterator];
                }
                SigCounter++;
            }
            // bufferOrder is left on the last group walked.
            return ErrorCode;
        }
        /// <summary>
        /// Stops one measurement index. The acquisition itself stops only when exactly one task is
        /// counted; otherwise the others keep running and only the shared buffer is dropped.
        /// </summary>
        public void StopMeasurement(
            int MeasurementIndex
            )
        {
            if (intDebug > 0)
                Trace.WriteLine(string.Format("API: StopMeasurement {0} ", MeasurementIndex));

            // Example: with two tasks, stopping index 1 leaves one task and the acquisition
            // running; stopping index 0 afterwards calls StopDaq and clears the prepared and
            // started flags.
            if (NumberOfTasks == 1)
            {
                try
                {
                    SELDAVIKMeasurements[0].daqMeasurement.StopDaq();
                }
                catch (Exception ex)
                {
                    Trace.WriteLine(string.Format("{0} - {1}", ex.Message, ex));

                }

                // The group pointers and signal counts are not reset here; Reset restores them.
                bufferOrder = 0;
                NumberOfTasks = 0;
                blnPrepared = false;
                blnStarted = false;
            }
            // Values not yet read by other indexes are dropped with the buffer.
            SignalBuffer = null;
            GC.Collect();
            // After the branch above has already set the count to 0, Math.Max keeps it at 0
            // instead of -1.
            NumberOfTasks = Math.Max(0, NumberOfTasks - 1);
            // Marks the index as collected so it cannot hold back the next fill for indexes still
            // running.
            DataCollected[MeasurementIndex] = true;        //no need for Buffer refresh
            MeasurementStopped[MeasurementIndex] = true;

        }

        /// <summary>
        /// Starts five background threads with above-normal priority and the given stack size, all
        /// running w.DoWork, lets them run for 10 seconds, asks w to stop and joins all five.
        /// </summary>
        public int ProducerConsumerQueue(
            int intStacksize
            )
        {
            Thread[] Arbeiter;

            Worker w = new Worker();
            // The array has 20 entries, of which only the first five are used.
            Arbeiter = new Thread[20];

            try
            {
                for (int i = 0; i < 5; i++)
                {
                    Arbeiter[i] = new Thread(new ThreadStart(w.DoWork), intStacksize);
                    Arbeiter[i].Name = "Arbeiter";
                    Arbeiter[i].IsBackground = true;
                    Arbeiter[i].Priority = ThreadPriority.AboveNormal;
                    Arbeiter[i].Start();
                }
                // The threads run unchecked for this fixed 10 second period.
                Thread.Sleep(10000);
                w.RequestStop();

                // Join waits for each thread to leave DoWork after the stop request.
                for (int i = 0; i < 5; i++)
                {
                    Arbeiter[i].Join();
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(string.Format("{0} - {1}", ex.Message, ex));
                return -1;
            }
            return 0;
        }

        /// <summary>
        /// Handler bodies are empty; Terminate detaches both from the message broker.
        /// </summary>
        private void MessageBroker_DeviceConnected(object sender,
            DeviceEventArgs e)
        {
        }

        private void MessageBroker_DeviceDisconnected(object sender,
            DeviceEventArgs e)
        {
        }
    }

    /// <summary>
    /// Loops on a shared stop flag, writing a trace line every 1.5 seconds, until another thread
    /// calls RequestStop.
    /// </summary>
    class TraceWorker
    {
        /// <summary>
        /// volatile makes the loop read the current flag value each time, so a write from another
        /// thread is seen.
        /// </summary>
        private volatile bool _shouldStop;

        /// <summary>
        /// Each pass traces the managed thread id, so output from several threads can be told
        /// apart.
        /// </summary>
        public void DoWork()
        {
            while (!_shouldStop)
            {
                Trace.WriteLine(string.Format("VB  : {0}", Thread.CurrentThread.ManagedThreadId));
                // A stop request is noticed only after the current sleep ends, up to 1.5 seconds
                // later.
                Thread.Sleep(1500);
            }
            // Written once, when the loop exits.
            Trace.WriteLine(string.Format("VB  : stop"));
        }

        /// <summary>
        /// Only sets the flag; it does not wait for the loop to end.
        /// </summary>
        public void RequestStop()
        {
            _shouldStop = true;
        }
    }
}
