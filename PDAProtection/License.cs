/*
 * Derives a short letter code from the device's hardware ID and checks a stored registration value
 * against a code computed from it and a caller-supplied keyword. GetRequestCode reads the ID
 * through GetDeviceId, folds its first 16 bytes into 4 by XOR, writes them as base-26 letters with
 * EncodeNumber, then appends a checksum letter and dashes. CheckRegistrationStatus recomputes that
 * request code and passes it to CreateRegistrationCode. There the code's UTF-16 bytes are XORed
 * with the repeated keyword, hashed with SHA256, folded to 8 bytes and encoded the same way. The
 * result is compared with the stored value after upper-casing it and stripping dashes and spaces.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Runtime.InteropServices;
using PDACommon.Cryptography;
using System.ComponentModel;

namespace PDAProtection
{
    class License
    {
        #region WindowsCE

        private const int ERROR_NOT_SUPPORTED = 50;
        private const int ERROR_INSUFFICIENT_BUFFER = 122;

        [DllImport("coredll.dll", SetLastError = true)]
        static extern bool KernelIoControl(int dwIoControlCode, IntPtr lpInBuf, int nInBufSize, byte[] lpOutBuf, int nOutBufSize, ref int lpBytesReturned);

        #endregion

        private static int METHOD_BUFFERED = 0;
        private static int FILE_ANY_ACCESS = 0;
        private static int FILE_DEVICE_HAL = 0x00000101;
        
        /// <summary>
        /// Evaluates to (0x101 &lt;&lt; 16) | (21 &lt;&lt; 2) = 0x01010054; static initializers run
        /// in textual order, so this must stay below the three fields it reads or it would see
        /// zeros.
        /// </summary>
        private static int IOCTL_HAL_GET_DEVICEID = ((FILE_DEVICE_HAL << 16) | (FILE_ANY_ACCESS << 14) | (21 << 2) | METHOD_BUFFERED);

        private static uint ALPHABET_SIZE = 26;
        /// <summary>
        /// A letter's index is its digit value 0–25, shared by EncodeNumber and AddChecksum.
        /// </summary>
        private static char[] ALPHABET = { 'A', 'B', 'C', 'D', 'E', 'F', 'G', 'H', 'I', 'J', 'K', 'L', 'M', 'N', 'O', 'P', 'Q', 'R', 'S', 'T', 'U', 'V', 'W', 'X', 'Y', 'Z' };

        public string GetRequestCode()
        {
            lock (typeof(License))
            {
                byte[] deviceId = this.GetDeviceId();

                // Too short an ID yields an empty string, which CheckRegistrationStatus treats as
                // not registered.
                if (deviceId.Length < 16)
                    return "";
                byte[] id = new byte[4];

                // Byte i is the XOR of ID bytes i, i+4, i+8 and i+12; any ID bytes past the 16th
                // are ignored.
                id[0] = (byte)(deviceId[0] ^ deviceId[4] ^ (deviceId[8] ^ deviceId[12]));
                id[1] = (byte)(deviceId[1] ^ deviceId[5] ^ (deviceId[9] ^ deviceId[13]));
                id[2] = (byte)(deviceId[2] ^ deviceId[6] ^ (deviceId[10] ^ deviceId[14]));
                id[3] = (byte)(deviceId[3] ^ deviceId[7] ^ (deviceId[11] ^ deviceId[15]));

                StringBuilder sb = new StringBuilder(8 * id.Length);

                for (int i = 0; i < id.Length; i++)
                {
                    // Building a 32-bit binary string with id[0] as the highest byte and parsing
                    // it gives a number below 2^32, so at most 7 letters plus a checksum, e.g.
                    // "ABCD-EFGH".
                    sb.Append(Convert.ToString(id[i], 2).PadLeft(8, '0'));
                }

                string encodedNumber = this.EncodeNumber(Convert.ToUInt64(sb.ToString(), 2));
                string editedProductId = this.AddChecksum(encodedNumber);
                return this.InsertDashes(editedProductId, 4).ToUpper();
            }
        }

        private string InsertDashes(string stringToFormat, int numberOfChars)
        {
            StringBuilder sb = new StringBuilder(stringToFormat);
            // The i++ inside Insert steps past the new dash before adding numberOfChars, so
            // "ABCDEFGH" becomes "ABCD-EFGH" with no trailing dash.
            for (int i = numberOfChars; i < sb.Length; i += numberOfChars)
            {
                sb.Insert(i++, "-");
            }
            return sb.ToString();
        }

        private string RemoveUnneededChars(string stringToFormat)
        {
            StringBuilder sb = new StringBuilder(stringToFormat);
            sb.Replace("-", "");
            sb.Replace(" ", "");
            return sb.ToString();
        }

        private string AddChecksum(string targetString)
        {
            StringBuilder sb = new StringBuilder(targetString);
            int checkSum = 0;
            for (int i = 0; i < sb.Length; i++)
            {
                // Sums letter values; for "BB" that is 1 + 1 = 2, so 'C' is appended, giving
                // "BBC".
                checkSum += Array.IndexOf(ALPHABET, sb[i], 0, (int)ALPHABET_SIZE);
            }
            sb.Append(ALPHABET[checkSum % ALPHABET_SIZE]);
            return sb.ToString();
        }

        /// <summary>
        /// Diese Methode prüft ob ein zuvor gespeicherter Wert mit dem aktuell berechneten
        /// Registrierungswert übereinstimmt.
        /// </summary>
        /// <param name="storedValue">Zuvor gespeicherter Registrierungswert</param>
        /// <returns>True: Gespeicherter Wert stimmt mit berechnetem Wert überein
        /// False: Gespeicherter Wert stimmt nicht überein</returns>
        public bool CheckRegistrationStatus(string storedValue, byte[] privateKeyword)
        {
            // storedValue must not be null, since ToUpper is called on it.
            lock (this)
            {
                // Aktuell berechete Anforderungsnummer abrufen (identisch mit der beim registrieren erzeugten)
                string requestCode = this.GetRequestCode();

                // A device without a usable ID can never be reported as registered.
                if (requestCode == null || requestCode == "")
                    return false;

                // Aus der Anforderungsnummer den Registrierungscode erzeugen(identisch mit dem beim registrieren erzeugten)
                string registrationCode = this.CreateRegistrationCode(requestCode, privateKeyword);

                // Gespeicherten-Registrierungswert mit aktuell-berechneten Registrierungswert vergleichen
                return registrationCode == this.RemoveUnneededChars(storedValue.ToUpper());
            }
        }

        private string CreateRegistrationCode(string requestCode, byte[] privateKeyword)
        {            
            // The request code arrives with dashes, so they are removed before hashing; the
            // checksum letter stays in.
            string strRequestCode = this.RemoveUnneededChars(requestCode).ToUpper();
            // UTF-16 uses two bytes per character, so an 8-letter code becomes 16 bytes.
            byte[] bRequestCode = Encoding.Unicode.GetBytes(strRequestCode);

            int requestCodeByteStrLength = bRequestCode.Length;
            int keywordLength = privateKeyword.Length;

            // divide privateKeyword string by characters
            byte[] keywordByte = new byte[requestCodeByteStrLength];

            // A shorter keyword is repeated cyclically: a 6-byte keyword over 16 bytes fills
            // k0..k5, k0..k5, k0..k3. A longer keyword is cut to length.
            if (requestCodeByteStrLength > keywordLength)
            {
                Array.Copy(privateKeyword, 0, keywordByte, 0, keywordLength);

                // add keywordLength characters from the start of privateKeyword to the remaining characters of keywordByte
                int keywordPos = keywordLength;
                int pos = 0;
                do
                {
                    if (pos == keywordLength)                
                        pos = 0;                    

                    keywordByte[keywordPos++] = privateKeyword[pos++];
                }
                while (keywordPos < requestCodeByteStrLength);
            }
            else
            {
                Array.Copy(privateKeyword, 0, keywordByte, 0, requestCodeByteStrLength);
            }

            // XOR the characters of bRequestCode with the correling bits of keyword in a separate array
            byte[] xorResultByteString = new byte[requestCodeByteStrLength];

            for (int i = 0; i < requestCodeByteStrLength; i++)
            {
                xorResultByteString[i] = (byte)(bRequestCode[i] ^ keywordByte[i]);
            }

            // The fold below reads digest indexes 0 to 31, so the digest must be at least 32
            // bytes.
            byte[] messageDigest = SHA256.MessageSHA256(xorResultByteString);

            byte[] id = new byte[8];

            // Byte i is the XOR of digest bytes i, i+8, i+16 and i+24.
            id[0] = (byte)(messageDigest[0] ^ messageDigest[8] ^ (messageDigest[16] ^ messageDigest[24]));
            id[1] = (byte)(messageDigest[1] ^ messageDigest[9] ^ (messageDigest[17] ^ messageDigest[25]));
            id[2] = (byte)(messageDigest[2] ^ messageDigest[10] ^ (messageDigest[18] ^ messageDigest[26]));
            id[3] = (byte)(messageDigest[3] ^ messageDigest[11] ^ (messageDigest[19] ^ messageDigest[27]));
            id[4] = (byte)(messageDigest[4] ^ messageDigest[12] ^ (messageDigest[20] ^ messageDigest[28]));
            id[5] = (byte)(messageDigest[5] ^ messageDigest[13] ^ (messageDigest[21] ^ messageDigest[29]));
            id[6] = (byte)(messageDigest[6] ^ messageDigest[14] ^ (messageDigest[22] ^ messageDigest[30]));
            id[7] = (byte)(messageDigest[7] ^ messageDigest[15] ^ (messageDigest[23] ^ messageDigest[31]));

            StringBuilder sb = new StringBuilder(8 * id.Length);

            // convert into 64bit binary string
            for (int i = 0; i < id.Length; i++)
            {
                sb.Append(Convert.ToString(id[i], 2).PadLeft(8, '0'));
            }

            // A 64-bit value yields up to 14 letters; unlike the request code, no checksum or
            // dashes are added, matching the stripped stored value.
            string encodedNumber = this.EncodeNumber(Convert.ToUInt64(sb.ToString(), 2));

            return (encodedNumber.ToUpper());
        }

        private string EncodeNumber(ulong number)
        {
            StringBuilder sb = new StringBuilder();

            // Digits come out least significant first: 27 gives 'B' then 'B', and 28 gives "CB".
            // Zero yields "A".
            sb.Append(ALPHABET[number % ALPHABET_SIZE]);

            ulong rest = number / ALPHABET_SIZE;            
            if (rest != 0)
                sb.Append(this.EncodeNumber(rest));            
            return sb.ToString();
        }

        private byte[] GetDeviceId()
        {
            // allocate initial buffer
            byte[] buffer = new byte[20];

            int bytesReturned = 0;
            bool success = false;
            int size = buffer.Length;
            // The first four bytes carry the buffer size to the driver.
            BitConverter.GetBytes(size).CopyTo(buffer, 0);

            while (!success)
            {
                if (KernelIoControl(IOCTL_HAL_GET_DEVICEID, IntPtr.Zero, 0, buffer, size, ref bytesReturned))
                {
                    success = true;
                }
                else
                {
                    int error = Marshal.GetLastWin32Error();
                    switch (error)
                    {
                        case ERROR_NOT_SUPPORTED:
                            throw new NotSupportedException("IOCTL_HAL_GET_DEVICEID is not supported on this device", new Win32Exception(error));

                        case ERROR_INSUFFICIENT_BUFFER:
                            // adjust the buffer according to the required size and try again
                            size = BitConverter.ToInt32(buffer, 0);
                            buffer = new byte[size];
                            BitConverter.GetBytes(size).CopyTo(buffer, 0);
                            break;

                        default:
                            throw new Win32Exception(error, "Unexpected error");
                    }
                }
            }

            // The header holds the preset ID offset and size at bytes 4 and 8 and the platform ID
            // offset and size at 12 and 16, with offsets counted from the buffer start.
            int presetIdOffset = BitConverter.ToInt32(buffer, 4);
            int presetIdSize = BitConverter.ToInt32(buffer, 8);

            int platformIdOffset = BitConverter.ToInt32(buffer, 12);
            int platformIdSize = BitConverter.ToInt32(buffer, 16);

            // The result is the preset ID followed directly by the platform ID.
            byte[] deviceId = new byte[presetIdSize + platformIdSize];

            for (int i = presetIdOffset; i < (presetIdOffset + presetIdSize); i++)
                deviceId[i - presetIdOffset] = buffer[i];

            for (int i = platformIdOffset; i < (platformIdOffset + platformIdSize); i++)
                deviceId[(i- platformIdOffset) + presetIdSize] = buffer[i];

            return deviceId;
        }
    }
}
