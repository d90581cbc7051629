/*
 * Peripheral commands for LEDs, inputs, outputs, relays, clock, antenna multiplexer and buzzer,
 * each sent as one Reader.StxEtxRequest. Arguments are encoded as fixed-width hex, except the
 * clock, which uses two-digit decimal fields.
 */
using System;
using System.Globalization;

namespace Quabera
{
    public class PeripheryControl
    {
        private Reader _reader;
        internal PeripheryControl(Reader reader)
        {
            _reader = reader;
        }
        public void LedControl(byte pattern)
        {
            _reader.StxEtxRequest("2003" + pattern.ToString("X2"));
        }
        public byte ReadDigitalInputs()
        {
            return byte.Parse(_reader.StxEtxRequest("2004").Substring(4), NumberStyles.HexNumber);
        }
        /// <summary>
        /// Mask and value both go as four hex digits, mask first.
        /// </summary>
        public void DigitalOutputControl(ushort mask, ushort value)
        {
            _reader.StxEtxRequest("2008" + mask.ToString("X4") + value.ToString("X4"));
        }
        public void RelayControl(ushort mask, ushort value)
        {
            _reader.StxEtxRequest("2009" + mask.ToString("X4") + value.ToString("X4"));
        }
        
        public DateTime ReadClock()
        {
            string s = _reader.StxEtxRequest("200A");
            DateTime d;
            try
            {
                // The payload after the code holds seconds, minutes, hours, a skipped two-digit
                // field, day, month and a two-digit year. Each field is read as decimal, and the
                // year gets 2000 added.
                d = new DateTime(2000 + int.Parse(s.Substring(16, 2)),
                    int.Parse(s.Substring(14, 2)), int.Parse(s.Substring(12, 2)),
                    int.Parse(s.Substring(8, 2)), int.Parse(s.Substring(6, 2)), int.Parse(s.Substring(4, 2)));
            }
            catch (ArgumentOutOfRangeException)
            {
                // Out-of-range fields give DateTime.MinValue instead of an exception, but
                // non-numeric fields still make int.Parse throw.
                d = DateTime.MinValue;
            }
            return d;
        }

        public void WriteClock()
        {
            WriteClock(DateTime.Now);
        }
        public void WriteClock(DateTime time)
        {
            // Fields are written in the order ReadClock reads them. The skipped field carries the
            // weekday, 00 for Sunday through 06, and the year is sent modulo 100.
            _reader.StxEtxRequest("200B" +
                time.Second.ToString("D2") +
                time.Minute.ToString("D2") +
                time.Hour.ToString("D2") +
                ((int)time.DayOfWeek).ToString("D2") +
                time.Day.ToString("D2") +
                time.Month.ToString("D2") +
                (time.Year % 100).ToString("D2"));
        }
        public MuxStep GetAntennaMuxStatus()
        {
            // The payload is four single hex digits: power, phase, primary port and secondary
            // port.
            string s = _reader.StxEtxRequest("200C").Substring(4);
            byte power = byte.Parse(s.Substring(0,1), NumberStyles.HexNumber);
            byte phase = byte.Parse(s.Substring(1,1), NumberStyles.HexNumber);
            byte primary = byte.Parse(s.Substring(2,1), NumberStyles.HexNumber);
            byte secondary = byte.Parse(s.Substring(3,1), NumberStyles.HexNumber);
            return new MuxStep(power, phase, primary, secondary);
        }
        public void SetAntennaMux(MuxStep step)
        {
            _reader.StxEtxRequest("200D" + step.Power.ToString("X1") + step.Phase.ToString("X1") + step.PrimaryPort.ToString("X1") + step.SecondaryPort.ToString("X1"));
        }
        public void Buzzer(ushort time)
        {
            _reader.StxEtxRequest("200F" + time.ToString("X4"));
        }
    }
}
