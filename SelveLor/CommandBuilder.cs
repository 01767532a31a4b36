/*
 * Turns a command type, a destination and a source address into a byte frame for a reader, with an
 * optional payload. GetCommand picks one private builder by command type, and for configure
 * commands by the opcode set beforehand. Each builder lays out the unescaped message in msgData
 * and runs BuildCRC over it. That returns the checksum and the number of payload bytes that need
 * escaping, which sets the output size. The builder then writes the header, the escaped payload,
 * the escaped checksum from CalculateCrcLength and the stop byte. Escaping replaces 0xF8, 0xFB,
 * 0xFD and 0xFE with 0xF8 followed by 0x00 to 0x03 in that order.
 */
namespace SelveLor
{
    /// <summary>
    /// Builds one framed message for a reader: two 0xFF filler bytes, 0xFD start, destination,
    /// source, command byte, stuffed payload, stuffed two-byte checksum, then a 0xFE stop byte.
    /// </summary>
    internal sealed class CommandBuilder
    {
        /// <summary>
        /// Cast to byte, this becomes the command byte at index 5 of every frame. It is also the
        /// key GetCommand switches on, so one instance always builds the same kind of frame.
        /// </summary>
        private CommandType cmdType;
        private byte dst;
        private byte src;

        private byte dummy;
        private byte stop;
        private byte soc;

        private RFIDDeviceType deviceType;

        /// <summary>
        /// Read only on the configure path. It picks between the reset/read-all builder and the
        /// write-all builder, and it is written at index 7 by every builder that has the 0x02
        /// header byte.
        /// </summary>
        private byte configOpcode;
        private bool sendSerialNumber;            

        /// <summary>
        /// Only these three values come from the caller. The setters below are applied afterwards
        /// and must run before GetCommand where the chosen builder reads them.
        /// </summary>
        internal CommandBuilder(CommandType cmdType, byte dst, byte src)
        {
            this.cmdType = cmdType;
            this.dst = dst;
            this.src = src;
            // Filler, stop and start values are fixed per instance; together with 0xF8 they are
            // the four bytes the stuffing step escapes.
            this.dummy = 0xFF;
            this.stop = 0xFE;
            this.soc = 0xFD;
        }

        internal RFIDDeviceType DeviceType
        {
            set
            {
                this.deviceType = value;
            }
        }

        /// <summary>
        /// Write-only. For CONFIGUREREADER it must be assigned before GetCommand, because its
        /// default of 0 matches no opcode case and command would stay null.
        /// </summary>
        internal byte ConfigOpcode
        {
            set
            {
                this.configOpcode = value;
            }
        }        

        internal bool SendSerialNumber
        {
            set
            {
                this.sendSerialNumber = value;
            }
        }

        /// <summary>
        /// Leaves command null for command types not listed, and for CONFIGUREREADER when the
        /// opcode set through ConfigOpcode is not 62, 65 or 56. Every branch except the no-payload
        /// group reads additionalData.Length, so additionalData must not be null there.
        /// </summary>
        internal void GetCommand(out byte[] command, byte[] additionalData)
        {
            // An out parameter must be assigned on every path, and setting it first makes null the
            // result for any case that builds nothing.
            command = null;

            switch (this.cmdType)
            {
                // These five types share the builder with no payload, so additionalData is not
                // read for them and may be null here.
                case CommandType.RESET:                
                case CommandType.VERSIONREQUEST:                                
                case CommandType.GLOBALSCANNERREQUEST:
                case CommandType.TIMINGREQUEST:                
                case CommandType.POLLINGREQUEST:
                    this.VerResGlobTimePoll(out command);
                    break;

                // ConfigOpcode must be set before calling for this type, because the opcode picks
                // the builder and is also sent as a frame byte.
                case CommandType.CONFIGUREREADER:                
                    // 62 and 65 lead to the builder without payload and 56 to the one with a
                    // payload. The break inside this nested switch leaves only the inner switch,
                    // and the outer break follows.
                    switch (this.configOpcode)
                    {
                        case 62:
                        case 65:
                            this.CommandResetReadAll(out command);
                            break;
                        case 56:
                            this.CommandWriteAll(out command, additionalData);
                            break;
                    }
                    break;

                // Three types share one builder, so their frames differ only in the command byte
                // and in whatever payload the caller passes.
                case CommandType.SET_UNSET_ANTENNARANGE:
                case CommandType.INVENTORYREQUEST:
                case CommandType.SET_UNSET_TRIGGER:
                    this.InventoryTriggerAntenna(out command, additionalData);
                    break;

                case CommandType.CHANGEADDRESS:
                    this.CommandChangeAddress(out command, additionalData);
                    break;

                case CommandType.CHANGEBAUDRATE:
                    this.CommandChangeBaudRate(out command, additionalData);
                    break;

                case CommandType.READTRANSPONDER:
                    this.CommandReadTransponder(out command, additionalData);
                    break;

                case CommandType.WRITETRANSPONDER:                                       
                    this.CommandWriteTransponder(out command, additionalData);
                    break;

                // Unlisted types land here with command still null, so a null result is the only
                // sign that no frame was built.
                default:
                    break;
            }
        }

