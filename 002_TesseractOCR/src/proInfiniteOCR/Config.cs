/*
 * Holds five public settings with their defaults: the Vid text, a device memory flag, a picture
 * counter starting at zero, an empty settings folder path and a new Persistent instance.
 */
using System;
using System.IO.Ports;

namespace proInfiniteOCR
{
    class Config
    {
        public string Vid = "19AE";
        public bool DeviceHasMemory = false;
        public int PictureCounter = 0;
        public string UserSettingsFolder = String.Empty;
        public Persistent persistent = new Persistent();
    }
}
