/*
 * Read-only contract describing a game's path, language as a 16-bit code and name, and whether it
 * is installed.
 */
using System;

namespace S3PIWrapper.SimsGameData.DataTypes.HelperTypes.RegisteryQuerierHelper
{
    public interface IRegisteryQuerier
    {
        string GamePath { get; }
        UInt16 GameLanguageCode { get; }
        string GameLanguageName { get; }
        bool GameIsInstalled { get; }
    }
}
