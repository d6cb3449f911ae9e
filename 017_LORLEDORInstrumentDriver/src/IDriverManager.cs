/*
 * Contract for choosing and loading an instrument driver for a connection and for listing the
 * discovered driver types.
 */
using LORLEDOR.Communication;
using System;
using System.Collections.Generic;
using System.Reflection;

namespace LORLEDOR.Instrument.Driver
{
    public interface IDriverManager
    {
        IDriver FindCompatibleDriver(ICommunicationConnection connection, IInstrument instrument, int instrumentAddress);

        IList<Tuple<Type, Assembly>> DriverTypes { get; }
    }
}
