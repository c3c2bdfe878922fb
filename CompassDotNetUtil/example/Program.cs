using System;
using CompassDotNetUtil;

// Prints the serial ports this machine offers, as a COM caller of CAvailablePorts sees them.
static class Program
{
    static void Main()
    {
        IAvailableComPorts ports = new CAvailablePorts();
        foreach (SerialPorts port in ports.GetAvailablePorts(true))
            Console.WriteLine(port.PortName);
        Console.WriteLine("Count: " + ports.GetCountOfPorts);
    }
}
