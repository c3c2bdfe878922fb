/*
 * Drives __WaitForEvent_EventProvider against a fake COM connection point that records the
 * interface GUID it is asked for and keeps each advised sink under an increasing cookie.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices.ComTypes;
using CompassUtil;
using Xunit;

public class EventProviderTests
{
    // The COM server's side of the connection: the sinks advised to its __WaitForEvent point.
    class ConnectionPoint : IConnectionPoint, IConnectionPointContainer
    {
        public Guid Asked;
        public readonly Dictionary<int, object> Sinks = new Dictionary<int, object>();
        /// <summary>
        /// Cookies start at 1, so the test can reach the first sink as key 1 and the second as key
        /// 2.
        /// </summary>
        int next = 1;

        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP) { Asked = riid; ppCP = this; }
        public void Advise(object pUnkSink, out int pdwCookie) { pdwCookie = next++; Sinks.Add(pdwCookie, pUnkSink); }
        public void Unadvise(int dwCookie) { Sinks.Remove(dwCookie); }
        /// <summary>
        /// The provider here needs only FindConnectionPoint, Advise and Unadvise; the others throw
        /// so the test fails if it reaches them.
        /// </summary>
        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) { throw new NotImplementedException(); }
        public void GetConnectionInterface(out Guid pIID) { throw new NotImplementedException(); }
        public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC) { throw new NotImplementedException(); }
        public void EnumConnections(out IEnumConnections ppEnum) { throw new NotImplementedException(); }
    }

    [Fact]
    public void AddingAHandlerAdvisesASinkThatCallsItAndRemovingOrDisposingUnadvisesIt()
    {
        var server = new ConnectionPoint();
        __WaitForEvent_Event events = new __WaitForEvent_EventProvider(server);
        int first = 0, second = 0;
        __WaitForEvent_EventReceivedEventHandler firstHandler = () => first++;

        // Each added handler gets its own advised sink: the first gets cookie 1 and the second
        // gets cookie 2.
        events.EventReceived += firstHandler;
        events.EventReceived += () => second++;
        // The provider looks up the connection point by the GUID of the __WaitForEvent source
        // interface.
        Assert.Equal(typeof(__WaitForEvent).GUID, server.Asked);
        ((__WaitForEvent)server.Sinks[1]).EventReceived();
        Assert.Equal((1, 0), (first, second));

        // Removing a handler unadvises only that handler's cookie and leaves sink 2 bound to the
        // second handler.
        events.EventReceived -= firstHandler;
        Assert.Equal(new[] { 2 }, server.Sinks.Keys);
        ((__WaitForEvent)server.Sinks[2]).EventReceived();
        Assert.Equal((1, 1), (first, second));

        ((IDisposable)events).Dispose();
        // Disposing the provider unadvises every sink that is still advised.
        Assert.Empty(server.Sinks);
    }
}
