/*
 * Contract exposing a single read-only string Path for implementers to supply.
 */
namespace S3PIWrapper.SimsGameData.DataTypes.HelperTypes.PathStringHelper
{
    public interface IPathHelper
    {
        string Path { get; }
    }
}
