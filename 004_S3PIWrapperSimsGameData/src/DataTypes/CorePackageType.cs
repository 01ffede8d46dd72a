/*
 * Holds one core package file's name, its rebuilt path and its full path, set only by a
 * constructor. It reports on each read whether that file exists on disk.
 */
using System.IO;

namespace S3PIWrapper.SimsGameData.DataTypes
{
    /// <summary>
    /// Specializes data for Sims 3 core package types
    /// </summary>
    public class CorePackageType : ICorePackageType
    {
        #region Private Data
        private string m_PackageName;
        private string m_PackagePath;
        private string m_PackageFullPath;
        #endregion

        #region Constructors
        public CorePackageType()
        {
            m_PackagePath = "";
            m_PackageFullPath = "";
            m_PackageName = "";
        }

        public CorePackageType(string FullPath)
        {
            m_PackageFullPath = FullPath;
            // FileInfo throws for a null, empty or malformed path, so a bad path fails here at
            // construction rather than later.
            FileInfo file = new FileInfo(m_PackageFullPath);
            m_PackageName = file.Name;
            // For C:\Game\Bin\Gameplay.package, DirectoryName is C:\Game\Bin and Name is
            // Gameplay.package, so the joined result is the full file path again, not the folder
            // alone.
            m_PackagePath = file.DirectoryName + "\\" + m_PackageName;
        } 
        #endregion

        #region ICorePackageType Members

        public string PackageName
        {
            get { return m_PackageName; }
            
        }

        public string PackagePath
        {
            get { return m_PackagePath; }
        }

        public string PackageFullPath
        {
            get { return m_PackageFullPath; }
        }

        public bool PackageExists
        {
            get 
            {
                // File.Exists returns false rather than throwing for an empty path, so an instance
                // made with the empty constructor always reports false.
                if (File.Exists(PackageFullPath))
                    return true;
                else return false;
            }
        }

        #endregion
    }
}