        /// <summary>
        /// Checksum runs from index 2, so the two filler bytes are left out and the start byte is
        /// included. Bytes from indexData onward are the ones later stuffed, and each 0xF8, 0xFB,
        /// 0xFD or 0xFE there adds one to countShifts. The caller needs that count to size the
        /// frame.
        /// </summary>
        private void BuildCRC(byte[] data, int indexData, out byte[] crcData, ref int countShifts)
        {
            byte crcHigh;
            byte crcLow;

            byte tmp;
            byte x;
	
	        // Both halves start at zero, and the loop starts at index 2, so the first byte mixed
	        // in is the start byte 0xFD.
	        crcHigh = 0;
	        crcLow = 0;
	
	        for ( int i = 2 ; i <data.Length ; i++ )
	        {   
		        // The two halves are swapped before each byte is mixed in. The order of the swap
		        // and the XOR steps decides the result, so the receiver's check depends on keeping
		        // it.
		        tmp = crcHigh;
		        crcHigh = crcLow;
		        crcLow = tmp;
		        
		        // Bytes before indexData are header bytes that the builders copy without escaping.
		        // If they were counted, arrayLength would come out too large and the checksum copy
		        // loop would index past the end of crcData.
		        if (i >= indexData)
		        {
			        if (data[i]==0xF8 || data[i]==0xFB || data[i]==0xFD || data[i]==0xFE)
				        countShifts++;
		        }
		
		        // Worked step for index 2: both halves are 0, x becomes 0xFD, after the
		        // shift-and-XOR step x is 0x2D, and then crcHigh is 0x6A and crcLow is 0x2C.
		        x = data[i];
		        x = (byte)(x ^ crcLow);
		        // Each result is cast back to byte, so the bits shifted above bit 7 by x << 4 and
		        // x << 3 are dropped. The whole calculation stays 8-bit.
		        x = (byte)(x ^ (x << 4));
		        crcHigh = (byte)(crcHigh ^ (x >> 4));
		        crcHigh = (byte)(crcHigh ^ (x << 3));
		        crcLow = (byte)(x ^ (x >> 5));
		        
	        }

            // crcHigh is passed first, so crcHigh becomes the first checksum byte on the wire.
            this.CalculateCrcLength(crcHigh, crcLow, out crcData);
	        
        }

