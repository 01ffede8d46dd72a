/*
 * Builds a type, group and instance key whose type is always the XML tuning type, taking group and
 * instance from the caller, or 0 for both by default.
 */
namespace S3PIWrapper
{
    /// <summary>
    /// Provides the handle to an XML Tuning resource.
    /// </summary>
    public class XMLTuningTGI : DataTypes.IGenericTGI<uint, uint, ulong>
    {
        /// <summary>
        /// Both constructors pass this value as the type.
        /// </summary>
        private static uint xmltuning_type = 0x0333406C;

        public XMLTuningTGI()
            : base(xmltuning_type, 0, 0)
        {
        }

        public XMLTuningTGI(uint Group, ulong Instance)
            : base(xmltuning_type, Group, Instance)
        {
        }

        #region Public Members

        public override string ToString()
        {
            return base.ToString();
        }

        #endregion
    }
}
