/*
 * Declares, without implementing, a device-and-measurement contract covering library lifecycle,
 * device scanning and connection, connector and channel setup, and measurement runs. Devices are
 * addressed by an integer DeviceNo, and measurements by an integer MeasurementIndex shared across
 * the measurement methods. Results come back as int return values or out parameters, and arrays
 * are returned alongside separate count parameters.
 */
using System.Runtime.InteropServices;
using System.Runtime;

namespace MileTra
{
    /// <summary>
    /// exlib C? API
    /// </summary>
    public interface IExlib
    {
        int Test(VariantWrapper[] Numbers);
        int CheckLicense();
        int Init(double NoValueValue);
        int Reset();
        int Terminate();
        int SetChannel(string serializedChannel, int DeviceNo, int Connector, int Channel);
        int SetConnector(string serializedConnector, int DeviceNo, int Connector);
        /// <summary>
        /// Devices comes back as a two-dimensional string table, with its count given separately in
        /// NrOfDevices.
        /// </summary>
        int Scan(string Family, out string[,] Devices, out int NrOfDevices);
        int ScanTest();
        int ConnectDevice(string IPAdress, string Family, int DeviceNo, int Port);
        /// <summary>
        /// Port is passed by ref, so an implementation can both read the caller's value and
        /// overwrite it.
        /// </summary>
        int ConnectDeviceCpp(string IPAdress, string Family, int DeviceNo, string SerialNumber, ref int Port);
        void DisConnectDevice(int DeviceNo);
        void GetConnectors(int DeviceNo, out string[,] Connectors, out int NrOfConnectors, out double[] Rates, out int NrOfRates);
        void ReadTEDSInfo(int DeviceNo, int Connector, out string[] TedsInfo);
        void SetZero(int DeviceNo, int Connector, out string ErrorInfo);
        void GetUnit(int DeviceNo, int Connector, out string Unit, out double factor, out double offset);
        /// <summary>
        /// The filter type comes back as a char array plus FilterTypeLen, while SetFilter takes it
        /// as a string.
        /// </summary>
        void GetFilter(int DeviceNo, int Connector, out char[] oFilterType, out int FilterTypeLen, out double Frequency, out double Samplerate);
        void SetFilter(int DeviceNo, int Connector, string strFilterType, double dblFrequency, double dblSamplerate);
        void SetChanName(int DeviceNo, int Connector, string ChName, out string ErrorInfo);
        void SetChanFilterType(int DeviceNo, int Connector, int intFiltertype, out string ErrorInfo);
        void SetChanFilterFreq(int DeviceNo, int Connector, int intFrequency, out string ErrorInfo);
        void SetAutoFilter(int DeviceNo, int Connector, bool blnValue);
        void SetChanSensor(int DeviceNo, int ChannelNo, string SensorName, string DBName, out string ErrorInfo);
        void PrepareMeasurement(int MeasurementIndex, int Samplerate);
        /// <summary>
        /// Takes a requested Samplerate and reports the applied rate through SetSamplerate;
        /// NumberOfSignals is passed explicitly beside the two signal-number arrays.
        /// </summary>
        int AddToMeasurement(int DeviceNo, int MeasurementIndex, int[] Signalnumber, int[] CanSignalnumber, int NumberOfSignals, double Samplerate, out double SetSamplerate);
        int StartMeasurement(int MeasurementIndex);
        int ResetSingleValues();
        int GetSingleMeasurementValue(int DeviceNo, int Signalnumber, int CanSignalnumber, out double dblValue);
        int SetSingleMeasurementValue(int DeviceNo, int Signalnumber, int CanSignalnumber, double dblValue);
        int GetMeasurementValues(int MeasurementIndex, out double[,] Signalvalues, out int NumberOfSignals, out int NumberOfValues);
        void StopMeasurement(int MeasurementIndex);
        void PrepareMeasurementBuffer();
        int ProducerConsumerQueue(int intStacksize);
        void SetDebugLevel(int intDebugLevel);
        void SetVirtualChannels(int UseVirtualChannels);
        void GetTestStructArray(out TestStruct[,] test_struct_array);
    }
}