        /// <summary>
        /// Returns the checksum bytes already stuffed. The result is 2 bytes long, plus 1 for each
        /// byte that needed an escape, so at most 4, which is why lData has 4 slots. Example: 0xFD,
        /// 0x12 becomes F8 02 12 (length 3).
        /// </summary>
        private void CalculateCrcLength(byte crcFirst, byte crcSecond, out byte[] crcData)
        {
            // index ends equal to indexLData. It is both the returned length and the number of
            // lData slots filled.
            int index = 2;
            byte[] lData = new byte[4];
            int indexLData = 0;

            // The escape table is the same one the builders use for the payload, so checksum bytes
            // and payload bytes follow one rule on the wire.
            switch (crcFirst)
            {
                case 0xF8:
                    lData[indexLData++] = 0xF8;
                    lData[indexLData++] = 0x00;
                    index++;        
                    break;
                case 0xFB:
                    lData[indexLData++] = 0xF8;
                    lData[indexLData++] = 0x01;
                    index++;        
                    break;
                case 0xFD:
                    lData[indexLData++] = 0xF8;
                    lData[indexLData++] = 0x02;
                    index++;        
                    break;
                case 0xFE:
                    lData[indexLData++] = 0xF8;
                    lData[indexLData++] = 0x03;
                    index++;
                    break;
                default:
                    lData[indexLData++] = crcFirst;
                    break;
            }
            // The second byte goes at lData index 1 or 2, depending on whether the first byte was
            // escaped. Example: FE FB becomes F8 03 F8 01, length 4.
            switch (crcSecond)
            {
                case 0xF8:
                    lData[indexLData++] = 0xF8;
                    lData[indexLData++] = 0x00;
                    index++;
                    break;
                case 0xFB:
                    lData[indexLData++] = 0xF8;
                    lData[indexLData++] = 0x01;
                    index++;
                    break;
                case 0xFD:
                    lData[indexLData++] = 0xF8;
                    lData[indexLData++] = 0x02;
                    index++;
                    break;
                case 0xFE:
                    lData[indexLData++] = 0xF8;
                    lData[indexLData++] = 0x03;
                    index++;
                    break;
                default:
                    lData[indexLData++] = crcSecond;
                    break;
            }

            // Only the filled slots are copied. Example: 0x12, 0x34 needs no escape, so the result
            // has length 2 and the last two lData slots are dropped.
            crcData = new byte[index];

            for (int i = 0; i < index; i++)
                crcData[i] = lData[i];
        }

        /// <summary>
        /// Frame with no payload. Its length is 6 header bytes, 2 to 4 checksum bytes and the stop
        /// byte, so 9 to 11 bytes.
        /// </summary>
        private void VerResGlobTimePoll(out byte[] command)
        {
            // Only the six header bytes. msgData exists here just to feed BuildCRC, which reads
            // from index 2 onward.
            byte[] msgData = new byte[6];

            msgData[0] = this.dummy;
            msgData[1] = this.dummy;
            msgData[2] = this.soc;
            msgData[3] = this.dst;
            msgData[4] = this.src;
            msgData[5] = (byte)this.cmdType;

            byte[] crcData;
            int countShifts = 0;

            // indexData equals the message length here, so countShifts stays 0.
            this.BuildCRC(msgData, 6, out crcData, ref countShifts);

            // The total length must match exactly what the loops below write. The last slot is
            // kept for the stop byte, and the checksum copy stops just before it.
            int arrayLength = 6 + countShifts + crcData.Length + 1;

            command = new byte[arrayLength];
            command[0] = this.dummy;
            command[1] = this.dummy;
            command[2] = this.soc;
            // Destination, source and command byte are copied as they are and never stuffed.
            command[3] = this.dst;
            command[4] = this.src;
            command[5] = (byte)this.cmdType;

            uint index = 6;
            uint i;
            // The loop header advances index by one for each source byte. An escape case advances
            // it once more, so each special byte takes two slots. Example: 0xFE is written as F8
            // 03.
            for (i = 6; i < msgData.Length; i++, index++)
            {
                // msgData has no index 6, so this body never runs and index stays 6. That places
                // the checksum straight after the command byte.
                switch (msgData[i])
                {
                    case 0xF8:
                        command[index++] = 0xF8;
                        command[index] = 0x00;
                        break;
                    case 0xFB:
                        command[index++] = 0xF8;
                        command[index] = 0x01;
                        break;
                    case 0xFD:
                        command[index++] = 0xF8;
                        command[index] = 0x02;
                        break;
                    case 0xFE:
                        command[index++] = 0xF8;
                        command[index] = 0x03;
                        break;
                    default:
                        command[index] = msgData[i];
                        break;
                }
            }

            // The checksum goes straight after the last payload byte. i - index starts at 0, so
            // crcData is copied in order.
            for (i = index; i < arrayLength - 1; i++)
            {
                // Example: with a 2-byte checksum arrayLength is 9, so slots 6 and 7 take
                // crcData[0] and crcData[1], and slot 8 stays free for the stop byte.
                command[i] = crcData[i - index];
            }

            // After the copy loop, i equals arrayLength - 1, which is the slot kept for the stop
            // byte.
            command[i] = this.stop;            
        }

