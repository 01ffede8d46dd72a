/*
 * Builds a full path by joining a Windows special folder, resolved once in the constructor, with a
 * relative path, and exposes the result through Path.
 */
using System;

namespace S3PIWrapper.SimsGameData.DataTypes.HelperTypes.PathStringHelper
{
    /// <summary>
    /// Helper type to create a class dealing with System.Environment.SpecialFolder interaction
    /// </summary>
    public class PathHelper : IPathHelper
    {
        private string m_Path;
        private string m_SpecialFolder;
        private string m_pathInFolder;

        public PathHelper()
        {
            Initialize();
        }
        public PathHelper(System.Environment.SpecialFolder folder, string pathInFolder)
        {
            Initialize();
            m_SpecialFolder = System.Environment.GetFolderPath(folder);
            m_pathInFolder = pathInFolder;

            CreatePath();
        }

        private void Initialize()
        {
            m_SpecialFolder = "";
            m_pathInFolder = "";
            CreatePath();
        }
        /// <summary>
        /// An empty relative path yields an empty Path even when the folder is set; otherwise
        /// exactly one backslash joins the parts, so "C:\Docs" with "Game" or with "\Game" both
        /// give "C:\Docs\Game".
        /// </summary>
        private void CreatePath()
        {
            string _Path = "";
            if ( m_pathInFolder != "")
                if (m_pathInFolder[0] == '\\')
                    _Path = m_SpecialFolder + m_pathInFolder;
                else
                    _Path = m_SpecialFolder + "\\" + m_pathInFolder;
            m_Path = _Path;
        }

        #region IPathHelper Implementation
        public string Path { get { return m_Path; } }
        #endregion
    }
}
