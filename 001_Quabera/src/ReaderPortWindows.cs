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
            RegistryKey key1, key2;
            string value = null;
            ushort j;
            uint i;
            string s;
            Device d;
            List<Device> results = new List<Device>();
            try {
                key1 = Registry.LocalMachine.OpenSubKey("SYSTEM")
                                   .OpenSubKey("CurrentControlSet")
                                   .OpenSubKey("Services")
                                   .OpenSubKey("usbser")
                                   .OpenSubKey("Enum");
                
                if(key1 == null)
                    return results.ToArray();
                    
                j = UInt16.Parse(key1.GetValue("Count").ToString());
                for (i = 0; i < j; i++)
                {
                    s = (string)key1.GetValue(i.ToString());
                    if (s.StartsWith("USB\\Vid_197e", StringComparison.OrdinalIgnoreCase))
                    {
                        key2 = Registry.LocalMachine.OpenSubKey("HARDWARE")
                                                          .OpenSubKey("DEVICEMAP")
                                                          .OpenSubKey("SERIALCOMM");
                        value = (string)key2.GetValue(@"\device\USBSER" + i.ToString("X3"));
                        
                        d = new Device();
                        d.Name = "Quabera USB Reader";
                        d.Port = value;
                        results.Add(d);
                        
                    }
                }
            }
            catch { } 
            return results.ToArray();
        }

       
       
        
        
    }
}
