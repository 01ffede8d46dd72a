/*
 * Exposes the documents folder path from a game's installation information.
 */
using System;

namespace S3PIWrapper.SimsGameData
{
    public interface IGameDataInfoType
    {
        String GameDocumentsPath {get; }
    }
}
