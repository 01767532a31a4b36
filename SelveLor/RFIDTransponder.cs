using System;

namespace SelveLor
{
    /// <summary>
    /// This class represents a RFID transponder (RFID Tag)
    /// </summary>
    public sealed class RFIDTransponder
    {
        /// <summary>
        /// The main tag serial number.
        /// </summary>
        byte[] serialNumber;
        /// <summary>
        /// The main tag type.
        /// </summary>
        byte tagType;
        /// <summary>
        /// Abstraction of the RFID Scanner.
        /// </summary>
        RFIDScanner rfidScanner;
        /// <summary>
        /// Abstraction of the communication port.
        /// </summary>
        SerialComm port;
        /// <summary>
        /// The main Tag's identifier.
        /// </summary>
        public byte[] SerialNumber
        {
            get
            {
                return serialNumber;
            }
        }

        /// <summary>
        /// The main Tag's type (i.e. HF)
        /// </summary>
        public byte TagType
        {
            get
            {
                return tagType;
            }
        }

        /// <summary>
        /// Used to read a block of data. The response of this command comes as
        /// RFIDEvents.TransponderResponse event. The integrator has to subscribe to 
        /// this event in order to be able to receive response.
        /// </summary>
        /// <param name="start">The starting block number</param>
        /// <param name="count">The amount of data to be read</param>
        public void Read(int start, int count)
        {
            // Both checks run before the port is locked, so a rejected call leaves the port lock
            // untouched.
            if (!rfidScanner.Online)
            {
                throw new RFIDException("Device not connected!");
            }
            if (rfidScanner.Locked)
            {
                throw new RFIDException("The device is busy. It is not allowed to contact the device while it is busy!");
            }
            // The count travels as a single byte, so 255 is the largest value that fits in
            // command[0] without wrapping.
            if ((count < 1) || (count > DEFAULT_MAX_BLOCKS_NUMBER))
            {
                throw new RFIDException("The value must be between 1 and 255!");
            }
            // The port stays locked only while the request is built and sent; the finally block
            // releases it even when sending throws.
            port.Locked = true;
            byte[] command = null;
            try
            {
                port.WriteDebugLine("send ReadTransponder() command");
                // With TransmitSerial the payload carries the tag's 8-byte serial after count,
                // type and start, which makes 11 bytes; without it the payload is 3 bytes.
                if (rfidScanner.Config.TransmitSerial == true)
                {
                    command = new byte[11];
                    command[0] = (byte)(count);
                    command[1] = tagType;
                    // The start block is truncated to one byte, so a start of 256 goes out as 0.
                    command[2] = (byte)start;
                    for (uint index = 0; index < 8; index++)
                    {
                        // Copies exactly 8 serial bytes, so a serial number shorter than 8 bytes
                        // throws here and surfaces as "Unable to send command!".
                        command[3 + index] = serialNumber[index];
                    }
                }
                else
                {
                    command = new byte[3];
                    command[0] = (byte)(count);
                    command[1] = tagType;
                    command[2] = (byte)start;
                }

                CommandBuilder cmdBuilder = new CommandBuilder(CommandType.READTRANSPONDER,
                    rfidScanner.BusAddress, rfidScanner.HostAddress);
                // The builder must be told the same TransmitSerial flag used to shape the payload
                // above, so both sides agree on the frame layout.
                cmdBuilder.SendSerialNumber = rfidScanner.Config.TransmitSerial;
                byte[] request;
                cmdBuilder.GetCommand(out request, command);
                // The flag is cleared before every send, so each new request is handled with it
                // off.
                port.IgnoreCEFrame = false;
                port.Send(request);
            }
            catch (System.Exception ex)
            {
                port.WriteDebugLine("failed on sending ReadTransponder() command");
                command = null;
                // Every failure while building or sending is reported with this one message; the
                // original exception is not passed on.
                throw new RFIDException("Unable to send command!");
            }
            finally
            {
                port.Locked = false;
            }
        }

