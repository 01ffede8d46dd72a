/*
 * Stores a product code as upper-case text and hands it out wrapped in braces. Both constructors
 * first set the code from a default Guid, and the string overload then overwrites it.
 */
using System;
using S3PIWrapper.SimsGameData.DataTypes.HelperTypes;

namespace S3PIWrapper.SimsGameData.DataTypes
{
    public class ProductGuidType : IProductGuidType
    {
        #region Private Data

        private string m_ProductCode;

        #endregion

        #region Constructors

        /// <summary>
        /// Generates base product guid
        /// </summary>
        public ProductGuidType()
        {
            Initialize();
        }

        public ProductGuidType(string ProductCode)
        {
            Initialize();
            // Any text is kept, not only valid Guid strings, and a null argument throws here on
            // ToUpper.
            m_ProductCode = ProductCode.ToUpper();
        }

        private void Initialize()
        {
            m_ProductCode = new Guid().ToString().ToUpper();
        }
        #endregion

        #region IProductGuidType Members

        public string ProductCode
        {
            // For a stored code of AB-12 this returns {AB-12}; the braces are added on every read,
            // not stored.
            get { return "{" + m_ProductCode + "}"; }
        }

        #endregion

        #region Overridden Methods
        public override string  ToString()
        {
            return ProductCode;
        }
        #endregion
    }
}
