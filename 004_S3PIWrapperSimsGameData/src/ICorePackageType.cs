/*
 * Describes one package file by name, folder, full path and existence.
 */
using System;

namespace S3PIWrapper.SimsGameData
{
    public interface ICorePackageType
    {
        String PackageName { get; }
        String PackagePath { get; }
        String PackageFullPath { get; }

        Boolean PackageExists { get; }
    }
}
