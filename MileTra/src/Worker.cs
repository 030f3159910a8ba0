using System.Windows.Forms;
using Seldavik.Api.Common;
using Seldavik.Api.Common.Exceptions;
using Seldavik.Api.Common.Entities;
using Seldavik.Api.Common.Entities.Signals;
using System.Threading;
using System.Diagnostics;

using Newtonsoft.Json;



namespace MileTra
{
    public class Worker
    {
        private bool blnMessageIsOut;
        /// <summary>
        /// This is a plain method and not a constructor, so it only runs when called.
        /// </summary>
        public void New()
        {
            blnMessageIsOut = false;
        }

        // This method is called when the thread is started
        public void DoWork()
        {
            // This loop spins without waiting until RequestStop is called, keeping one core busy.
            while (!_shouldStop)
            {
                // The flag ensures the trace message is written only once per run.
                if (!blnMessageIsOut)
                {
                    System.Diagnostics.Trace.WriteLine("worker thread: working...");
                    blnMessageIsOut = true;
                }
            }
            System.Diagnostics.Trace.WriteLine("worker thread: terminating.");
        }

        public void RequestStop()
        {
            _shouldStop = true;
        }

        // Volatile is used as hint to the compiler that this data member will be 
        // accessed by multiple threads.
        private volatile bool _shouldStop;


    }
}
