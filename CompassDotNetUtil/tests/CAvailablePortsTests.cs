/*
 * Checks that GetAvailablePorts(true) yields each distinct port name the machine reports, and that
 * GetCountOfPorts matches that real count.
 */
using System.IO.Ports;
using System.Linq;
using CompassDotNetUtil;
using Xunit;

public class CAvailablePortsTests
{
    [Fact]
    public void GetAvailablePortsListsEachSerialPortOfThisMachineOnceAndCountsThem()
    {
        IAvailableComPorts ports = new CAvailablePorts();
        var expected = SerialPort.GetPortNames().Distinct().OrderBy(n => n).ToArray();

        var names = ports.GetAvailablePorts(true).Select(p => p.PortName).OrderBy(n => n).ToArray();
        // A second call must not add duplicate entries or change the count checked below.
        ports.GetAvailablePorts(true);

        // With no ports the list holds a single "EMPTY" entry, while the count stays zero.
        Assert.Equal(expected.Length == 0 ? new[] { "EMPTY" } : expected, names);
        Assert.Equal(expected.Length, ports.GetCountOfPorts);
    }
}
