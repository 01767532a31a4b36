namespace SelveLor
{
    /// <summary>
    /// The class represents the reader firmware version.
    /// </summary>
    public sealed class RFIDVersion
    {
        int minorVersion;
        int majorVersion;
        /// <summary>
        /// The main firmware minor version.
        /// </summary>
        public int MinorVersion
        {
            get
            {
                return minorVersion;
            }
        }
        /// <summary>
        /// The main firmware major version.
        /// </summary>
        public int MajorVersion
        {
            get
            {
                return majorVersion;
            }
        }
        /// <summary>
        /// The RFIDVersion class constructor.
        /// </summary>
        /// <param name="minorVersion">The main firmware minor version.</param>
        /// <param name="majorVersion">The main firmware major version.</param>
        internal RFIDVersion(int minorVersion, int majorVersion)
        {
            this.minorVersion = minorVersion;
            this.majorVersion = majorVersion;
        }

        public override string ToString()
        {
            // A negative part on either side marks the version as unknown.
            if ((minorVersion < 0) || (majorVersion < 0))
            {
                return "Unknown version!";
            }
            // Major comes first, so major 2 and minor 5 print as "v 2.5".
            return "v " + majorVersion.ToString() + "." + minorVersion.ToString();
        }
    }
}
