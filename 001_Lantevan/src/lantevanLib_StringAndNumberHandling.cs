/*
 * Byte and character conversions for raw data. The class trims trailing NUL padding, swaps the two
 * low bytes of an int, and builds signed or unsigned 16-bit values from two bytes with an optional
 * order swap.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Lantevan
{
    internal class lantevanLib_StringAndNumberHandling
    {
        protected internal string charToStr_V001(char[] data)
        {
            string teksti = new string(data);
            int viimeinen = data.Length - 1;
            // Scanning stops at index 1, so the first character is always kept.
            // {'A','B','\0','\0'} gives "AB", an all-NUL array keeps one character, and an empty
            // array gives "".
            for (viimeinen = data.Length - 1; viimeinen >= 1; viimeinen += -1)
            {
                if (data[viimeinen] > '\0')
                {
                    break;
                }
            }

            return Strings.Left(teksti, viimeinen + 1);
        }

        protected internal byte[] switchBytes_V001(int l)
        {
            byte[] b = BitConverter.GetBytes(l);
            // Only the two low bytes survive, high byte first on a little-endian machine, so
            // 0x1234 becomes {0x12, 0x34}.
            return new byte[] { b[1], b[0] };
        }

        protected internal short BytesToShort_V001(byte b, byte b2, bool pc)
        {
            // Without pc, b is the low byte and b2 the high byte, and pc swaps their roles.
            if (pc)
            {
                byte t = b;
                b = b2;
                b2 = t;
            }

            short shortValue;
            ushort ushortValue = (ushort)(b2 * 256 + b);
            // Values above 32767 wrap to negative by two's complement, so bytes 0xFF, 0xFF give
            // 65535 and then −1.
            if (ushortValue > 32767)
            {
                shortValue = (short)(ushortValue - 65536);
            }
            else
            {
                shortValue = (short)(b2 * 256 + b);
            }

            return shortValue;
        }

        protected internal ushort BytesToUShort_V001(byte b, byte b2, bool pc)
        {
            if (pc)
            {
                byte t = b;
                b = b2;
                b2 = t;
            }

            return (ushort)(b2 * 256 + b);
        }

        protected internal short UShortToShort_V001(ushort i)
        {
            short newone;
            if (i > 32767)
            {
                // 40000 becomes 40000 − 65536 = −25536.
                newone = (short)(i - 65536);
            }
            else
            {
                newone = (short)i;
            }

            return newone;
        }
    }
}