        /// <summary>
        /// Used for antenna range, inventory and trigger. additionalData is the payload, stuffed
        /// from index 6. Example: payload 01 FB gives 01 F8 01, with countShifts 1.
        /// </summary>
        private void InventoryTriggerAntenna(out byte[] command, byte[] additionalData)
        {
            // An empty array is accepted. It yields the same 9-to-11-byte layout as the builder
            // without payload, carrying this command byte.
            byte[] msgData = new byte[6 + additionalData.Length];

            msgData[0] = this.dummy;
            msgData[1] = this.dummy;
            msgData[2] = this.soc;
            msgData[3] = this.dst;
            msgData[4] = this.src;
            msgData[5] = (byte)this.cmdType;

            int i = 0;
            // The payload is copied raw. Escaping happens only when writing into command, so the
            // checksum is computed over the unescaped values.
            for (i = 0; i < additionalData.Length; i++)
            {
                msgData[6 + i] = additionalData[i];
            }

            byte[] crcData;
            int countShifts = 0;

            // indexData 6 makes every payload byte count towards countShifts, which matches the
            // escape loop below that also starts at 6.
            this.BuildCRC(msgData, 6, out crcData, ref countShifts);

            // Payload length and countShifts are both added: the first for the raw bytes, the
            // second for the extra escape bytes.
            int arrayLength = 6 + additionalData.Length + countShifts + crcData.Length + 1;

            command = new byte[arrayLength];
            command[0] = this.dummy;
            command[1] = this.dummy;
            command[2] = this.soc;
            command[3] = this.dst;
            command[4] = this.src;
            command[5] = (byte)this.cmdType;

            uint index = 6;
            // Trace for payload 01 FB: 01 goes to slot 6, FB writes F8 to slot 7 and 01 to slot 8,
            // and the loop leaves index at 9, where the checksum starts.
            for (i = 6; i < msgData.Length; i++, index++)
            {
                switch (msgData[i])
                {
                    case 0xF8:
                        command[index++] = 0xF8;
                        command[index] = 0x00;
                        break;
                    case 0xFB:
                        command[index++] = 0xF8;
                        command[index] = 0x01;
                        break;
                    case 0xFD:
                        command[index++] = 0xF8;
                        command[index] = 0x02;
                        break;
                    case 0xFE:
                        command[index++] = 0xF8;
                        command[index] = 0x03;
                        break;
                    default:
                        command[index] = msgData[i];
                        break;
                }
            }

            // i is reused as an int. It starts at the first slot after the payload and stops at
            // arrayLength - 1.
            for (i = (int)index; i < arrayLength - 1; i++)
            {
                command[i] = crcData[i - index];
            }

            // With payload 01 FB and a 2-byte checksum, arrayLength is 12 and the stop byte lands
            // in slot 11.
            command[i] = this.stop;
        }

        /// <summary>
        /// Same framing as the inventory builder. additionalData carries the address payload from
        /// index 6.
        /// </summary>
        private void CommandChangeAddress(out byte[] command, byte[] additionalData)
        {
            // The address bytes follow the command byte unchanged. Any length is taken, and each
            // special byte among them adds one slot to the frame.
            byte[] msgData = new byte[6 + additionalData.Length];

            msgData[0] = this.dummy;
            msgData[1] = this.dummy;
            msgData[2] = this.soc;
            msgData[3] = this.dst;
            msgData[4] = this.src;
            msgData[5] = (byte)this.cmdType;

            int i = 0;
            for (i = 0; i < additionalData.Length; i++)
            {
                msgData[6 + i] = additionalData[i];
            }

            byte[] crcData;
            int countShifts = 0;

            // Same indexData as the inventory builder, so counting and escaping both begin at 6
            // and the sizing stays consistent.
            this.BuildCRC(msgData, 6, out crcData, ref countShifts);

            // Example: a one-byte address 0xFD adds 1 raw byte and 1 shift, so the frame is 6 + 1
            // + 1 + crcData.Length + 1, which is 11 to 13 bytes.
            int arrayLength = 6 + additionalData.Length + countShifts + crcData.Length + 1;

            command = new byte[arrayLength];
            command[0] = this.dummy;
            command[1] = this.dummy;
            command[2] = this.soc;
            command[3] = this.dst;
            command[4] = this.src;
            command[5] = (byte)this.cmdType;

            uint index = 6;
            for (i = 6; i < msgData.Length; i++, index++)
            {
                switch (msgData[i])
                {
                    case 0xF8:
                        command[index++] = 0xF8;
                        command[index] = 0x00;
                        break;
                    case 0xFB:
                        command[index++] = 0xF8;
                        command[index] = 0x01;
                        break;
                    case 0xFD:
                        command[index++] = 0xF8;
                        command[index] = 0x02;
                        break;
                    case 0xFE:
                        command[index++] = 0xF8;
                        command[index] = 0x03;
                        break;
                    default:
                        command[index] = msgData[i];
                        break;
                }
            }

            for (i = (int)index; i < arrayLength - 1; i++)
            {
                command[i] = crcData[i - index];
            }

            // The copy loop leaves i at arrayLength - 1, the one slot not yet written.
            command[i] = this.stop;
        }

