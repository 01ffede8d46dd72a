/*
 * Contract exposing European and North American release dates, a boolean flag for each region, and
 * plain and formatted string forms.
 */
using System;

namespace S3PIWrapper.SimsGameData.DataTypes.HelperTypes.ReleaseDateHelper
{
    public interface IExpansionReleaseDate
    {
        DateTime EuropeanRelease { get; }
        DateTime NorthAmericanRelease { get; }
        bool HaveEuropean { get; }
        bool HaveNorthAmerican { get; }
        string ToString();
        string ToString(string FormattingControlChars);
    }
}
