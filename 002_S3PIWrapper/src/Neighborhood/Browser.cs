using System;
using s3pi.Interfaces;
using s3pi.Package;
using System.IO;
using S3PIWrapper.DataTypes;

namespace S3PIWrapper.Neighborhood
{
    ///<summary>
    /// A Browser used for:
    /// Getting the name or description of a Neighborhood
    /// i.e. loading and saving of neighborhood names and descriptions.
    ///</summary>
    public class Browser
    {
        ///<summary>
        /// Initialises a new Browser for this Neighborhood package
        ///</summary>
        ///<param name="Package_FileName">Full pathname of the Neighborhood Package</param>
        public Browser(String Package_FileName)
        {
            if (File.Exists(Package_FileName))
            {
                if (Internal_Shared_Data.Filename == null)
                {
                    Internal_Shared_Data.Filename = Package_FileName;
                    if (Internal_Shared_Data.resourceList == null)
                    {
                        Internal_Shared_Data.GetResources();
                    }
                }
            }
            else
            {
                if (Internal_Shared_Data.Filename == null)
                {
                    Internal_Shared_Data.Filename = null;
                }
            }
        }

        ///<summary>
        /// Disposes of the loaded Neighborhood Package and all associated resources.
        ///</summary>
        public void Dispose()
        {
            Package.ClosePackage(0, Internal_Shared_Data.CurrentPackage);
            Internal_Shared_Data.filename = null;
            Internal_Shared_Data.resourceList = null;
        }

        ///<summary>
        /// Retrieves a stream to the Neighborhood 256x256 JPG Thumbnail
        ///</summary>
        ///<returns>A System.IO.Stream. Null on failure.</returns>
        public Stream GetNeighborHood_Thumbnail()
        {
            Public_Shared_Data.ResourceEntryType nt = new Public_Shared_Data.ResourceEntryType();
            nt.ResourceIndex = ushort.MaxValue;
            nt.ResourceType = 0x0668F635;
            nt.ResourceGroup = 0x00000000;
            nt.ResourceInstance = 0x0000000000000001;
            nt.ResourceCompressed = 0x0000;
            nt.ResourceUnknown2 = 0x00000001;
            Internal_Shared_Data.FindResource(ref nt);
            // FindResource leaves the index at ushort.MaxValue when nothing matches.
            if (nt.ResourceIndex == ushort.MaxValue) { return null; }
            System.IO.Stream retVal = Internal_Shared_Data.ExtractResource(ref nt, true);
            return retVal;
        }

        ///<summary>
        /// Retrieves a stream to the Neighborhood Name and Description
        ///</summary>
        ///<returns>A System.IO.Stream containing the Name and Description. Null on failure.</returns>
        public Stream GetNeighborhood_Name_Description()
        {
            Public_Shared_Data.ResourceEntryType nt = new Public_Shared_Data.ResourceEntryType();
            nt.ResourceIndex = ushort.MaxValue;
            nt.ResourceType = 0x73E93EEB;
            nt.ResourceGroup = 0x00000000;
            nt.ResourceInstance = 0x0000000000000000;
            nt.ResourceCompressed = 0xFFFF;
            nt.ResourceUnknown2 = 0x00000001;
            Internal_Shared_Data.FindResource(ref nt);
            if (nt.ResourceIndex == ushort.MaxValue) { return null; }
            Stream retval = Internal_Shared_Data.ExtractResource(ref nt, true);
            if (retval == null) { return null; }
            else
            {
                return retval;
            }
        }
    }
}