        /// <summary>
        /// Byte 6 is fixed at 0x03 and counts as header. Stuffing and the shift count start at 7,
        /// so only additionalData is escaped.
        /// </summary>
        private void CommandChangeBaudRate(out byte[] command, byte[] additionalData)
        {
            // One extra fixed slot at index 6 comes before the payload, so every payload offset is
            // one more than in the inventory builder.
            byte[] msgData = new byte[7 + additionalData.Length];

            msgData[0] = this.dummy;
            msgData[1] = this.dummy;
            msgData[2] = this.soc;
            msgData[3] = this.dst;
            msgData[4] = this.src;
            msgData[5] = (byte)this.cmdType;
            // 0x03 is mixed into the checksum, because BuildCRC covers every index from 2. It sits
            // before indexData 7, so it is not counted and not escaped.
            msgData[6] = 0x03;

            int i = 0;
            for (i = 0; i < additionalData.Length; i++)
            {
                msgData[7 + i] = additionalData[i];
            }

            byte[] crcData;
            int countShifts = 0;

            this.BuildCRC(msgData, 7, out crcData, ref countShifts);

            // The 7 here must agree with the header length and with the indexData passed above.
            // Otherwise the checksum copy either reads past crcData or writes past the end of
            // command.
            int arrayLength = 7 + additionalData.Length + countShifts + crcData.Length + 1;

            command = new byte[arrayLength];
            command[0] = this.dummy;
            command[1] = this.dummy;
            command[2] = this.soc;
            command[3] = this.dst;
            command[4] = this.src;
            command[5] = (byte)this.cmdType;
            // command is built separately from msgData, so every fixed header byte must be written
            // again here.
            command[6] = 0x03;

            uint index = 7;
            // Source and output offsets start together at 7 and stay equal until the first escaped
            // byte pushes the output one slot ahead.
            for (i = 7; i < msgData.Length; i++, index++)
            {
                switch (msgData[i])
                {
                    case 0xF8:
                        command[index++] = 0xF8;
                        command[index] = 0x00;
                        break;
                    case 0xFB:
                        command[index++] = 0xF8;
                        command[index] = 0x01;
                        break;
                    case 0xFD:
                        command[index++] = 0xF8;
                        command[index] = 0x02;
                        break;
                    case 0xFE:
                        command[index++] = 0xF8;
                        command[index] = 0x03;
                        break;
                    default:
                        command[index] = msgData[i];
                        break;
                }
            }

            for (i = (int)index; i < arrayLength - 1; i++)
            {
                command[i] = crcData[i - index];
            }

            // Stop byte at arrayLength - 1, where the checksum copy loop left i.
            command[i] = this.stop;        
        }

