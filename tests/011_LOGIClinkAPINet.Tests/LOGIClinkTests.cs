using System.Collections.Generic;
using Xunit;

namespace LOGIClinkAPINet.Tests
{
    /// <summary>
    /// The LOGIClink API types with the dongle stand-in, called the way the communication
    /// library's LOGIClinkAPI calls them.
    /// </summary>
    public class LOGIClinkTests
    {
        private static LOGIClink ConnectFoundDongle(out ll_scan_result found)
        {
            var oWrapper = new LOGIClink(".");
            // The scan callback has to be registered before Scan so that found dongles raise
            // ScanCBEvent; exactly one is expected.
            oWrapper.setOnScanCallback();
            var results = new List<ll_scan_result>();
            oWrapper.ScanCBEvent += (s, e) => results.Add(e);
            Assert.Equal(ll_status_t.LL_STATUS_OK, oWrapper.Scan());
            found = Assert.Single(results);
            Assert.Equal(ll_status_t.Ok, oWrapper.Connect(found.intf, found.ID));
            return oWrapper;
        }

        // Example (README): scan, connect to the dongle found, set and get a field, disconnect.
        [Fact]
        public void ScanConnectSetGetFieldDisconnect()
        {
            using (var oWrapper = ConnectFoundDongle(out ll_scan_result found))
            {
                uint id = (uint)ll_parameterID_t.ll_par_led_intensity;
                // A field reads as uninitialized until it is first set.
                Assert.Equal(ll_status_t.ParUninitialized, oWrapper.GetField(id, ll_parameter_access_level_t.AppRW, out byte[] data));
                Assert.Equal(ll_status_t.Ok, oWrapper.SetField(id, ll_parameter_access_level_t.AppRW, new byte[] { 0x80 }));
                Assert.Equal(ll_status_t.Ok, oWrapper.GetField(id, ll_parameter_access_level_t.AppRW, out data));
                Assert.Equal(new byte[] { 0x80 }, data);
                // The extended read at the OEM access level still reports this parameter as
                // uninitialized.
                Assert.Equal(ll_status_t.ParUninitialized, oWrapper.GetFieldEx(true, id, ll_parameter_access_level_t.OemRWE, out data));

                Assert.Equal(ll_status_t.Ok, oWrapper.Disconnect());
                // After disconnecting, connecting with an id that does not match the found
                // dongle's reports ComNotOperational.
                Assert.Equal(ll_status_t.ComNotOperational, oWrapper.Connect(found.intf, new byte[] { 1, 2, 3 }));
            }
        }
    }
}
