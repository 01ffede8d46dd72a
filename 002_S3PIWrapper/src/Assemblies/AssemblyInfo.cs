using System;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using ICall;
using s3pi.Interfaces;

namespace S3PIWrapper.Assemblies
{
    public class AssemblyInfo : IAssemblyReflection
    {
        private System.Reflection.Assembly m_assy;
        private string m_Name = "";
        private string m_Version = "";
        private string m_Culture = "";
        private string m_PublicKeyToken = "";
        private double m_Size;

        public AssemblyInfo()
        {
        }

        public AssemblyInfo(byte[] rawAssembly)
        {
            m_assy = System.Reflection.Assembly.Load(rawAssembly);
            string assyName = m_assy.ToString();

            int NameEnd = assyName.IndexOf(',', 0);
            int VersionEnd = assyName.IndexOf(',', NameEnd + 1);
            int CultureEnd = assyName.IndexOf(',', VersionEnd + 1);

            m_Name = assyName.Substring(0, NameEnd);
            m_Version = (assyName.Substring(NameEnd + 2, ((VersionEnd - NameEnd) - 2)).Replace("Version=", ""));
            m_Culture = (assyName.Substring(VersionEnd + 2, ((CultureEnd - VersionEnd) - 2)).Replace("Culture=", ""));
            m_PublicKeyToken = (assyName.Substring((CultureEnd + 2)).Replace("PublicKeyToken=", ""));
            m_Size = rawAssembly.Length / 1024.0;
        }

        public double Size
        {
            get { return m_Size; }
        }

        public string Name
        {
            get { return m_Name; }
        }

        public string FileName
        {
            get { return m_Name + ".dll"; }
        }

        public string Version
        {
            get { return m_Version; }
        }

        public string Culture
        {
            get { return m_Culture; }
        }

        public string PublicKeyToken
        {
            get { return m_PublicKeyToken; }
        }

        public System.Reflection.Assembly Assembly
        {
            get { return m_assy; }
        }

        public string AssemblyFormat
        {
            get { return "{" + Name + ", " + Version + ", " + Culture + ", " + PublicKeyToken + ", " + Microsoft.VisualBasic.Strings.FormatNumber(Size, 2, Microsoft.VisualBasic.TriState.True, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.False) + " kb}"; ; }
        }

        public override string ToString()
        {
            return AssemblyFormat;
        }
    }
}
