using System;

namespace SelveLor
{
    /// <summary>
    /// The class parses the responses received from the scanner.
    /// </summary>
    internal sealed class ScannerResponse
    {
        /// <summary>
        /// The command type.
        /// </summary>
        CommandType cmdType;
        /// <summary>
        /// The destination address.
        /// </summary>
        byte dst;
        /// <summary>
        /// The source address.
        /// </summary>
        byte src;
        /// <summary>
        /// A dummy value.
        /// </summary>
        byte dummy;
        /// <summary>
        /// An expected stop byte.
        /// </summary>
        byte stop;
        /// <summary>
        /// An expected start byte.
        /// </summary>
        byte som;
        /// <summary>
        /// Did we send "ping" before?
        /// </summary>
        bool firstTime;
        /// <summary>
        /// The bus address.
        /// </summary>
        byte busAddress;

        /// <summary>
        /// Gets the command type.
        /// </summary>
        public CommandType CmdType
        {
            get
            {
                return cmdType;
            }
        }
        /// <summary>
        /// Set whether we are waiting for a "ping" response.
        /// </summary>
        public bool FirstTime
        {
            set
            {
                firstTime = value;
            }
        }
        /// <summary>
        /// Gets the bus address.
        /// </summary>
        public byte BusAddress
        {
            get
            {
                return busAddress;
            }
        }
        /// <summary>
        /// The constructor of the ScannerResponse class.
        /// </summary>
        /// <param name="dst">The destination address.</param>
        /// <param name="src">The source address.</param>
        internal ScannerResponse(byte dst, byte src)
        {
            this.dst = dst;
            this.src = src;
            // Frame markers: each valid frame begins with two 0xFF bytes and 0xFB and ends with
            // 0xFE.
            dummy = 0xFF;
            stop = 0xFE;
            som = 0xFB;
            firstTime = false;
            // The bus address starts as the expected source and only changes when a reply arrives
            // while FirstTime is set.
            busAddress = this.src;
        }

        /// <summary>
        /// Check the command for validity.
        /// </summary>
        /// <param name="index">The index where the check should starting from (0 or 2, if a dummy is found).</param>
        /// <param name="length">Length</param>
        /// <param name="data">The data array</param>
        /// <param name="countShifts">Number of shifts in the returned result.</param>
        /// <returns>Whether the CRC is valid</returns>
        private bool CheckCRC(uint index, uint length, byte[] data, ref uint countShifts)
        {
            byte temp = 0;
            byte crchigh = 0;
            byte crclow = 0;

            // The CRC covers every byte from index up to the last one, so the stop byte is left
            // out and the two CRC bytes are included.
            for (uint incr = index; incr < length - 1; incr++)
            {
                temp = crchigh;
                crchigh = crclow;
                crclow = temp;
                byte c = data[incr];

                // 0xF8 starts a two-byte escape; the pair is decoded to one byte and counted as
                // one, so the CRC runs over the decoded value.
                if (c == 0xF8)
                {
                    try
                    {
                        // When 0xF8 is the byte before the stop byte, data[incr + 1] is still in
                        // range because the loop stops one byte early.
                        CheckShiftSequence(ref c, data[incr + 1]);
                        incr++;
                        countShifts++;
                    }
                    catch (System.Exception)
                    { } // in the original driver nothing has been done
                }

                temp = (byte)(c ^ crclow);
                temp = (byte)(temp ^ (temp << 4));
                crchigh = (byte)(crchigh ^ (temp >> 4));
                crchigh = (byte)(crchigh ^ (temp << 3));
                crclow = (byte)(temp ^ (temp >> 5));
            }

            // Running the CRC over the data plus its own CRC bytes leaves both registers at zero
            // only when the frame is intact.
            if ((crchigh == 0) && (crclow == 0))
            {
                return true;
            }
  
            return false;
        }

        /// <summary>
        /// Check for shift sequences and if found then replace them with the adequate
        /// value.
        /// </summary>
        /// <param name="first">The current value pointed by the iterator</param>
        /// <param name="next">The next byte</param>
        private void CheckShiftSequence(ref byte first, byte next)
        {
            switch (next)
            {
                // Escape pairs 0xF8 followed by 0x00, 0x01, 0x02 or 0x03 stand for 0xF8, 0xFB,
                // 0xFD and 0xFE, the reserved marker values.
                case 0x00:
                    {
                        first = 0xF8;
                        return;
                    }
                case 0x01:
                    {
                        first = 0xFB;
                        return;
                    }
                case 0x02:
                    {
                        first = 0xFD;
                        return;
                    }
                case 0x03:
                    {
                        first = 0xFE;
                        return;
                    }
                // With any other second byte, first is left as 0xF8, but the caller still skips
                // the next byte and counts one shift.
                default:
                    {
                        return;
                    }
            }
        }