        /// <summary>
        /// Reset or read-all configure frame: 0x02 then the opcode at indexes 6 and 7, and no
        /// payload. Both bytes sit before indexData 8, so they are never escaped.
        /// </summary>
        private void CommandResetReadAll(out byte[] command)
        {
            // Eight bytes with no payload: the six header bytes, 0x02 and the opcode.
            byte[] msgData = new byte[8];

            msgData[0] = this.dummy;
            msgData[1] = this.dummy;
            msgData[2] = this.soc;
            msgData[3] = this.dst;
            msgData[4] = this.src;
            msgData[5] = (byte)this.cmdType;
            msgData[6] = 0x02;
            msgData[7] = this.configOpcode;
        
            byte[] crcData;
            int countShifts = 0;

            // indexData equals msgData.Length, so countShifts stays 0 and the frame is 8 + 2 to 4
            // + 1, which is 11 to 13 bytes.
            this.BuildCRC(msgData, 8, out crcData, ref countShifts);

            int arrayLength = 8 + countShifts + crcData.Length + 1;

            command = new byte[arrayLength];
            command[0] = this.dummy;
            command[1] = this.dummy;
            command[2] = this.soc;
            command[3] = this.dst;
            command[4] = this.src;
            command[5] = (byte)this.cmdType;
            command[6] = 0x02;
            command[7] = this.configOpcode;

            uint index = 8;
            uint i;
            // msgData has no index 8, so this loop body does not run and the checksum starts at
            // slot 8.
            for (i = 8; i < msgData.Length; i++, index++)
            {
                switch (msgData[i])
                {
                    case 0xF8:
                        command[index++] = 0xF8;
                        command[index] = 0x00;
                        break;
                    case 0xFB:
                        command[index++] = 0xF8;
                        command[index] = 0x01;
                        break;
                    case 0xFD:
                        command[index++] = 0xF8;
                        command[index] = 0x02;
                        break;
                    case 0xFE:
                        command[index++] = 0xF8;
                        command[index] = 0x03;
                        break;
                    default:
                        command[index] = msgData[i];
                        break;
                }
            }

            for (i = index; i < arrayLength - 1; i++)
            {
                command[i] = crcData[i - index];
            }

            // The stop byte closes the frame at the last slot.
            command[i] = this.stop;
        }



        /// <summary>
        /// Configure frame with 0x02 and the opcode as header and additionalData as the stuffed
        /// payload from index 8.
        /// </summary>
        private void CommandReadAddress(out byte[] command, byte[] additionalData)
        {
            // The header is the same eight bytes as in the reset/read-all frame, followed by the
            // caller's payload.
            byte[] msgData = new byte[8 + additionalData.Length];

            msgData[0] = this.dummy;
            msgData[1] = this.dummy;
            msgData[2] = this.soc;
            msgData[3] = this.dst;
            msgData[4] = this.src;
            msgData[5] = (byte)this.cmdType;
            msgData[6] = 0x02;
            msgData[7] = this.configOpcode;

            int i = 0;
            for (i = 0; i < additionalData.Length; i++)
            {
                msgData[8 + i] = additionalData[i];
            }

            byte[] crcData;
            int countShifts = 0;

            // Payload bytes from index 8 are counted. 0x02 and the opcode are checksummed but
            // never escaped.
            this.BuildCRC(msgData, 8, out crcData, ref countShifts);

            // Example: payload 12 F8 has one special byte, giving 8 + 2 + 1 + crcData.Length + 1,
            // so 14 to 16 bytes.
            int arrayLength = 8 + additionalData.Length + countShifts + crcData.Length + 1;

            command = new byte[arrayLength];
            command[0] = this.dummy;
            command[1] = this.dummy;
            command[2] = this.soc;
            command[3] = this.dst;
            command[4] = this.src;
            command[5] = (byte)this.cmdType;
            command[6] = 0x02;
            command[7] = this.configOpcode;

            uint index = 8;
            for (i = 8; i < msgData.Length; i++, index++)
            {
                switch (msgData[i])
                {
                    case 0xF8:
                        command[index++] = 0xF8;
                        command[index] = 0x00;
                        break;
                    case 0xFB:
                        command[index++] = 0xF8;
                        command[index] = 0x01;
                        break;
                    case 0xFD:
                        command[index++] = 0xF8;
                        command[index] = 0x02;
                        break;
                    case 0xFE:
                        command[index++] = 0xF8;
                        command[index] = 0x03;
                        break;
                    default:
                        command[index] = msgData[i];
                        break;
                }
            }

            // The checksum starts where the escaped payload ended, and i - index walks crcData
            // from 0.
            for (i = (int)index; i < arrayLength - 1; i++)
            {
                command[i] = crcData[i - index];
            }

            command[i] = this.stop;
        }

