/*
 * Runs one whole MileTra session from a console: initialise, scan every family, connect the first
 * device found, print its connectors and sample rates, then prepare, add to and start a
 * measurement, poll its values five times and shut everything down in reverse order. Device number
 * 1 and measurement number 0 are the handles that tie the later calls together.
 */
using System;
using System.Threading;
using MileTra;

namespace MileTraExample
{
    /// <summary>
    /// A caller's part: scan, connect the first device, list its connectors, measure its first two
    /// connectors for a second.
    /// </summary>
    public static class Program
    {
        [STAThread]
        public static void Main()
        {
            var api = new Exlib();
            api.Init(1.0E+07);

            api.Scan("all", out string[,] devices, out int nrOfDevices);
            Console.WriteLine("Scan: {0} devices", nrOfDevices);
            for (int i = 0; i < nrOfDevices; i++)
                Console.WriteLine("  {0}|{1}|{2}|{3}|{4}", devices[i, 0], devices[i, 1], devices[i, 2], devices[i, 3], devices[i, 4]);
            // With no device found, devices[0, …] below would be out of range, so the session ends
            // here.
            if (nrOfDevices == 0)
                return;

            // Column 4 must parse as an integer or int.Parse throws; the 1 is the device number
            // later passed to GetConnectors, AddToMeasurement and DisConnectDevice.
            int result = api.ConnectDevice(devices[0, 2].Trim(), devices[0, 3].Trim().ToLower(), 1, int.Parse(devices[0, 4]));
            Console.WriteLine("ConnectDevice {0}: {1}", devices[0, 0].Trim(), result);

            api.GetConnectors(1, out string[,] connectors, out int nrOfConnectors, out double[] rates, out int nrOfRates);
            Console.WriteLine("Connectors: {0}, sample rates: {1}", nrOfConnectors, string.Join(" ", rates));
            // CanInChannel rows show columns 5 and 9 in place of column 3, and column 4 text
            // longer than 20 characters is shortened to an ellipsis.
            for (int i = 0; i < nrOfConnectors; i++)
                Console.WriteLine("  {0}|{1}|{2}|{3}|{4}", connectors[i, 0], connectors[i, 1], connectors[i, 2],
                    connectors[i, 2] == "CanInChannel" ? connectors[i, 5] + "|" + connectors[i, 9] : connectors[i, 3], connectors[i, 4].Length > 20 ? "…" : connectors[i, 4]);

            api.PrepareMeasurement(0, 100);
            result = api.AddToMeasurement(1, 0, new[] { 0, 1 }, new[] { 0, 0 }, 2, 100, out double setSamplerate);
            Console.WriteLine("AddToMeasurement: {0}, sample rate {1}", result, setSamplerate);
            Console.WriteLine("StartMeasurement: {0}", api.StartMeasurement(0));
            for (int n = 0; n < 5; n++)
            {
                api.GetMeasurementValues(0, out double[,] values, out int nrOfSignals, out int nrOfValues);
                Console.WriteLine("GetMeasurementValues: {0} signals, {1} values", nrOfSignals, nrOfValues);
                // The nrOfValues > 0 check skips printing when a poll brings no values, since
                // nrOfValues - 1 would then index -1.
                for (int s = 0; s < nrOfSignals && nrOfValues > 0; s++)
                    Console.WriteLine("  {0}: {1:0.000} {2:0.000} … {3:0.000}", connectors[s, 0], values[s, 0], values[s, 1], values[s, nrOfValues - 1]);
                // Five polls 250 ms apart span about one second of measurement.
                Thread.Sleep(250);
            }
            api.StopMeasurement(0);
            api.DisConnectDevice(1);
            api.Terminate();
            Console.WriteLine("Terminated");
        }
    }
}
