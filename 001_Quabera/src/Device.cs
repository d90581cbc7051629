/*
 * Plain record of a found reader. Network discovery fills the MAC, address and name, and port
 * enumeration fills the port and name.
 */
using System.Linq;
using System.Text;
using System.Net;
using System.Net.NetworkInformation;

namespace Quabera
{
    public class Device
    {
        public PhysicalAddress Mac;
        public IPAddress Address;
        public string Port;
        public string Name;
        /// <summary>
        /// Connection target handed to Reader. A set Port wins over Address, and null comes back
        /// when neither is set.
        /// </summary>
        public string Target
        {
            get
            {
                if (Port != null)
                {
                    return this.Port;
                }
                else if (this.Address != null)
                {
                    return this.Address.ToString();
                }
                else
                    return null;
            }
        }
        /// <summary>
        /// Appends each part only when it is present, so Name "X" with Port "COM3" and no address
        /// gives "X (COM3)".
        /// </summary>
        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(Name);
            if (Address != null)
            {
                sb.Append(" (" + Address.ToString() + ")");
            }
            if (Port != null)
            {
                sb.Append(" (" + Port + ")");
            }
            return sb.ToString();
        }
        
    }
}