        /// <summary>
        /// Same layout as CommandReadAddress: header up to the opcode, then the stuffed payload
        /// from index 8.
        /// </summary>
        private void CommandWriteAddress(out byte[] command, byte[] additionalData)
        {
            // For the same opcode and payload, the bytes produced match CommandReadAddress
            // exactly; only the method differs.
            byte[] msgData = new byte[8 + additionalData.Length];

            msgData[0] = this.dummy;
            msgData[1] = this.dummy;
            msgData[2] = this.soc;
            msgData[3] = this.dst;
            msgData[4] = this.src;
            msgData[5] = (byte)this.cmdType;
            msgData[6] = 0x02;
            msgData[7] = this.configOpcode;

            int i = 0;
            for (i = 0; i < additionalData.Length; i++)
            {
                msgData[8 + i] = additionalData[i];
            }

            byte[] crcData;
            int countShifts = 0;

            this.BuildCRC(msgData, 8, out crcData, ref countShifts);

            int arrayLength = 8 + additionalData.Length + countShifts + crcData.Length + 1;

            command = new byte[arrayLength];
            command[0] = this.dummy;
            command[1] = this.dummy;
            command[2] = this.soc;
            command[3] = this.dst;
            command[4] = this.src;
            command[5] = (byte)this.cmdType;
            command[6] = 0x02;
            command[7] = this.configOpcode;

            // Escaping starts at 8, after the fixed 0x02 and the opcode.
            uint index = 8;
            for (i = 8; i < msgData.Length; i++, index++)
            {
                switch (msgData[i])
                {
                    case 0xF8:
                        command[index++] = 0xF8;
                        command[index] = 0x00;
                        break;
                    case 0xFB:
                        command[index++] = 0xF8;
                        command[index] = 0x01;
                        break;
                    case 0xFD:
                        command[index++] = 0xF8;
                        command[index] = 0x02;
                        break;
                    case 0xFE:
                        command[index++] = 0xF8;
                        command[index] = 0x03;
                        break;
                    default:
                        command[index] = msgData[i];
                        break;
                }
            }

            for (i = (int)index; i < arrayLength - 1; i++)
            {
                command[i] = crcData[i - index];
            }

            command[i] = this.stop;        
        }

        /// <summary>
        /// Reached through opcode 56. additionalData follows 0x02 and the opcode, and is the only
        /// part that gets stuffed.
        /// </summary>
        private void CommandWriteAll(out byte[] command, byte[] additionalData)
        {
            // When reached from GetCommand, configOpcode is 56 (0x38), which is not a special
            // byte, so index 7 needs no escape either way.
            byte[] msgData = new byte[8 + additionalData.Length];

            msgData[0] = this.dummy;
            msgData[1] = this.dummy;
            msgData[2] = this.soc;
            msgData[3] = this.dst;
            msgData[4] = this.src;
            msgData[5] = (byte)this.cmdType;
            msgData[6] = 0x02;
            msgData[7] = this.configOpcode;

            int i = 0;
            for (i = 0; i < additionalData.Length; i++)
            {
                msgData[8 + i] = additionalData[i];
            }

            byte[] crcData;
            int countShifts = 0;

            this.BuildCRC(msgData, 8, out crcData, ref countShifts);

            // The raw payload length and the shift count are added separately: one slot per byte
            // and one more per escape.
            int arrayLength = 8 + additionalData.Length + countShifts + crcData.Length + 1;

            command = new byte[arrayLength];
            command[0] = this.dummy;
            command[1] = this.dummy;
            command[2] = this.soc;
            command[3] = this.dst;
            command[4] = this.src;
            command[5] = (byte)this.cmdType;
            command[6] = 0x02;
            command[7] = this.configOpcode;

            uint index = 8;
            for (i = 8; i < msgData.Length; i++, index++)
            {
                switch (msgData[i])
                {
                    case 0xF8:
                        command[index++] = 0xF8;
                        command[index] = 0x00;
                        break;
                    case 0xFB:
                        command[index++] = 0xF8;
                        command[index] = 0x01;
                        break;
                    case 0xFD:
                        command[index++] = 0xF8;
                        command[index] = 0x02;
                        break;
                    case 0xFE:
                        command[index++] = 0xF8;
                        command[index] = 0x03;
                        break;
                    default:
                        command[index] = msgData[i];
                        break;
                }
            }

            for (i = (int)index; i < arrayLength - 1; i++)
            {
                command[i] = crcData[i - index];
            }

            // The last slot takes the stop byte after the checksum copy.
            command[i] = this.stop;        
        }

