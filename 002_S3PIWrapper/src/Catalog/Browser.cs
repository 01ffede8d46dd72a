/*
 * Reads catalog resources from game package files and turns them into display data: name,
 * description, price, thumbnail and category strings, or numeric sort flags. A Browser instance
 * opens one package into static state (CurrentPackage, resourceList). GetResourceCount,
 * GetResourceData, GetCatalogData and GetSortFlagsAtIndex then index that state, so constructing a
 * second Browser replaces the package the first one sees. Thumbnails come from a separate shared
 * package that is opened on the first lookup. Names are read from a string table inside the
 * current package, with a cached resource name as fallback. The static helpers search raw byte
 * arrays for 16-byte type/group/instance keys or 3-byte patterns and overwrite them in place, or
 * parse object catalog data to read or change its TGI blocks.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using s3pi.DefaultResource;
using s3pi.Extensions;
using s3pi.Interfaces;
using s3pi.Package;
using s3pi.WrapperDealer;

using NameMapResource;

namespace S3PIWrapper.Catalog
{
  public class Browser
  {
    #region Data
    /// <summary>
    /// Set only after both the thumbnail package and its index list were obtained. The open method
    /// does nothing while it is true and the close method acts only while it is true, so repeated
    /// calls of either are harmless.
    /// </summary>
    internal static bool THUMBNAIL_PACKAGE_OPEN = false;
    /// <summary>
    /// Same guard for ResNamePackage; GetCatalogStreamAtIndex sets it back to false by closing the
    /// package after each read.
    /// </summary>
    internal static bool RESNAME_PACKAGE_OPEN = false;

    public static ImageList CatalogBrowser_ImageList = new ImageList();

    //internal handlers
    internal static IPackage ThumbnailPackage = null;
    /// <summary>
    /// Index entries of ThumbnailPackage, scanned by GetCatalogThumbnail and indexed directly by
    /// GetCatalogThumbnailAtIndex; null again after CloseThumbnailPackage.
    /// </summary>
    internal static IList<IResourceIndexEntry> ThumbnailresourceList = null;

    /// <summary>
    /// Package holding the name map read by GetResourceName; it must be opened with
    /// OpenResNamePackageFile before that call.
    /// </summary>
    internal static IPackage ResNamePackage = null;
    internal static IList<IResourceIndexEntry> ResNameresourceList = null;

    //public collections used in main form
    public static List<CatalogObjectData> CatalogDataCollection = new List<CatalogObjectData>();
    /// <summary>
    /// Holds a single type, 0x319E4F1D, the same value GetCatalogData parses as
    /// ObjectCatalogResource.
    /// </summary>
    public static List<uint> CatalogHandledTypes = new List<uint>(new uint[] { 0x319E4F1D });

    //internal class vars
    internal static IPackage CurrentPackage = null;
    /// <summary>
    /// Static like CurrentPackage, so every Browser shares it. It stays null until a constructor
    /// opens a package, so the instance readers need such an open to have succeeded first.
    /// </summary>
    internal static IList<IResourceIndexEntry> resourceList = null;

    #endregion

    /// <summary>
    /// Basic 'CatalogBrowser' constructor
    /// </summary>
    /// <param name="Package_FileName">
    /// Filename including path
    /// </param>
    public Browser(string Package_FileName)
    {
      // When the file is missing, neither static field changes and this instance reads whatever an
      // earlier Browser opened. If OpenPackage returns null, CurrentPackage becomes null while
      // resourceList keeps its earlier list. A package already held in CurrentPackage is not
      // closed here.
      if (File.Exists(Package_FileName))
      {
        CurrentPackage = Package.OpenPackage(0, Package_FileName);
        if (CurrentPackage != null)
        {
          resourceList = CurrentPackage.GetResourceList;
        }
      }
    }

    public void Dispose()
    {
      // Closes whatever package the static field holds, which may have been opened by another
      // Browser. CurrentPackage keeps its reference; only the index list is cleared.
      Package.ClosePackage(0, CurrentPackage);
      resourceList = null;
    }

    /// <summary>
    /// Get the amount of 'package' file index entries
    /// </summary>
    /// <returns>
    /// Integer value
    /// </returns>
    public int GetResourceCount()
    {
      // Valid indices for the other instance methods run from 0 to this count minus one.
      return resourceList.Count;
    }

    /// <summary>
    /// Update main form 'public_resource' class vars with data about the 'package' files index entries
    /// </summary>
    /// <param name="ResourceEntryIndex">
    /// Integer value referencing the 'package' files index entry
    /// </param>
    public void GetResourceData(ref Public_Shared_Data.ResourceEntryType ResourceEntryIndex)
    {
      // ResourceIndex is read from the caller's struct and must already be in range; the five
      // fields of that index entry are written back through the ref parameter.
      ResourceEntryIndex.ResourceType = resourceList[ResourceEntryIndex.ResourceIndex].ResourceType;
      ResourceEntryIndex.ResourceGroup = resourceList[ResourceEntryIndex.ResourceIndex].ResourceGroup;
      ResourceEntryIndex.ResourceInstance = resourceList[ResourceEntryIndex.ResourceIndex].Instance;
      ResourceEntryIndex.ResourceCompressed = resourceList[ResourceEntryIndex.ResourceIndex].Compressed;
      ResourceEntryIndex.ResourceUnknown2 = resourceList[ResourceEntryIndex.ResourceIndex].Unknown2;
    }

    /// <summary>
    /// Initialize the 'CatalogData' structures
    /// </summary>
    /// <param name="MyCatalogObjectData"></param>
    public void GetCatalogData(ref CatalogObjectData MyCatalogObjectData)
    {
      TGIN MyTGIN = new TGIN();

      IResource myResource = null;
      DefaultResourceHandler resourceHandler = new DefaultResourceHandler();

      MyTGIN = (TGIN)(resourceList[MyCatalogObjectData.ObjectData.ResourceIndex] as AResourceIndexEntry);

      // Reads the catalog resource at the caller's ResourceIndex. The branch below is chosen by
      // the caller's ObjectData.ResType, not by the entry's own type, so the two must agree for
      // the parse to fit the data.
      myResource = WrapperDealer.GetResource(0, CurrentPackage, resourceList[MyCatalogObjectData.ObjectData.ResourceIndex], true);

      if (myResource != null)
      {
        // Each listed type fills price, name, description, resource name, thumbnail and
        // categories; an unlisted type leaves the struct unchanged. Only the thumbnail type passed
        // to GetCatalogThumbnail differs per branch, while group and instance come from the
        // caller's ObjectData.
        switch (MyCatalogObjectData.ObjectData.ResType)
        {
          // Parsed as FenceCatalogResource; categories are fixed to Build with sub flag 0x0008,
          // the same constant GetSortFlagsAtIndex returns for this type.
          case 0x0418FE2A:
            {
              CatalogResource.FenceCatalogResource fenceCatalog = new CatalogResource.FenceCatalogResource(0, myResource.Stream);
              MyCatalogObjectData.ObjectData.CatalogPrice = fenceCatalog.CommonBlock.Price;

              // Strings come back as printable ASCII. A missing name falls back to the cached
              // resource name, and a missing description becomes "none".
              CatalogNameDescription_ReturnType nameDescriptionText = GetCatalogNameDescriptionText(MyCatalogObjectData.PackageName,
                                                                                                    MyCatalogObjectData.ObjectData.ResourceIndex,
                                                                                                    fenceCatalog.CommonBlock.NameGUID,
                                                                                                    fenceCatalog.CommonBlock.DescGUID);

              MyCatalogObjectData.ObjectData.CatalogName = nameDescriptionText.name;
              MyCatalogObjectData.ObjectData.CatalogDescription = nameDescriptionText.descr;
              MyCatalogObjectData.ResName = nameDescriptionText.resname;

              // A thumbnail that can't be found yields index -1 and a null stream, which are
              // stored as they are.
              CatalogThumbnail_ReturnType returnThumbnail = GetCatalogThumbnail(0x2653E3CA,
                                                                                 MyCatalogObjectData.ObjectData.Group,
                                                                                 MyCatalogObjectData.ObjectData.Instance);

              MyCatalogObjectData.ObjectData.CatalogThumbnail = returnThumbnail.ThumbnailStream;
              MyCatalogObjectData.ObjectData.CatalogThumbnailIndex = returnThumbnail.ThumbnailIndex;
              MyCatalogObjectData.ObjectData.CatalogThumbnailType = returnThumbnail.CatalogThumbnailType;

              MyCatalogObjectData.ObjectData.CatalogFunctionCategoryFlags = "Build";
              MyCatalogObjectData.ObjectData.CatalogCategorySubFlags = SortFlags.ConvertBuildFlagsToString(0x0008u);
              break;
            }
          // Parsed as StairsCatalogResource; Build with sub flag 0x1000.
          case 0x049CA4CD:
            {
              CatalogResource.StairsCatalogResource stairsCatalog = new CatalogResource.StairsCatalogResource(0, myResource.Stream);
              MyCatalogObjectData.ObjectData.CatalogPrice = stairsCatalog.CommonBlock.Price;

              CatalogNameDescription_ReturnType nameDescriptionText = GetCatalogNameDescriptionText(MyCatalogObjectData.PackageName,
                                                                                                    MyCatalogObjectData.ObjectData.ResourceIndex,
                                                                                                    stairsCatalog.CommonBlock.NameGUID,
                                                                                                    stairsCatalog.CommonBlock.DescGUID);

              MyCatalogObjectData.ObjectData.CatalogName = nameDescriptionText.name;
              MyCatalogObjectData.ObjectData.CatalogDescription = nameDescriptionText.descr;
              MyCatalogObjectData.ResName = nameDescriptionText.resname;

              CatalogThumbnail_ReturnType returnThumbnail = GetCatalogThumbnail(0x5DE9DBA2,
                                                                                 MyCatalogObjectData.ObjectData.Group,
                                                                                 MyCatalogObjectData.ObjectData.Instance);

              MyCatalogObjectData.ObjectData.CatalogThumbnail = returnThumbnail.ThumbnailStream;
              MyCatalogObjectData.ObjectData.CatalogThumbnailIndex = returnThumbnail.ThumbnailIndex;
              MyCatalogObjectData.ObjectData.CatalogThumbnailType = returnThumbnail.CatalogThumbnailType;

              MyCatalogObjectData.ObjectData.CatalogFunctionCategoryFlags = "Build";
              MyCatalogObjectData.ObjectData.CatalogCategorySubFlags = SortFlags.ConvertBuildFlagsToString(0x1000u);
              break;
            }
          // Parsed as FireplaceCatalogResource; Build with sub flag 0x0040.
          case 0x04F3CC01:
            {
              CatalogResource.FireplaceCatalogResource fireplaceCatalog = new CatalogResource.FireplaceCatalogResource(0, myResource.Stream);
              MyCatalogObjectData.ObjectData.CatalogPrice = fireplaceCatalog.CommonBlock.Price;

              CatalogNameDescription_ReturnType nameDescriptionText = GetCatalogNameDescriptionText(MyCatalogObjectData.PackageName,
                                                                                                    MyCatalogObjectData.ObjectData.ResourceIndex,
                                                                                                    fireplaceCatalog.CommonBlock.NameGUID,
                                                                                                    fireplaceCatalog.CommonBlock.DescGUID);

              MyCatalogObjectData.ObjectData.CatalogName = nameDescriptionText.name;
              MyCatalogObjectData.ObjectData.CatalogDescription = nameDescriptionText.descr;
              MyCatalogObjectData.ResName = nameDescriptionText.resname;

              CatalogThumbnail_ReturnType returnThumbnail = GetCatalogThumbnail(0x05B1769A,
                                                                                 MyCatalogObjectData.ObjectData.Group,
                                                                                 MyCatalogObjectData.ObjectData.Instance);

              MyCatalogObjectData.ObjectData.CatalogThumbnail = returnThumbnail.ThumbnailStream;
              MyCatalogObjectData.ObjectData.CatalogThumbnailIndex = returnThumbnail.ThumbnailIndex;
              MyCatalogObjectData.ObjectData.CatalogThumbnailType = returnThumbnail.CatalogThumbnailType;

              MyCatalogObjectData.ObjectData.CatalogFunctionCategoryFlags = "Build";
              MyCatalogObjectData.ObjectData.CatalogCategorySubFlags = SortFlags.ConvertBuildFlagsToString(0x0040u);
              break;
            }
          // Parsed as ObjectCatalogResource, the only branch whose categories come from the
          // resource's own flags.
          case 0x319E4F1D:
            {
              CatalogResource.ObjectCatalogResource objectCatalog = new CatalogResource.ObjectCatalogResource(0, myResource.Stream);
              MyCatalogObjectData.ObjectData.CatalogPrice = objectCatalog.CommonBlock.Price;

              CatalogNameDescription_ReturnType nameDescriptionText = GetCatalogNameDescriptionText(MyCatalogObjectData.PackageName,
                                                                                                    MyCatalogObjectData.ObjectData.ResourceIndex,
                                                                                                    objectCatalog.CommonBlock.NameGUID,
                                                                                                    objectCatalog.CommonBlock.DescGUID);

              MyCatalogObjectData.ObjectData.CatalogName = nameDescriptionText.name;
              MyCatalogObjectData.ObjectData.CatalogDescription = nameDescriptionText.descr;
              MyCatalogObjectData.ResName = nameDescriptionText.resname;

              CatalogThumbnail_ReturnType returnThumbnail = GetCatalogThumbnail(0x0580A2B6,
                                                                                 MyCatalogObjectData.ObjectData.Group,
                                                                                 MyCatalogObjectData.ObjectData.Instance);

              MyCatalogObjectData.ObjectData.CatalogThumbnail = returnThumbnail.ThumbnailStream;
              MyCatalogObjectData.ObjectData.CatalogThumbnailIndex = returnThumbnail.ThumbnailIndex;
              MyCatalogObjectData.ObjectData.CatalogThumbnailType = returnThumbnail.CatalogThumbnailType;

              // Function flags take precedence: when they are non-zero, the function and
              // sub-category flags are converted. Build flags are used only when the function
              // flags are zero, and with both zero the strings read "Unknown". Example:
              // FunctionCategoryFlags 0 and BuildCategoryFlags 0x0040 give "Build" plus the
              // build-flag string for 0x0040.
              if (objectCatalog.FunctionCategoryFlags == 0)
              {
                if (objectCatalog.BuildCategoryFlags != 0)
                {
                  MyCatalogObjectData.ObjectData.CatalogFunctionCategoryFlags = "Build";
                  MyCatalogObjectData.ObjectData.CatalogCategorySubFlags = SortFlags.ConvertBuildFlagsToString((uint)objectCatalog.BuildCategoryFlags);
                }
                else
                {
                  MyCatalogObjectData.ObjectData.CatalogFunctionCategoryFlags = "Unknown";
                  MyCatalogObjectData.ObjectData.CatalogCategorySubFlags = "Unknown";
                }
              }
              else
              {
                MyCatalogObjectData.ObjectData.CatalogFunctionCategoryFlags = SortFlags.ConvertCategoryFlagsToString((uint)objectCatalog.FunctionCategoryFlags);
                MyCatalogObjectData.ObjectData.CatalogCategorySubFlags = SortFlags.ConvertCategorySubFlagsToString((ulong)objectCatalog.FunctionSubCategoryFlags);
              }

              break;
            }
          default: break;
        }
      }
      else
      {
        // A null resource leaves the struct as the caller passed it; only this message results.
        MessageBox.Show("ERROR: Unable to read catalog stream!", "ERROR",
                          MessageBoxButtons.OK, MessageBoxIcon.Error);
      }

      return;
    }

    /// <summary>
    /// Numeric counterpart of the category logic in GetCatalogData. ArrayIndex picks the type from
    /// CacheSystem.ObjectDataCache, while ResourceIndex picks the data from resourceList, so both
    /// must describe the same object. An unlisted type or an unreadable resource returns both flags
    /// as zero.
    /// </summary>
    public SortFlags_ReturnType GetSortFlagsAtIndex(int ArrayIndex, int ResourceIndex)
    {
      SortFlags_ReturnType returnFlags = new SortFlags_ReturnType();
      TGIN MyTGIN = new TGIN();

      IResource myResource = null;
      DefaultResourceHandler resourceHandler = new DefaultResourceHandler();

      MyTGIN = (TGIN)(resourceList[ResourceIndex] as AResourceIndexEntry);

      myResource =  WrapperDealer.GetResource(1, CurrentPackage, resourceList[ResourceIndex], false);

      if (myResource != null)
      {
        switch (CacheSystem.ObjectDataCache[ArrayIndex].Cached_ObjectData.Cached_ResType)
        {
          case 0x0418FE2A:
            {
              // The fence, stairs and fireplace branches parse the resource but return fixed
              // flags: function 0 and the build sub flag GetCatalogData uses for that type.
              CatalogResource.FenceCatalogResource fenceCatalog = new CatalogResource.FenceCatalogResource(1, myResource.Stream);
              returnFlags.FunctionSortFlags = 0;
              returnFlags.FunctionSubSortFlags = 0x0008;
              break;
            }
          case 0x049CA4CD:
            {
              CatalogResource.StairsCatalogResource stairsCatalog = new CatalogResource.StairsCatalogResource(1, myResource.Stream);
              returnFlags.FunctionSortFlags = 0;
              returnFlags.FunctionSubSortFlags = 0x1000;
              break;
            }
          case 0x04F3CC01:
            {
              CatalogResource.FireplaceCatalogResource fireplaceCatalog = new CatalogResource.FireplaceCatalogResource(1, myResource.Stream);
              returnFlags.FunctionSortFlags = 0;
              returnFlags.FunctionSubSortFlags = 0x0040;
              break;
            }
          case 0x319E4F1D:
            {
              CatalogResource.ObjectCatalogResource objectCatalog = new CatalogResource.ObjectCatalogResource(1, myResource.Stream);

              // Same precedence as GetCatalogData. Non-zero function flags win; otherwise build
              // flags are returned as sub flags with function 0; otherwise both are 0. A function
              // value of 0 therefore means build or unknown.
              if (objectCatalog.FunctionCategoryFlags == 0)
              {
                if (objectCatalog.BuildCategoryFlags != 0)
                {
                  returnFlags.FunctionSortFlags = 0;
                  returnFlags.FunctionSubSortFlags = (uint)objectCatalog.BuildCategoryFlags;
                }
                else
                {
                  returnFlags.FunctionSortFlags = 0;
                  returnFlags.FunctionSubSortFlags = 0;
                }
              }
              else
              {
                returnFlags.FunctionSortFlags = (uint)objectCatalog.FunctionCategoryFlags;
                returnFlags.FunctionSubSortFlags = (ulong)objectCatalog.FunctionSubCategoryFlags;
              }
              break;
            }
          default: break;
        }
      }
      return returnFlags;
    }
    #region Resource Name Map
    /// <summary>
    /// Opens the shared thumbnail package under Public_Shared_Data.GamePath. Any failure is written
    /// to the console and the flag stays false, so the next thumbnail lookup tries again.
    /// </summary>
    internal static void OpenThumbnailPackage()
    {
      try
      {
        if (!THUMBNAIL_PACKAGE_OPEN)
        {
          ThumbnailPackage = Package.OpenPackage(0, Public_Shared_Data.GamePath + @"\Thumbnails\AllThumbnails.package");
          ThumbnailresourceList = ThumbnailPackage.GetResourceList;
          THUMBNAIL_PACKAGE_OPEN = true;
        }
      }
      catch (Exception ex)
      {
        Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace);
      }
    }

    /// <summary>
    /// Releases the thumbnail package; the next thumbnail lookup reopens it through
    /// OpenThumbnailPackage.
    /// </summary>
    public static void CloseThumbnailPackage()
    {
      try
      {
        if (THUMBNAIL_PACKAGE_OPEN)
        {
          Package.ClosePackage(0, ThumbnailPackage);
          ThumbnailresourceList = null;
          THUMBNAIL_PACKAGE_OPEN = false;
        }
      }
      catch (Exception ex)
      {
        Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace);
      }
    }

    /// <summary>
    /// The file name is used only when no name package is open; while one is, a call with another
    /// file keeps the old package.
    /// </summary>
    internal static void OpenResNamePackageFile(string PackageFile)
    {
      try
      {
        if (!RESNAME_PACKAGE_OPEN)
        {
          ResNamePackage = Package.OpenPackage(0, PackageFile);
          ResNameresourceList = ResNamePackage.GetResourceList;
          RESNAME_PACKAGE_OPEN = true;
        }
      }
      catch (Exception ex)
      {
        Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace);
      }
    }

    public static void CloseResNamePackageFile()
    {
      try
      {
        if (RESNAME_PACKAGE_OPEN)
        {
          Package.ClosePackage(0, ResNamePackage);
          ResNameresourceList = null;
          RESNAME_PACKAGE_OPEN = false;
        }
      }
      catch (Exception ex)
      {
        Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace);
      }
    }
    #endregion
    /// <summary>
    /// Grabs the catalog thumbnail from one of the opened package files
    /// </summary>
    /// <param name="Thumbnail_Index">
    /// Index of the thumbnail file to get
    /// </param>
    /// <returns>
    /// 'Stream' object - can be NULL if error occurred
    /// </returns>
    public static Stream GetCatalogThumbnailAtIndex(int Thumbnail_Index)
    {
      // Opens the thumbnail package on demand. An index outside the list, or a list that could not
      // be loaded, ends in the catch and returns null.
      if (!THUMBNAIL_PACKAGE_OPEN)
      {
        OpenThumbnailPackage();
      }

      IResource myResource = null;
      try
      {
        TGIN MyTGIN = (TGIN)(ThumbnailresourceList[Thumbnail_Index] as AResourceIndexEntry);

        myResource =  WrapperDealer.GetResource(1, ThumbnailPackage, ThumbnailresourceList[Thumbnail_Index], false);
      }
      catch (Exception ex)
      {
        Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace);
        return null;
      }
      if (myResource != null)
      {
        return myResource.Stream;
      }
      else
      {
        return null;
      }
    }

    /// <summary>
    /// Grabs the catalog thumbnail from one of the opened package files
    /// </summary>
    /// <returns>
    /// 'Stream' object - can be NULL if error occurred
    /// </returns>
    internal CatalogThumbnail_ReturnType GetCatalogThumbnail(uint ThumbnailType, uint Group, ulong Instance)
    {
      // Finds the thumbnail by exact key: ThumbnailType plus the catalog's group and instance,
      // with Compressed 0 and Unknown2 1 also required to match. The scan is linear over the whole
      // thumbnail package and stops at the first match.
      if (!THUMBNAIL_PACKAGE_OPEN)
      {
        OpenThumbnailPackage();
      }

      Public_Shared_Data.ResourceEntryType MyResourceEntry = new Public_Shared_Data.ResourceEntryType();

      MyResourceEntry.ResourceIndex = -1;
      MyResourceEntry.ResourceType = ThumbnailType;
      MyResourceEntry.ResourceGroup = Group;
      MyResourceEntry.ResourceInstance = Instance;
      MyResourceEntry.ResourceCompressed = 0;
      MyResourceEntry.ResourceUnknown2 = 1;

      int i = 0;

      // Go thru all elements in the array
      for (i = 0; ThumbnailresourceList != null && i < ThumbnailresourceList.Count; i++)
      {
        // DoEvents lets the form handle pending messages during the long scan, which also means UI
        // event handlers can run before this method returns.
        Application.DoEvents();
        IResourceIndexEntry rie = ThumbnailresourceList[i];
        if (rie.ResourceType == MyResourceEntry.ResourceType &&
                rie.ResourceGroup == MyResourceEntry.ResourceGroup &&
                rie.Instance == MyResourceEntry.ResourceInstance &&
                rie.Compressed == MyResourceEntry.ResourceCompressed &&
                rie.Unknown2 == MyResourceEntry.ResourceUnknown2)
        {
          MyResourceEntry.ResourceIndex = i;
          break;
        }
      }

      IResource myResource = null;
      try
      {
        // With no match, ResourceIndex is still -1, so this access throws and the catch returns
        // index -1 with a null stream; a null resource gives the same result.
        TGIN MyTGIN2 = (TGIN)(ThumbnailresourceList[MyResourceEntry.ResourceIndex] as AResourceIndexEntry);

        DefaultResourceHandler resourceHandler = new DefaultResourceHandler();
        myResource =  WrapperDealer.GetResource(1, ThumbnailPackage, ThumbnailresourceList[MyResourceEntry.ResourceIndex], false);
      }
      catch (Exception ex)
      {
        Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace);
        return new CatalogThumbnail_ReturnType() { ThumbnailIndex = -1, ThumbnailStream = null, CatalogThumbnailType = ThumbnailType };
      }
      if (myResource != null)
        return new CatalogThumbnail_ReturnType() { ThumbnailIndex = MyResourceEntry.ResourceIndex, ThumbnailStream = myResource.Stream, CatalogThumbnailType = ThumbnailType };
      else
        return new CatalogThumbnail_ReturnType() { ThumbnailIndex = -1, ThumbnailStream = null, CatalogThumbnailType = ThumbnailType };
    }

    /// <summary>
    /// Builds the display strings for one catalog entry. The string table is found in the current
    /// package by a fixed key, read fully into memory and searched for the 8-byte name and
    /// description GUIDs. The resource name comes from CacheSystem.DataCache. Any exception inside
    /// the try returns all three strings as "none" after showing the error.
    /// </summary>
    internal CatalogNameDescription_ReturnType GetCatalogNameDescriptionText(string PackageName, int ResIndex, ulong NameGUID, ulong DescGUID)
    {
      Public_Shared_Data.ResourceEntryType MyResourceEntry = new Public_Shared_Data.ResourceEntryType();

      MyResourceEntry.ResourceType = 0x220557DA; // 570775514
      MyResourceEntry.ResourceGroup = 0;
      MyResourceEntry.ResourceInstance = 0xF16B00BA8342F;
      MyResourceEntry.ResourceCompressed = 65535;
      MyResourceEntry.ResourceUnknown2 = 1;
      // ResourceIndex stays -1 when the package holds no such table.
      MyResourceEntry.ResourceIndex = -1;

      int i = 0;

      // Go thru all elements in the array
      for (i = 0; i < resourceList.Count; i++)
      {
        Application.DoEvents();
        IResourceIndexEntry rie = resourceList[i];
        if (rie.ResourceType == MyResourceEntry.ResourceType &&
                rie.ResourceGroup == MyResourceEntry.ResourceGroup &&
                rie.Instance == MyResourceEntry.ResourceInstance &&
                rie.Compressed == MyResourceEntry.ResourceCompressed &&
                rie.Unknown2 == MyResourceEntry.ResourceUnknown2)
        {
          MyResourceEntry.ResourceIndex = i;
          break;
        }
      }

      // Get the STBL file; a package without it reads as an empty table
      IResource myResource = null;
      if (MyResourceEntry.ResourceIndex >= 0) myResource = WrapperDealer.GetResource(1, CurrentPackage, resourceList[MyResourceEntry.ResourceIndex], false);

      // With no table, an empty MemoryStream is read, so buffer is empty and both GUID searches
      // return UInt32.MaxValue.
      BinaryReader reader = new BinaryReader(myResource == null ? new MemoryStream() : myResource.Stream);
      byte[] buffer = reader.ReadBytes((int)reader.BaseStream.Length);
      // GetBytes lays the GUIDs out in the machine's byte order (little-endian on usual PCs), so
      // the search matches the table only where the GUID bytes are stored in that order.
      byte[] HexValue_NameGUID = BitConverter.GetBytes(NameGUID);
      byte[] HexValue_DescGUID = BitConverter.GetBytes(DescGUID);

      try
      {
        // Search for the 'name' GUID
        int PackageName_Index = 0;
        ArrayList Package_Names = new ArrayList();
        string MyResourceName = "";

        // Go thru all elements in the array
        for (i = 0; i < CacheSystem.DataCache.Count; i++)
        {
          // Keys are lower-cased "path\filename", so PackageName must use the same form; lowering
          // both sides makes the match ignore case.
          Package_Names.Add(CacheSystem.DataCache[i].Cached_FilePath.ToLower() + @"\" + CacheSystem.DataCache[i].Cached_FileName.ToLower());
        }

        PackageName_Index = Package_Names.IndexOf(PackageName.ToLower());

        // The cache position is the package's position in DataCache plus the resource index; a
        // position outside DataCache throws and lands in the catch.
        int CurrentObject_Index = PackageName_Index + ResIndex;

        // An empty cached name becomes "none".
        if (CacheSystem.DataCache[CurrentObject_Index].Cached_ResourceName != "")
        {
          MyResourceName = CacheSystem.DataCache[CurrentObject_Index].Cached_ResourceName;
        }
        else
        {
          MyResourceName = "none";
        }

        string myCatalogName = "";
        string myCatalogDescr = "";

        // nameOffset points just past the GUID, at the length field of its string.
        UInt32 nameOffset = IndexOf_STBL_GUID(buffer, HexValue_NameGUID);

        // Requiring nameOffset + 4 to fit in the buffer means nameStartingIndex can't exceed
        // buffer.Length, so the subtraction below can't wrap.
        if (nameOffset != UInt32.MaxValue && (ulong)nameOffset + 4 <= (ulong)buffer.Length)
        {
          UInt32 nameStartingIndex = nameOffset + 4;
          byte[] byteOfStringSize = new byte[4];
          // Only the first three of the four length bytes are copied; the fourth stays zero.
          for (i = 0; i < byteOfStringSize.Length - 1; i++)
          {
            byteOfStringSize[i] = buffer[nameOffset + i];
          }

          // The count is in characters; it is doubled to bytes for two-byte units and clipped to
          // the bytes left. Example: a count of 2 before the bytes 'H',0,'i',0 gives length 4, the
          // loop copies 'H',0,'i', and stripping '\0' leaves "Hi".
          UInt32 lengthOfStringSize = BitConverter.ToUInt32(byteOfStringSize, 0) * 2;
          lengthOfStringSize = Math.Min(lengthOfStringSize, (UInt32)buffer.Length - nameStartingIndex);
          char[] letterOfString = new char[(int)lengthOfStringSize];
          // Each byte becomes one char, so the high byte of each UTF-16 unit turns into '\0' and
          // is stripped below; non-Latin text keeps only its low bytes. The last byte of the range
          // is never copied, and an empty range copies nothing.
          for (i = 0; i + 1 < lengthOfStringSize; i++)
          {
            letterOfString[i] = (char)buffer[nameStartingIndex + i];
          }

          myCatalogName = new string(letterOfString).Replace("\0", "");

          // A name that is found but empty after stripping falls back to the resource name.
          if (MyResourceName != "" && myCatalogName == "")
          {
            myCatalogName = MyResourceName;
          }

          if (MyResourceName == "" && myCatalogName == "")
          {
            myCatalogName = "none";
            MyResourceName = "none";
          }
        }
        else
        {
          // No GUID match: the name falls back to the resource name in the same way.
          if (MyResourceName != "" && myCatalogName == "")
          {
            myCatalogName = MyResourceName;
          }

          if (MyResourceName == "" && myCatalogName == "")
          {
            myCatalogName = "none";
            MyResourceName = "none";
          }
        }

        // The description uses the same decoding as the name but has no resource-name fallback. A
        // missing description gives "none", while one found but empty stays empty.
        UInt32 descrOffset = IndexOf_STBL_GUID(buffer, HexValue_DescGUID);

        if (descrOffset != UInt32.MaxValue && (ulong)descrOffset + 4 <= (ulong)buffer.Length)
        {
          UInt32 descrStartingIndex = descrOffset + 4;
          byte[] byteOfStringSize = new byte[4];
          for (i = 0; i < byteOfStringSize.Length - 1; i++)
          {
            byteOfStringSize[i] = buffer[descrOffset + i];
          }

          UInt32 lengthOfStringSize = BitConverter.ToUInt32(byteOfStringSize, 0) * 2;
          lengthOfStringSize = Math.Min(lengthOfStringSize, (UInt32)buffer.Length - descrStartingIndex);
          char[] letterOfString = new char[(int)lengthOfStringSize];
          for (i = 0; i + 1 < lengthOfStringSize; i++)
          {
            letterOfString[i] = (char)buffer[descrStartingIndex + i];
          }

          myCatalogDescr = new string(letterOfString).Replace("\0", "");
        }
        else
        {
          myCatalogDescr = "none";
        }

        CatalogNameDescription_ReturnType NameDescription = new CatalogNameDescription_ReturnType();

        string cleanName = "";
        string cleanDescr = "";
        string cleanRes = "";

        // Removes every character outside printable ASCII (space to tilde), so tabs, newlines and
        // any other character leave all three strings.
        cleanName = Regex.Replace(myCatalogName, @"[^\x20-\x7e]", "");
        cleanDescr = Regex.Replace(myCatalogDescr, @"[^\x20-\x7e]", "");
        cleanRes = Regex.Replace(MyResourceName, @"[^\x20-\x7e]", "");

        NameDescription.name = cleanName;
        NameDescription.descr = cleanDescr;
        NameDescription.resname = cleanRes;

        return NameDescription;
      }
      catch (Exception ex)
      {
        CatalogNameDescription_ReturnType NameDescription = new CatalogNameDescription_ReturnType();
        NameDescription.name = "none";
        NameDescription.descr = "none";
        NameDescription.resname = "none";
        MessageBox.Show(ex.Message + "\n\n" + ex.StackTrace);
        return NameDescription;
      }
    }

    /// <summary>
    /// Searches thru the STBL's contents to find the needed values
    /// </summary>
    internal UInt32 IndexOf_STBL_GUID(byte[] searchIn, byte[] searchFor)
    {
      // Byte-by-byte search whose match test reads eight bytes of searchFor, so searchFor must
      // hold at least eight. It returns the offset just after the first match, or UInt32.MaxValue
      // when there is none, including when searchIn is shorter than searchFor. Example: a GUID
      // starting at byte 20 returns 28.
      int i = 0;

      try
      {
        for (i = 0; i <= searchIn.Length - searchFor.Length; i++)
        {
          Application.DoEvents();
          if ((searchIn[i] == searchFor[0]) && (searchIn[i + 1] == searchFor[1]) &&
                (searchIn[i + 2] == searchFor[2]) && (searchIn[i + 3] == searchFor[3]) &&
                (searchIn[i + 4] == searchFor[4]) && (searchIn[i + 5] == searchFor[5]) &&
                (searchIn[i + 6] == searchFor[6]) && (searchIn[i + 7] == searchFor[7]))
          {
            return Convert.ToUInt32(i + 8);
          }
        }

        return UInt32.MaxValue;
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message + "\n\n" + ex.StackTrace);
        return UInt32.MaxValue;
      }
    }

    /// <summary>
    /// Looks up a name by instance alone, in the first resource of type 0x0166038C found in
    /// ResNamePackage, which must already be open. It returns an empty string when there is no such
    /// resource or the map lacks the instance. The map is parsed again on every call.
    /// </summary>
    internal static string GetResourceName(ref Public_Shared_Data.ResourceEntryType ResourceEntryIndex)
    {
      // You only need to call this method once to the package, all name maps will be loaded.
      IPackage resNamePackage = ResNamePackage;

      // We need to get the NameMap,
      // - there may be more than one, so use the Type. 
      IResourceIndexEntry rie = resNamePackage.Find(new string[] { "ResourceType" }, new TypedValue[] { new TypedValue(typeof(uint), 0x0166038Cu) });
      if (rie != null)
      {
        IResource res = WrapperDealer.GetResource(0, ResNamePackage, rie, true);
        NameMapResource.NameMapResource nmap = new NameMapResource.NameMapResource(0, res.Stream);

        // Now we can get names with just the instance.
        if (nmap.ContainsKey(ResourceEntryIndex.ResourceInstance))
          return nmap[ResourceEntryIndex.ResourceInstance];
        else
          return "";
      }
      else
        return "";
    }

    /// <summary>
    /// Grabs the catalog resource stream from the given package file
    /// </summary>
    /// <param name="ResIndex">
    /// Resource index value
    /// </param>
    /// <returns>
    /// 'Stream' object - can be NULL if error occurred
    /// </returns>
    public static Stream GetCatalogStreamAtIndex(string PackageName, int ResIndex)
    {
      // Opens PackageName only if no name package is open, then closes the name package after the
      // read whatever the outcome. A package opened earlier by OpenResNamePackageFile is therefore
      // closed here too. ResIndex indexes that package's entries; an out-of-range index is logged
      // and gives null.
      if (!RESNAME_PACKAGE_OPEN)
      {
        OpenResNamePackageFile(PackageName);
      }

      IResource myResource = null;
      try
      {
        DefaultResourceHandler resourceHandler = new DefaultResourceHandler();
        TGIN MyTGIN = (TGIN)(ResNameresourceList[ResIndex] as AResourceIndexEntry);

        myResource = WrapperDealer.GetResource(0, ResNamePackage, ResNameresourceList[ResIndex], false);
      }
      catch (Exception ex)
      {
        Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace);
      }

      if (RESNAME_PACKAGE_OPEN)
      {
        CloseResNamePackageFile();
      }

      if (myResource != null)
      {
        return myResource.Stream;
      }
      else
      {
        return null;
      }
    }

    /// <summary>
    /// Get the count of TGIBlocks in 'Objects.package'
    /// </summary>
    public static int GetTGIBlockCount(MemoryStream data)
    {
      // ToArray copies the whole buffer regardless of Position, so the parser gets a fresh stream
      // at position 0 and the caller's stream is not read.
      MemoryStream dataCopy = new MemoryStream(data.ToArray());
      CatalogResource.ObjectCatalogResource orfile = new CatalogResource.ObjectCatalogResource(0, dataCopy);
      return orfile.TGIBlocks.Count;
    }

    /// <summary>
    /// Get the type, group and instance of the TGIBlock at the given index
    /// </summary>
    public static TGIBlock_ReturnType GetTGIBLock(MemoryStream data, int index)
    {
      // Same copy as GetTGIBlockCount. An index outside TGIBlocks returns zeros for type, group
      // and instance after logging to the console.
      MemoryStream dataCopy = new MemoryStream(data.ToArray());
      CatalogResource.ObjectCatalogResource orfile = new CatalogResource.ObjectCatalogResource(0, dataCopy);

      TGIBlock_ReturnType returnType = new TGIBlock_ReturnType();

      try
      {
        returnType.Type = orfile.TGIBlocks[index].ResourceType;
        returnType.Group = orfile.TGIBlocks[index].ResourceGroup;
        returnType.Instance = orfile.TGIBlocks[index].Instance;
      }
      catch (Exception ex)
      {
        returnType.Type = 0;
        returnType.Group = 0;
        returnType.Instance = 0;
        Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace);
        return returnType;
      }

      return returnType;
    }

    /// <summary>
    /// Set the instance of the TGIBlock at the given index
    /// </summary>
    public static Stream UpdateTGIBlockInstanceAtIndex(MemoryStream data, int index, ulong instance)
    {
      // Parses data directly rather than a copy and returns the parser's Stream after changing the
      // block. An out-of-range index is not caught.
      CatalogResource.ObjectCatalogResource orfile = new CatalogResource.ObjectCatalogResource(0, data);
      orfile.TGIBlocks[index].Instance = instance;
      return orfile.Stream;
    }

    /// <summary>
    /// Get the TGIBlock index value for '_IDR_OBJK'
    /// </summary>
    public static uint GetIndexOfOBJK(Stream data)
    {
      // Parses data directly, without the copy GetTGIBlockCount and GetTGIBLock make.
      CatalogResource.ObjectCatalogResource orfile = new CatalogResource.ObjectCatalogResource(0, data);
      return orfile.OBJKIndex;
    }
    #region DATA CACHE UPDATE
    /// <summary>
    /// Returns the offset of the first 16-byte match, or -1. The match test reads sixteen bytes of
    /// searchFor, the layout Get_TGI_Key builds. A searchIn shorter than searchFor gives -1 without
    /// scanning.
    /// </summary>
    public static int IndexOf_TGI_Key(byte[] searchIn, byte[] searchFor)
    {
      int i = 0;

      try
      {
        int FinalIndex = -1;

        for (i = 0; i <= searchIn.Length - searchFor.Length; i++)
        {
          Application.DoEvents();
          if ((searchIn[i] == searchFor[0]) && (searchIn[i + 1] == searchFor[1]) &&
                (searchIn[i + 2] == searchFor[2]) && (searchIn[i + 3] == searchFor[3]) &&
                (searchIn[i + 4] == searchFor[4]) && (searchIn[i + 5] == searchFor[5]) &&
                (searchIn[i + 6] == searchFor[6]) && (searchIn[i + 7] == searchFor[7]) &&
                (searchIn[i + 8] == searchFor[8]) && (searchIn[i + 9] == searchFor[9]) &&
                (searchIn[i + 10] == searchFor[10]) && (searchIn[i + 11] == searchFor[11]) &&
                (searchIn[i + 12] == searchFor[12]) && (searchIn[i + 13] == searchFor[13]) &&
                (searchIn[i + 14] == searchFor[14]) && (searchIn[i + 15] == searchFor[15]))
          {
            FinalIndex = i;
            return FinalIndex;
          }
        }
        return -1;
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message + "\n\n" + ex.StackTrace);
        return -1;
      }
    }

    /// <summary>
    /// Collects every match offset, overlapping ones included. It returns null rather than an empty
    /// list when there are none, so callers must check for null before passing the result to
    /// Update_Multi_TGI.
    /// </summary>
    public static List<int> IndexOf_Mult_TGI_Key(byte[] searchIn, byte[] searchFor)
    {
      List<int> FinalIndex = new List<int>();
      int i = 0;

      try
      {
        for (i = 0; i <= searchIn.Length - searchFor.Length; i++)
        {
          Application.DoEvents();
          if ((searchIn[i] == searchFor[0]) && (searchIn[i + 1] == searchFor[1]) &&
                (searchIn[i + 2] == searchFor[2]) && (searchIn[i + 3] == searchFor[3]) &&
                (searchIn[i + 4] == searchFor[4]) && (searchIn[i + 5] == searchFor[5]) &&
                (searchIn[i + 6] == searchFor[6]) && (searchIn[i + 7] == searchFor[7]) &&
                (searchIn[i + 8] == searchFor[8]) && (searchIn[i + 9] == searchFor[9]) &&
                (searchIn[i + 10] == searchFor[10]) && (searchIn[i + 11] == searchFor[11]) &&
                (searchIn[i + 12] == searchFor[12]) && (searchIn[i + 13] == searchFor[13]) &&
                (searchIn[i + 14] == searchFor[14]) && (searchIn[i + 15] == searchFor[15]))
          {
            FinalIndex.Add(i);
          }
        }
        if (FinalIndex.Count > 0)
        {
          return FinalIndex;
        }
        else
        {
          return null;
        }
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message + "\n\n" + ex.StackTrace);
        return null;
      }
    }

    /// <summary>
    /// Builds the 16-byte search key: type (4 bytes), group (4) and instance (8), each parsed as
    /// hexadecimal and laid out in the machine's byte order. Example: Type "319E4F1D" becomes 1D 4F
    /// 9E 31 on a little-endian PC, followed by the group and instance bytes. Text that isn't valid
    /// hex throws FormatException, which is not caught here.
    /// </summary>
    public static byte[] Get_TGI_Key(string Type, string Group, string Instance)
    {
      byte[] HexTYPE = BitConverter.GetBytes(Convert.ToUInt32(Type, 16));
      byte[] HexGROUP = BitConverter.GetBytes(Convert.ToUInt32(Group, 16));
      byte[] HexINSTANCE = BitConverter.GetBytes(Convert.ToUInt64(Instance, 16));
      byte[] Result = new byte[HexTYPE.Length + HexGROUP.Length + HexINSTANCE.Length];

      Buffer.BlockCopy(HexTYPE, 0, Result, 0, HexTYPE.Length);
      Buffer.BlockCopy(HexGROUP, 0, Result, HexTYPE.Length, HexGROUP.Length);
      Buffer.BlockCopy(HexINSTANCE, 0, Result, HexTYPE.Length + HexGROUP.Length, HexINSTANCE.Length);

      return Result;
    }

    /// <summary>
    /// Update a simple 'byte' input stream
    /// </summary>
    /// <param name="Input">
    /// 'byte' input stream to update
    /// </param>
    /// <param name="Replacement">
    /// 'byte' input stream that will be written into the 'Input' stream
    /// </param>
    /// <param name="Offset">
    /// Array index to start replacement
    /// </param>
    /// <returns>
    /// 'byte' input stream containing the modified data
    /// </returns>
    public static byte[] Update_TGI(byte[] Input, byte[] Replacement, int Offset)
    {
      // Writes in place: Input itself is changed and returned. Offset plus Replacement.Length must
      // not exceed Input.Length, or the write throws.
      int i = 0;

      // Update the data
      for (i = 0; i < Replacement.Length; i++)
      {
        Input[i + Offset] = Replacement[i];
      }

      // Return the result
      return Input;
    }

    /// <summary>
    /// Update a simple 'byte' input stream
    /// </summary>
    /// <param name="Input">
    /// 'byte' input stream to update
    /// </param>
    /// <param name="Replacement">
    /// 'byte' input stream that will be written into the 'Input' stream
    /// </param>
    /// <param name="Offset">
    /// Array index to start replacement
    /// </param>
    /// <returns>
    /// 'byte' input stream containing the modified data
    /// </returns>
    public static byte[] Update_Multi_TGI(byte[] Input, byte[] Replacement, List<int> Offset)
    {
      // Writes Replacement at each offset in list order, in place; where offsets overlap, the
      // later write wins. A null Offset list, which IndexOf_Mult_TGI_Key returns when nothing
      // matched, throws.
      int i = 0;
      int n = 0;

      // Update the data in multiple places
      for (i = 0; i < Offset.Count; i++)
      {
        for (n = 0; n < Replacement.Length; n++)
        {
          Input[n + Offset[i]] = Replacement[n];
        }
      }

      // Return the result
      return Input;
    }
    #endregion
    #region CATALOG TYPE CODE FIXER
    /// <summary>
    /// Update a simple 'byte' input stream
    /// </summary>
    /// <param name="InputStream">
    /// 'byte' input stream to update
    /// </param>
    /// <param name="ReplacementByte">
    /// 'byte' value that will be written into the 'InputStream' stream
    /// </param>
    /// <param name="Offset">
    /// Array index to start replacement
    /// </param>
    /// <returns>
    /// 'byte' input stream containing the modified data
    /// </returns>
    internal static byte[] Fix_Catalog_Type_Code(byte[] InputStream, byte ReplacementByte, List<int> Offset)
    {
      // Replaces a single byte at each offset; the inner loop runs once per offset and writes at
      // Offset[i] exactly.
      int i = 0;
      int n = 0;

      // Update the data in multiple places
      for (i = 0; i < Offset.Count; i++)
      {
        for (n = 0; n < 1; n++)
        {
          InputStream[n + Offset[i]] = ReplacementByte;
        }
      }

      // Return the result
      return InputStream;
    }

    internal static List<int> IndexOf_Fix_Catalog_Type_Code(byte[] searchIn, byte[] searchFor)
    {
      // Matches a three-byte pattern at every start from 0 to searchIn.Length - 3, overlapping
      // matches included; only the first three bytes of searchFor are compared. It returns null,
      // not an empty list, when nothing matches. Example: searching 0A 0A 0A 0A for 0A 0A 0A gives
      // offsets 0 and 1.
      List<int> FinalIndex = new List<int>();
      int i = 0;

      try
      {
        for (i = 0; i < searchIn.Length - 2; i++)
        {
          Application.DoEvents();
          if ((searchIn[i] == searchFor[0]) && (searchIn[i + 1] == searchFor[1]) && (searchIn[i + 2] == searchFor[2]))
          {
            FinalIndex.Add(i);
          }
        }
        if (FinalIndex.Count > 0)
        {
          return FinalIndex;
        }
        else
        {
          return null;
        }
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message + "\n\n" + ex.StackTrace);
        return null;
      }
    }
    #endregion

    #region PUBLIC STRUCTURES AND ENUMS
    /// <summary>
    /// Display data filled by GetCatalogData. ResourceIndex and ResType are inputs the caller must
    /// set, and Group and Instance feed the thumbnail lookup. CatalogThumbnailIndex is -1, with a
    /// null stream, when no thumbnail was read.
    /// </summary>
    public struct CatalogData
    {
      public string CatalogName;
      public string CatalogDescription;
      public float CatalogPrice;
      public Stream CatalogThumbnail;
      public int CatalogThumbnailIndex;
      public uint CatalogThumbnailType;
      public string CatalogFunctionCategoryFlags;
      public string CatalogCategorySubFlags;
      public int ResourceIndex;
      public uint ResType;
      public uint Group;
      public ulong Instance;
      public ushort Compressed;
      public ushort Unknown2;
    }
    /// <summary>
    /// All three strings hold printable ASCII only, and all are "none" when the lookup threw.
    /// </summary>
    internal struct CatalogNameDescription_ReturnType
    {
      public string name;
      public string descr;
      public string resname;
    }
    /// <summary>
    /// PackageName must be "path\filename" as built from DataCache, or the resource-name lookup
    /// can't find the package.
    /// </summary>
    public struct CatalogObjectData
    {
      public string PackageName;
      public CatalogData ObjectData;
      public string ResName;
    }
    /// <summary>
    /// ThumbnailIndex is the position in the thumbnail package's entry list, or -1 when none was
    /// read; the requested type is echoed back in either case.
    /// </summary>
    internal struct CatalogThumbnail_ReturnType
    {
      public uint CatalogThumbnailType;
      public Stream ThumbnailStream;
      public int ThumbnailIndex;
    }
    /// <summary>
    /// Raw flag values. FunctionSortFlags 0 means the sub flags are build flags, or unknown when
    /// they are zero too.
    /// </summary>
    public struct SortFlags_ReturnType
    {
      public uint FunctionSortFlags;
      public ulong FunctionSubSortFlags;
    }
    /// <summary>
    /// All zero when the requested block index was out of range.
    /// </summary>
    public struct TGIBlock_ReturnType
    {
      public uint Type;
      public uint Group;
      public ulong Instance;
    }
    #endregion

  }
}
