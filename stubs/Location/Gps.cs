// Stand-in for the handheld's GPS library Microsoft.WindowsMobile.Samples.Location (a device that
// can't be had here). Only the members Route Management uses. While open, a worker thread reports
// the device state once and then, every second, the position set in the environment variable
// GPS_POSITION ("latitude longitude", e.g. "19.4326 -99.1332"); with none set (or one that does not
// parse) the position has no fix: latitude and longitude are reported invalid.
using System;
using System.Globalization;
using System.Threading;

namespace Microsoft.WindowsMobile.Samples.Location
{
    public delegate void LocationChangedEventHandler(object sender, LocationChangedEventArgs args);
    public delegate void DeviceStateChangedEventHandler(object sender, DeviceStateChangedEventArgs args);

    public class GpsPosition
    {
        double latitude, longitude;
        bool valid;

        internal GpsPosition(string setting)
        {
            string[] parts = (setting ?? "").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            valid = parts.Length == 2
                && double.TryParse(parts[0], NumberStyles.Float, CultureInfo.InvariantCulture, out latitude)
                && double.TryParse(parts[1], NumberStyles.Float, CultureInfo.InvariantCulture, out longitude);
        }

        public double Latitude { get { return latitude; } }
        public double Longitude { get { return longitude; } }
        public bool LatitudeValid { get { return valid; } }
        public bool LongitudeValid { get { return valid; } }
    }

    public class LocationChangedEventArgs : EventArgs
    {
        public LocationChangedEventArgs(GpsPosition position) { Position = position; }

        public GpsPosition Position { get; private set; }
    }

    public class DeviceStateChangedEventArgs : EventArgs
    {
    }

    public class Gps
    {
        volatile bool opened;
        ManualResetEvent stop;

        public event LocationChangedEventHandler LocationChanged;
        public event DeviceStateChangedEventHandler DeviceStateChanged;

        public bool Opened { get { return opened; } }

        public void Open()
        {
            if (opened) return;
            opened = true;
            stop = new ManualResetEvent(false);
            ManualResetEvent myStop = stop;
            Thread worker = new Thread(() => Run(myStop));
            worker.IsBackground = true;
            worker.Start();
        }

        public void Close()
        {
            if (!opened) return;
            opened = false;
            stop.Set();
        }

        void Run(ManualResetEvent myStop)
        {
            DeviceStateChangedEventHandler state = DeviceStateChanged;
            if (state != null && !myStop.WaitOne(0))
                state(this, new DeviceStateChangedEventArgs());
            while (!myStop.WaitOne(0))
            {
                LocationChangedEventHandler location = LocationChanged;
                if (location != null)
                    location(this, new LocationChangedEventArgs(new GpsPosition(Environment.GetEnvironmentVariable("GPS_POSITION"))));
                myStop.WaitOne(1000);
            }
        }
    }
}