        /// <summary>
        /// Transponder read frame. The payload starts right after the command byte and is stuffed
        /// from index 6.
        /// </summary>
        private void CommandReadTransponder(out byte[] command, byte[] additionalData)
        {
            // The payload is placed from index 6 exactly as in the inventory builder, so the
            // framing and sizing rules match it.
            byte[] msgData = new byte[6 + additionalData.Length];

            msgData[0] = this.dummy;
            msgData[1] = this.dummy;
            msgData[2] = this.soc;
            msgData[3] = this.dst;
            msgData[4] = this.src;
            msgData[5] = (byte)this.cmdType;

            int i = 0;
            for (i = 0; i < additionalData.Length; i++)
            {
                msgData[6 + i] = additionalData[i];
            }

            byte[] crcData;
            int countShifts = 0;

            this.BuildCRC(msgData, 6, out crcData, ref countShifts);

            // Example: an empty payload with checksum 0x12 0x34 gives 6 + 0 + 0 + 2 + 1 = 9 bytes.
            int arrayLength = 6 + additionalData.Length + countShifts + crcData.Length + 1;

            command = new byte[arrayLength];
            command[0] = this.dummy;
            command[1] = this.dummy;
            command[2] = this.soc;
            command[3] = this.dst;
            command[4] = this.src;
            command[5] = (byte)this.cmdType;

            uint index = 6;
            for (i = 6; i < msgData.Length; i++, index++)
            {
                switch (msgData[i])
                {
                    case 0xF8:
                        command[index++] = 0xF8;
                        command[index] = 0x00;
                        break;
                    case 0xFB:
                        command[index++] = 0xF8;
                        command[index] = 0x01;
                        break;
                    case 0xFD:
                        command[index++] = 0xF8;
                        command[index] = 0x02;
                        break;
                    case 0xFE:
                        command[index++] = 0xF8;
                        command[index] = 0x03;
                        break;
                    default:
                        command[index] = msgData[i];
                        break;
                }
            }

            for (i = (int)index; i < arrayLength - 1; i++)
            {
                command[i] = crcData[i - index];
            }

            // The stop byte goes in slot arrayLength - 1.
            command[i] = this.stop;
        }

        /// <summary>
        /// Transponder write frame with the same layout as the read frame. Data to write comes in
        /// additionalData.
        /// </summary>
        private void CommandWriteTransponder(out byte[] command, byte[] additionalData)
        {
            // The data to write is copied unchanged after the command byte. An empty array gives a
            // frame without payload.
            byte[] msgData = new byte[6 + additionalData.Length];

            msgData[0] = this.dummy;
            msgData[1] = this.dummy;
            msgData[2] = this.soc;
            msgData[3] = this.dst;
            msgData[4] = this.src;
            msgData[5] = (byte)this.cmdType;

            int i = 0;
            for (i = 0; i < additionalData.Length; i++)
            {
                msgData[6 + i] = additionalData[i];
            }

            byte[] crcData;
            int countShifts = 0;

            this.BuildCRC(msgData, 6, out crcData, ref countShifts);

            // Each special payload byte found by BuildCRC adds one slot for its escape code.
            int arrayLength = 6 + additionalData.Length + countShifts + crcData.Length + 1;

            command = new byte[arrayLength];
            command[0] = this.dummy;
            command[1] = this.dummy;
            command[2] = this.soc;
            command[3] = this.dst;
            command[4] = this.src;
            command[5] = (byte)this.cmdType;

            uint index = 6;
            for (i = 6; i < msgData.Length; i++, index++)
            {
                switch (msgData[i])
                {
                    case 0xF8:
                        command[index++] = 0xF8;
                        command[index] = 0x00;
                        break;
                    case 0xFB:
                        command[index++] = 0xF8;
                        command[index] = 0x01;
                        break;
                    case 0xFD:
                        command[index++] = 0xF8;
                        command[index] = 0x02;
                        break;
                    case 0xFE:
                        command[index++] = 0xF8;
                        command[index] = 0x03;
                        break;
                    default:
                        command[index] = msgData[i];
                        break;
                }
            }

            for (i = (int)index; i < arrayLength - 1; i++)
            {
                command[i] = crcData[i - index];
            }

            // The loop above ends with i at arrayLength - 1, so the stop byte fills the final
            // slot.
            command[i] = this.stop;
        }
    }
}
