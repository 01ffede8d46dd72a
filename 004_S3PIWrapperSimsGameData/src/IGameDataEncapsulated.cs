/*
 * Pairs one game's catalogue entry with that game's installation information.
 */
namespace S3PIWrapper.SimsGameData
{
    public interface IGameDataEncapsulated
    {
        S3PIWrapper.SimsGameData.DataTypes.GameDataType GameData { get; }
        S3PIWrapper.SimsGameData.DataTypes.GameDataInfoType GameInfo { get; }
    }
}
