/*
 * Fixes the type of a generic type-group-instance key to one constant shared by all instances, so
 * callers supply only group and instance; the default constructor sets both to zero.
 */
using System;

namespace S3PIWrapper.Assemblies
{
    public class AssemblyTGI : S3PIWrapper.DataTypes.IGenericTGI<UInt32, UInt32, UInt64>
    {
        static UInt32 assembly_type = 0x073FAA07;

        public AssemblyTGI()
            : base(assembly_type, 0, 0)
        { }

        public AssemblyTGI(UInt32 Group, UInt64 Instance)
            : base(assembly_type, Group, Instance)
        { }

        public override string ToString()
        {
            return base.ToString();
        }
    }
}