        /// <summary>
        /// This command is used to write data to a transponder. In the case of multiple blocks adressed
        /// should be noted that there is no data protection mechanism
        /// during processing of the command, ie in the event of an interruption, the last 8-bit block cannot be recovered.
        /// </summary>
        /// <param name="start">The starting block number</param>
        /// <param name="count">The number of blocks to be written</param>
        /// <param name="data">The data as to be written</param>
        public void Write(int start, int count, byte[] data)
        {
            if (!rfidScanner.Online)
            {
                throw new RFIDException("Device not connected!");
            }
            if (rfidScanner.Locked)
            {
                throw new RFIDException("The device is busy. It is not allowed to contact the device while it is busy!");
            }
            if ((count < 1) || (count > DEFAULT_MAX_BLOCKS_NUMBER))
            {
                throw new RFIDException("The value must be between 1 and 255!");
            }
            if (data == null)
            {
                throw new RFIDException("There is no data to be written!");
            }
            port.Locked = true;
            byte[] command = null;
            // Block size is sent as 4 unless the configuration says BS_8, so any other setting is
            // treated as 4-byte blocks.
            int blockSize = 4;
            if (rfidScanner.Config.BlockSize == RFIDBlockSize.BS_8)
            {
                blockSize = 8;
            }
            try
            {
                port.WriteDebugLine("send WriteTransponder() command");
                if (rfidScanner.Config.TransmitSerial == true)
                {
                    // Payload layout: count, tag type, start, block size, 8 serial bytes, then the
                    // data, so 12 plus data.Length bytes; with 16 data bytes that is 28.
                    command = new byte[12 + data.Length];
                    command[0] = (byte)(count);
                    command[1] = tagType;
                    command[2] = (byte)start;
                    command[3] = (byte)blockSize;
                    int index = 0;
                    for (index = 0; index < 8; index++)
                    {
                        command[4 + index] = serialNumber[index];
                    }
                    for (index = 0; index < data.Length; index++)
                    {
                        command[12 + index] = data[index];
                    }
                }
                else
                {
                    // Without the serial the data follows the 4 header bytes directly, for example
                    // 4 + 16 = 20 bytes.
                    command = new byte[4 + data.Length];
                    command[0] = (byte)(count);
                    command[1] = tagType;
                    command[2] = (byte)start;
                    command[3] = (byte)blockSize;
                    for (int index = 0; index < data.Length; index++)
                    {
                        command[4 + index] = data[index];
                    }
                }
                CommandBuilder cmdBuilder = new CommandBuilder(CommandType.WRITETRANSPONDER,
                                    rfidScanner.BusAddress, rfidScanner.HostAddress);
                cmdBuilder.SendSerialNumber = rfidScanner.Config.TransmitSerial;
                byte[] request;
                cmdBuilder.GetCommand(out request, command);
                port.IgnoreCEFrame = false;
                port.Send(request);
            }
            catch (System.Exception ex)
            {
                port.WriteDebugLine("failed on sending WriteTransponder() command");
                command = null;
                throw new RFIDException("Unable to send command!");
            }
            finally
            {
                port.Locked = false;
            }
        }

        /// <summary>
        /// RFIDTransponder class constructor.
        /// </summary>
        /// <param name="parent">RFIDScanner class used to abstract the device reader</param>
        /// <param name="port">The communication port</param>
        /// <param name="serialNumber">The serial number of the transponder</param>
        /// <param name="tagType">The type of the transponder</param>
        internal RFIDTransponder(RFIDScanner parent, SerialComm port, byte[] serialNumber, byte tagType)
        {
            // This array is replaced on the next line, so the stored serial is the caller's array
            // itself, not a copy.
            this.serialNumber = new byte[8];
            this.serialNumber = serialNumber;
            this.rfidScanner = parent;
            this.port = port;
            this.tagType = tagType;
        }

        /// <summary>
        /// Upper bound for the block count in Read and Write, matching the one-byte count field.
        /// </summary>
        private int DEFAULT_MAX_BLOCKS_NUMBER = 255;
    }
}
