/*
 * Lists USB serial readers on Windows from the registry. The usbser driver's Enum key gives a
 * count and a device ID per index. IDs with the matching USB vendor prefix are mapped to COM port
 * names through HARDWARE\DEVICEMAP\SERIALCOMM.
 */
using Microsoft.Win32;   
using System;
using System.Collections.Generic;
using System.Linq;  

namespace Quabera
{
    class ReaderPortWindows
    {
        public static Device[] GetUsbPorts()
        {
            RegistryKey enumKey, serialCommKey;
            string port = null;
            ushort count;
            uint i;
            string deviceId;
            Device d;
            List<Device> results = new List<Device>();
            try {
                enumKey = Registry.LocalMachine.OpenSubKey("SYSTEM")
                                   .OpenSubKey("CurrentControlSet")
                                   .OpenSubKey("Services")
                                   .OpenSubKey("usbser")
                                   .OpenSubKey("Enum");
                
                if(enumKey == null)
                    return results.ToArray();
                    
                // Count is read through the value's string form and parsed as a decimal number.
                count = UInt16.Parse(enumKey.GetValue("Count").ToString());
                for (i = 0; i < count; i++)
                {
                    deviceId = (string)enumKey.GetValue(i.ToString());
                    if (deviceId.StartsWith("USB\\Vid_197e", StringComparison.OrdinalIgnoreCase))
                    {
                        serialCommKey = Registry.LocalMachine.OpenSubKey("HARDWARE")
                                                          .OpenSubKey("DEVICEMAP")
                                                          .OpenSubKey("SERIALCOMM");
                        // The SERIALCOMM value name uses the index as three hex digits, so index
                        // 10 reads \device\USBSER00A.
                        port = (string)serialCommKey.GetValue(@"\device\USBSER" + i.ToString("X3"));
                        
                        d = new Device();
                        d.Name = "Quabera USB Reader";
                        d.Port = port;
                        results.Add(d);
                        
                    }
                }
            }
            catch { } 
            // Any registry failure, including a missing key in the chain, is swallowed, and the
            // readers found before it are returned.
            return results.ToArray();
        }

       
       
        
        
    }
}
