/*
 * Two-letter codes that KeyData puts in front of the release number to build keys such as "EP3".
 */
namespace S3PIWrapper.SimsGameData.DataTypes.HelperTypes.KeyHelper
{
    public struct ExpansionKeys
    {
        public static string BaseGame = "BG";
        public static string ExpansionPack = "EP";
        public static string StuffPack = "SP";
        public static string StoreContent = "SC";
        public static string Unknown = "UN";
    }
}
