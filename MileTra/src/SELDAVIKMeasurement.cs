/*
 * Pairs a DaqMeasurement with its list of Signal objects so both travel together as one value.
 */
using Seldavik.Api.Common;
using System.Collections.Generic;
using Seldavik.Api.Common.Entities.Signals;
using Seldavik.Api.Common.Exceptions;
using Newtonsoft.Json;
using System.Runtime;
using Seldavik.Api.Common.Entities;


namespace MileTra
{
    struct SELDAVIKMeasurement
    {
        public DaqMeasurement daqMeasurement;
        public List<Signal> SELDAVIKSignals;
    }
}
