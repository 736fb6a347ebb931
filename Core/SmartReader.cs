/*
 * Opens a physical drive by number, checks through SMART_GET_VERSION that the driver takes SMART
 * commands, then sends ATA IDENTIFY and the two S.M.A.R.T. reads through SMART_RCV_DRIVE_DATA and
 * decodes the returned sectors into a new SmartReader. Identify fills the model, serial number and
 * capacity. ReadAttributeTable builds the attribute list, pairs each entry with its threshold, and
 * derives temperature, power-on hours and the two percentages as the lowest Percent of their
 * attributes. FindDriveLetters then matches fixed volumes to the drive number, and Read finishes
 * with the text lines for display. A drive that fails a step keeps the defaults its fields start
 * with.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

namespace HDDObserver.Implementation
{
    /// <summary>
    /// A physical drive's identify data and S.M.A.R.T. attributes, read in the service process
    /// through the SMART IOCTLs on \\.\PhysicalDriveN. The service's reader (ServiceHost.Reader)
    /// counts the drives and reads one on request; the result crosses IPC by value.
    /// </summary>
    [Serializable]
    public class SmartReader
    {
        /// <summary>
        /// Read and write access is asked for because SMART_RCV_DRIVE_DATA's control code requires
        /// both on the handle.
        /// </summary>
        private const uint GenericRead = 0x80000000;
        private const uint GenericWrite = 0x40000000;
        private const uint FileShareReadWrite = 3;
        private const uint OpenExisting = 3;
        private const uint SmartGetVersion = 0x00074080;
        private const uint SmartRcvDriveData = 0x0007C088;
        private const uint StorageGetDeviceNumber = 0x002D1080;
        /// <summary>
        /// Bit in GETVERSIONINPARAMS.fCapabilities saying the driver accepts SMART commands.
        /// </summary>
        private const uint CapSmartCmd = 4;
        /// <summary>
        /// ATA command bytes: IDENTIFY DEVICE, and the SMART command with its two feature values
        /// for reading attribute values and thresholds.
        /// </summary>
        private const byte IdCmd = 0xEC;
        private const byte SmartCmd = 0xB0;
        private const byte ReadAttributes = 0xD0;
        private const byte ReadThresholds = 0xD1;
        /// <summary>
        /// CreateFile signals failure with -1, not zero.
        /// </summary>
        private static readonly IntPtr InvalidHandle = new IntPtr(-1);
        /// <summary>
        /// Ids whose Percent goes into Performance; every other thresholded id goes into
        /// Reliability.
        /// </summary>
        private static readonly int[] PerformanceAttributes = { 2, 3, 8 };

        /// <summary>
        /// Defaults are empty strings and arrays rather than null, so a reader returned early can
        /// still be shown and serialized.
        /// </summary>
        public string HddName = "";
        public string Capacity = "";
        public int WorkTime;
        /// <summary>
        /// Degrees Celsius from attribute 194 or 190; 0 when neither was read.
        /// </summary>
        public int Temperature;
        /// <summary>
        /// Each ranges from 0 to 100. They stay 0 on a drive whose attribute table isn't read,
        /// because only ReadAttributeTable sets them.
        /// </summary>
        public float Reliability;
        public float Performance;
        public string SerialNumber = "";
        public string[] DetailedInfo = new string[0];
        public SmartAttribute[] Attributes = new SmartAttribute[0];
        /// <summary>
        /// Each entry is a letter's character code, e.g. 67 for C.
        /// </summary>
        public List<sbyte> DriveLetters = new List<sbyte>();
        /// <summary>The drive answered the SMART IOCTLs and has S.M.A.R.T. on.</summary>
        public bool IsSmart;

        [DllImport("kernel32", EntryPoint = "CreateFileW", CharSet = CharSet.Unicode, SetLastError = true)]
        private static extern IntPtr CreateFile(string name, uint access, uint share, IntPtr security, uint creation, uint flags, IntPtr template);

        [DllImport("kernel32", SetLastError = true)]
        private static extern bool DeviceIoControl(IntPtr device, uint code, byte[] input, int inputSize, byte[] output, int outputSize, out int returned, IntPtr overlapped);

        [DllImport("kernel32", SetLastError = true)]
        private static extern bool CloseHandle(IntPtr handle);

        /// <summary>
        /// Physical drives are numbered from 0 without gaps, so the count is the first number that
        /// does not open.
        /// </summary>
        public int DriveCount()
        {
            int count = 0;
            IntPtr device;
            // Opens with the same access Read uses and closes the probe handle at once. With
            // drives 0 to 2 opening and 3 refusing, the count is 3.
            while ((device = Open(@"\\.\PhysicalDrive" + count, GenericRead | GenericWrite)) != InvalidHandle)
            {
                CloseHandle(device);
                count++;
            }
            return count;
        }

        public SmartReader Read(int drive)
        {
            // Returns a fresh object, so this instance keeps no state between reads; early returns
            // give IsSmart false and an empty DetailedInfo.
            SmartReader reader = new SmartReader();
            IntPtr device = Open(@"\\.\PhysicalDrive" + drive, GenericRead | GenericWrite);
            if (device == InvalidHandle)
            {
                return reader;
            }
            try
            {
                // GETVERSIONINPARAMS is 24 bytes, with fCapabilities at byte 4.
                byte[] version = new byte[24];
                int returned;
                if (!DeviceIoControl(device, SmartGetVersion, null, 0, version, version.Length, out returned, IntPtr.Zero) || (BitConverter.ToUInt32(version, 4) & CapSmartCmd) == 0)
                {
                    return reader;
                }
                // All three commands run before the null check, so a drive that answers IDENTIFY
                // but not the S.M.A.R.T. reads still gets its name, serial number and capacity.
                byte[] identify = Command(device, drive, IdCmd, 0);
                byte[] values = Command(device, drive, SmartCmd, ReadAttributes);
                byte[] thresholds = Command(device, drive, SmartCmd, ReadThresholds);
                if (identify == null)
                {
                    return reader;
                }
                reader.Identify(identify);
                // Word 85 bit 0: S.M.A.R.T. is enabled.
                if (values != null && thresholds != null && (identify[170] & 1) != 0)
                {
                    // Only then are Attributes, the percentages and the temperature filled.
                    reader.IsSmart = true;
                    reader.ReadAttributeTable(values, thresholds);
                }
            }
            finally
            {
                // Runs on every path out of the try, early returns and exceptions included.
                CloseHandle(device);
            }
            // Uses its own volume handles, opened after the drive's handle is closed.
            reader.FindDriveLetters(drive);
            // The two percentages use the invariant culture, so 42.5 always shows as "42.5 %"; the
            // other lines follow the current culture.
            reader.DetailedInfo = new string[]
            {
                string.Format(CultureInfo.InvariantCulture, "Health status:\t{0:0.0} %", reader.Reliability),
                string.Format(CultureInfo.InvariantCulture, "Performance status:\t{0:0.0} %", reader.Performance),
                string.Format("Temperature:\t{0} °C", reader.Temperature),
                string.Format("Power on time:\t{0} hours", reader.WorkTime),
                string.Format("Model:\t{0}", reader.HddName),
                string.Format("Serial number:\t{0}", reader.SerialNumber),
                string.Format("Capacity:\t{0}", reader.Capacity)
            };
            return reader;
        }

        private static IntPtr Open(string name, uint access)
        {
            // Sharing read and write leaves the device open to other handles; OPEN_EXISTING fails
            // on a missing path instead of creating one.
            return CreateFile(name, access, FileShareReadWrite, IntPtr.Zero, OpenExisting, 0, IntPtr.Zero);
        }

        /// <summary>
        /// SMART_RCV_DRIVE_DATA with a SENDCMDINPARAMS (its one-byte buffer left off); returns the
        /// 512-byte sector behind the SENDCMDOUTPARAMS header, or null when the drive refuses.
        /// </summary>
        private static byte[] Command(IntPtr device, int drive, byte command, byte feature)
        {
            // 32 bytes: the buffer size at 0, the eight IDEREGS bytes at 4 to 11, the drive number
            // at 12, the rest zero.
            byte[] input = new byte[32];
            BitConverter.GetBytes(512).CopyTo(input, 0);
            input[4] = feature;
            // Sector count and sector number registers, both 1.
            input[5] = 1;
            input[6] = 1;
            if (command == SmartCmd)
            {
                // The fixed cylinder low and high values the ATA standard requires on a SMART
                // command; IDENTIFY leaves them zero.
                input[7] = 0x4F;
                input[8] = 0xC2;
            }
            // Bit 4 selects the second device on the channel from the drive number's low bit:
            // drive 0 gives 0xA0, drive 3 gives 0xB0.
            input[9] = (byte)(0xA0 | ((drive & 1) << 4));
            input[10] = command;
            input[12] = (byte)drive;
            // A 4-byte size and a 12-byte DRIVERSTATUS come before the 512 data bytes, hence the
            // copy from offset 16.
            byte[] output = new byte[16 + 512];
            int returned;
            if (!DeviceIoControl(device, SmartRcvDriveData, input, input.Length, output, output.Length, out returned, IntPtr.Zero))
            {
                // Read treats null as the drive refusing that command.
                return null;
            }
            byte[] sector = new byte[512];
            Array.Copy(output, 16, sector, 0, 512);
            return sector;
        }

        private void Identify(byte[] identify)
        {
            // Model is words 27 to 46, serial words 10 to 19.
            HddName = AtaString(identify, 27, 20);
            SerialNumber = AtaString(identify, 10, 10);
            // Word 83 bit 10: 48-bit addressing, whose sector count is in words 100-103; else words 60-61.
            ulong sectors = (BitConverter.ToUInt16(identify, 166) & 0x400) != 0 ? BitConverter.ToUInt64(identify, 200) : BitConverter.ToUInt32(identify, 120);
            // Decimal gigabytes, truncated: 1,953,525,168 sectors × 512 = 1,000,204,886,016 bytes,
            // shown as "1000 GB".
            Capacity = string.Format("{0} GB", sectors * 512 / 1000000000);
        }

        /// <summary>ATA strings hold two characters a word, the first in the high byte.</summary>
        private static string AtaString(byte[] identify, int word, int words)
        {
            StringBuilder text = new StringBuilder();
            // Within each word, byte i+1 is the high byte, so it is appended first; Trim drops the
            // space padding.
            for (int i = word * 2; i < (word + words) * 2; i += 2)
            {
                text.Append((char)identify[i + 1]).Append((char)identify[i]);
            }
            return text.ToString().Trim();
        }

        /// <summary>
        /// Thirty 12-byte entries after a 2-byte revision: id, flags, value, worst, 6 raw bytes;
        /// the threshold sector holds id and threshold at the same places.
        /// </summary>
        private void ReadAttributeTable(byte[] values, byte[] thresholds)
        {
            List<SmartAttribute> attributes = new List<SmartAttribute>();
            // Starting at 100 means a group with no thresholded attribute reports 100.
            Reliability = 100;
            Performance = 100;
            // Offsets 2, 14, … 350: thirty entries ending at byte 362.
            for (int offset = 2; offset + 12 <= 362; offset += 12)
            {
                SmartAttribute attribute = new SmartAttribute();
                attribute.Id = values[offset];
                // Id 0 marks an empty slot, so Attributes holds only filled ones.
                if (attribute.Id == 0)
                {
                    continue;
                }
                attribute.Name = SmartAttribute.NameOf(attribute.Id);
                attribute.Value = values[offset + 3];
                attribute.Worst = values[offset + 4];
                // The six raw bytes are little-endian, and the loop starts from the last so that
                // byte ends highest: bytes 01 00 00 00 00 00 give Raw 1.
                for (int i = 5; i >= 0; i--)
                {
                    attribute.Raw = (attribute.Raw << 8) | values[offset + 5 + i];
                }
                // The threshold is found by id, not by slot; with several matches the last one
                // wins, and none leaves Threshold 0.
                for (int t = 2; t + 12 <= 362; t += 12)
                {
                    if (thresholds[t] == attribute.Id)
                    {
                        attribute.Threshold = thresholds[t + 1];
                    }
                }
                attributes.Add(attribute);
                switch (attribute.Id)
                {
                    // Raw 0x000300001A2B keeps 0x1A2B, that is 6699 hours.
                    case 9:
                        // Power-on hours: some drives keep minutes in the upper raw bytes.
                        WorkTime = (int)(attribute.Raw & 0xFFFFFFFF);
                        break;
                    // 194 always overwrites, while 190 is kept only if nothing is set yet, so 194
                    // wins in either order: 190 at 35 and 194 at 38 give 38.
                    case 190:
                    case 194:
                        // The low raw byte is the current temperature; others hold its min and max.
                        if (Temperature == 0 || attribute.Id == 194)
                        {
                            Temperature = (int)(attribute.Raw & 0xFF);
                        }
                        break;
                }
                // An attribute without a threshold is still listed but leaves both percentages
                // alone.
                if (attribute.Threshold == 0)
                {
                    continue;
                }
                float percent = attribute.Percent();
                if (Array.IndexOf(PerformanceAttributes, attribute.Id) >= 0)
                {
                    // Each group keeps its lowest Percent: attributes at 40 and 90 give 40.
                    Performance = Math.Min(Performance, percent);
                }
                else
                {
                    Reliability = Math.Min(Reliability, percent);
                }
            }
            Attributes = attributes.ToArray();
        }

        /// <summary>The fixed logical drives whose volume lies on this physical drive.</summary>
        private void FindDriveLetters(int drive)
        {
            // Only fixed drives are matched; removable and network volumes are skipped.
            foreach (DriveInfo info in DriveInfo.GetDrives())
            {
                if (info.DriveType != DriveType.Fixed)
                {
                    continue;
                }
                // "C:\" becomes "\\.\C:". Access 0 is enough to query the device number without
                // reading the volume.
                IntPtr volume = Open(@"\\.\" + info.Name.TrimEnd('\\'), 0);
                if (volume == InvalidHandle)
                {
                    continue;
                }
                // STORAGE_DEVICE_NUMBER: device type, device number, partition number.
                byte[] number = new byte[12];
                int returned;
                // STORAGE_DEVICE_NUMBER holds the disk number at byte 4; a volume whose query
                // fails is left out.
                if (DeviceIoControl(volume, StorageGetDeviceNumber, null, 0, number, number.Length, out returned, IntPtr.Zero) && BitConverter.ToInt32(number, 4) == drive)
                {
                    DriveLetters.Add((sbyte)info.Name[0]);
                }
                // Closed whether or not the query succeeded.
                CloseHandle(volume);
            }
        }
    }

    /// <summary>One S.M.A.R.T. attribute with its threshold.</summary>
    [Serializable]
    public class SmartAttribute
    {
        public int Id;
        public string Name;
        public int Value;
        public int Worst;
        public int Threshold;
        public long Raw;

        /// <summary>
        /// How far the value stands above its threshold, as a percentage of the way from the
        /// threshold to the top of its scale (100, or 200 and 253 for drives that count from
        /// there): 0 at or below the threshold.
        /// </summary>
        public float Percent()
        {
            // Returning here also keeps the divisor below positive, since top ≥ Value > Threshold.
            if (Value <= Threshold)
            {
                return 0;
            }
            // The top is the smallest of 100, 200 and 253 not below Value: 68 over threshold 36
            // gives 32 × 100 / 64 = 50, and 150 over 50 uses 200 and gives 66.7.
            int top = Value <= 100 ? 100 : Value <= 200 ? 200 : 253;
            // Values 254 and 255 pass 253, so Min caps them: 255 over threshold 0 would give
            // 100.8.
            return Math.Min(100f, (Value - Threshold) * 100f / (top - Threshold));
        }

        /// <summary>
        /// Ids not listed get a generic name, e.g. "Attribute 240".
        /// </summary>
        public static string NameOf(int id)
        {
            switch (id)
            {
                case 1: return "Raw Read Error Rate";
                case 2: return "Throughput Performance";
                case 3: return "Spin-Up Time";
                case 4: return "Start/Stop Count";
                case 5: return "Reallocated Sectors Count";
                case 7: return "Seek Error Rate";
                case 8: return "Seek Time Performance";
                case 9: return "Power-On Hours";
                case 10: return "Spin Retry Count";
                case 11: return "Calibration Retry Count";
                case 12: return "Power Cycle Count";
                case 184: return "End-to-End Error";
                case 187: return "Reported Uncorrectable Errors";
                case 188: return "Command Timeout";
                case 189: return "High Fly Writes";
                case 190: return "Airflow Temperature";
                case 191: return "G-Sense Error Rate";
                case 192: return "Power-off Retract Count";
                case 193: return "Load Cycle Count";
                case 194: return "Temperature";
                case 195: return "Hardware ECC Recovered";
                case 196: return "Reallocation Event Count";
                case 197: return "Current Pending Sector Count";
                case 198: return "Uncorrectable Sector Count";
                case 199: return "UltraDMA CRC Error Count";
                case 200: return "Write Error Rate";
                default: return "Attribute " + id;
            }
        }
    }
}