        /// <summary>
        /// The main response parser (see the original driver).
        /// </summary>
        /// <param name="receivedData">The data received from the PIC.</param>
        /// <param name="nLength">The length of the data.</param>
        /// <param name="error">The error code.</param>
        /// <param name="responseData">Raw data to be sent to the application.</param>
        /// <returns>Whether the response is valid</returns>
        public bool Parse(byte[] receivedData, uint nLength, out int error, out byte[] responseData)
        {
            error = 0;
            responseData = null;
            uint incrShift = 0;

            // i think here we cannot have a valid response
            if (nLength < 10)
            {
                error = (int)ResponseErrorCodes.INCONSISTENT_RESPONSE_DATA;
                return false;
            }

            incrShift = 0;
            // This scans for the 0xFF 0xFF 0xFB start so leading noise can be dropped; if no start
            // is found, incrShift ends at nLength - 3.
            for (; incrShift < (nLength - 3); incrShift++)
            {
                if ((receivedData[incrShift] == dummy) &&
                    (receivedData[incrShift + 1] == dummy) &&
                    (receivedData[incrShift + 2] == som))
                {
                    break;
                }
            }
            if (incrShift == 0)
            {
                return ParseGeneralResponse(receivedData, nLength, out error, out responseData);
            }

            // Only bytes before the start sequence are dropped; any bytes after the stop byte stay
            // in the frame.
            uint resultLen = nLength - incrShift;
            byte[] result = new byte[resultLen];
            for (int i = 0; i < resultLen; i++)
            {
                result[i] = receivedData[i + incrShift];
            }

            return ParseGeneralResponse(result, resultLen, out error, out responseData);
        }

        private bool ParseGeneralResponse(byte[] data, uint length,
            out int error, out byte[] responseData)
        {
            error = 0;
            responseData = null;
            uint nrShiftsSeq = 0;
            bool retVal = true;

            // The CRC starts at offset 2, after the two 0xFF bytes, so it begins at the 0xFB start
            // byte.
            if (CheckCRC(2, length, data, ref nrShiftsSeq) == true)
            {
                if (nrShiftsSeq > 0)// perhaps we have to change the received data
                {
                    // Escapes found during the CRC check mean the frame is longer than its decoded
                    // content, so it has to be unescaped before the fields are read.
                    return ParseGeneralResponseShiftSeq(data, length, nrShiftsSeq,
                        out error, out responseData);
                }
                else // no crc errors.
                {
                    return ParseRestOfData(data, length, out error, out responseData);
                }
            }
            else // error occured
            {
                error = (int)ResponseErrorCodes.CRC_ERROR;
                retVal = false;
            }

            return retVal;
        }

        private bool ParseGeneralResponseShiftSeq(byte[] data, uint length,
            uint nrShiftsSeq, out int error, out byte[] responseData)
        {
            error = 0;
            responseData = null;

            // replace:
            byte[] correctedData = new byte[length - nrShiftsSeq];
            uint countIter = 0;
            for (uint i = 0; i < length; i++, countIter++)
            {
                if ((data[i] == 0xF8) && (i + 1 < length))
                {
                    switch (data[i + 1])
                    {
                        case 0x00:
                            {
                                correctedData[countIter] = 0xF8;
                                i++;
                                continue;
                            }
                        case 0x01:
                            {
                                correctedData[countIter] = 0xFB;
                                i++;
                                continue;
                            }
                        case 0x02:
                            {
                                correctedData[countIter] = 0xFD;
                                i++;
                                continue;
                            }
                        case 0x03:
                            {
                                correctedData[countIter] = 0xFE;
                                i++;
                                continue;
                            }
                        default:
                            // unknown symbol.
                            {
                                // As in CheckCRC, the pair with an unknown second byte counts as
                                // one shift: the 0xF8 is kept and the second byte skipped.
                                correctedData[countIter] = 0xF8;
                                i++;
                                continue;
                            }
                    }
                }
                correctedData[countIter] = data[i];
            }

            return ParseRestOfData(correctedData, (length - nrShiftsSeq), out error, out responseData);
        }

        private bool ParseRestOfData(byte[] data, uint length, out int error, out byte[] responseData)
        {
            responseData = null;
            bool retval = true;

            // data must start with dummy and end with stop
            if ((data[0] == dummy) && (data[1] == dummy) && (data[2] == som) &&
                (data[length - 1] == stop))
            {
                // the source address is correct or it is a 'ping', and we are at the right destination
                if (((data[4] == src) || (firstTime == true)) && (data[3] == dst))
                {
                    ParseImportantData(data, length, out error, out responseData, false);
                }
                else if ((data[4] != src) && (firstTime == false) && (data[3] == dst))
                {
                    error = (int)ResponseErrorCodes.INCONSISTENT_RESPONSE_DATA;
                    retval = false;
                }
                else if (data[5] == 0x00) // means COMMAND_PING
                {
                    ParseImportantData(data, length, out error, out responseData, true);
                }
                else if (data[3] == 0x00)
                {
                    ParseImportantData(data, length, out error, out responseData, false);
                }
                else
                {
                    error = (int)ResponseErrorCodes.NOT_CURRENT_PIC_RESPONSE;
                    retval = false;
                }
            }
            else
            {
                error = (int)ResponseErrorCodes.INCONSISTENT_RESPONSE_DATA;
                retval = false;
            }

            return retval;
        }

        private void ParseImportantData(byte[] data, uint length, out int error, out byte[] responseData,
            bool readiness)
        {
            responseData = null;
            // Fixed frame offsets: 3 is destination, 4 is source, 5 is command, 6 is the reader's
            // error code, and the payload starts at 7.
            cmdType = (SelveLor.CommandType)data[5];
            error = data[6];
            if (firstTime)
            {
                // While a ping is awaited, the replying reader's source address becomes the bus
                // address used afterwards.
                busAddress = data[4];
            }
            if (readiness == true)
            {
                // For a ping reply, the only data returned is the responder's address.
                responseData = new byte[1];
                responseData[0] = data[4];
            }
            else if (length > 10)
            {
                responseData = new byte[length - 10]; // we have 7 valuable bytes on left and 3 (dummy, stop) on the right
                for (int index = 0; index < (length - 10); index++)
                {
                    responseData[index] = data[7 + index];
                }
            }
        }
    }
}
