/*
 * Holds optional North American and European release dates, each with a flag saying whether it was
 * supplied. The getters return the stored date only when its flag is set. The ToString overloads
 * list the supplied dates as "NA:" and "EU:" lines, or return "Unspecified" when none was given.
 */
using System;
using System.Collections.Generic;
using System.Globalization;


namespace S3PIWrapper.SimsGameData.DataTypes.HelperTypes.ReleaseDateHelper
{
    public class ExpansionReleaseDate : IExpansionReleaseDate
    {
        private DateTime m_NorthAmericanRelease;
        private DateTime m_EuropeanRelease;
        private bool m_HaveNorthAmerican;
        private bool m_HaveEuropean;

        public ExpansionReleaseDate()
        {
            Initialize();
        }
        public ExpansionReleaseDate(DateTime NorthAmericanRelease)
        {
            Initialize();
            m_NorthAmericanRelease = NorthAmericanRelease;
            m_HaveNorthAmerican = true;
            m_HaveEuropean = false;
        }
        /// <summary>
        /// This is the only way to set a European date; the single-date constructor leaves it
        /// marked absent.
        /// </summary>
        public ExpansionReleaseDate(DateTime NorthAmericanRelease, DateTime EuropeanRelease)
        {
            Initialize();
            m_NorthAmericanRelease = NorthAmericanRelease;
            m_EuropeanRelease = EuropeanRelease;
            m_HaveNorthAmerican = true;
            m_HaveEuropean = true;
        }

        private void Initialize()
        {
            // These are placeholders only: while the flags are false, the getters return new
            // DateTime() (year 1), not this 1900 value.
            m_NorthAmericanRelease = new DateTime(1900, 1, 1);
            m_EuropeanRelease = new DateTime(1900, 1, 1);
            m_HaveNorthAmerican = false;
            m_HaveEuropean = false;
        }


        public DateTime NorthAmericanRelease { get { return m_HaveNorthAmerican ? m_NorthAmericanRelease : new DateTime(); } }
        /// <summary>
        /// Returns the default DateTime rather than the stored one when no European date was given,
        /// so check HaveEuropean first.
        /// </summary>
        public DateTime EuropeanRelease { get { return m_HaveEuropean ? m_EuropeanRelease : new DateTime(); } }
        public bool HaveNorthAmerican { get { return m_HaveNorthAmerican; } }
        public bool HaveEuropean { get { return m_HaveEuropean; } }

        /// <summary>
        /// Each entry begins with a newline followed by the prefix, so the output starts with a
        /// line break; with both dates and prefix "\t" it reads "\n\tNA: MM/dd/yyyy\n\tEU:
        /// MM/dd/yyyy".
        /// </summary>
        public string ToString(string FormattingControlChars)
        {
            List<string> results = new List<string>();
            // Dates are formatted with the invariant culture, so the "/" separator stays the same
            // whatever the current culture uses.
            if (HaveNorthAmerican)
                if (FormattingControlChars != "")
                    results.Add("\n" + FormattingControlChars + "NA: " + NorthAmericanRelease.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture));
                else
                    results.Add("\nNA: " + NorthAmericanRelease.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture));
            if (HaveEuropean)
                if (FormattingControlChars != "")
                    results.Add("\n" + FormattingControlChars + "EU: " + EuropeanRelease.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture));

                else
                    results.Add("\nEU: " + EuropeanRelease.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture));

            // An empty list means neither flag is set.
            if (results.Count > 0)
            {
                string result = "";
                // Joins the lines in order, North American before European.
                foreach (string line in results)
                    result += line;
                return result;
            }
            else
            { return "Unspecified"; }
        }
        /// <summary>
        /// Gives the same output as ToString(""), since the prefix here is fixed to an empty
        /// string, producing lines such as "\nNA: ..." and "\nEU: ...".
        /// </summary>
        public override string ToString()
        {
            string FormattingControlChars = "";
            List<string> results = new List<string>();
            if (HaveNorthAmerican)
                if (FormattingControlChars != "")
                    results.Add("\n" + FormattingControlChars + "NA: " + NorthAmericanRelease.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture));
                else
                    results.Add("\nNA: " + NorthAmericanRelease.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture));
            if (HaveEuropean)
                if (FormattingControlChars != "")
                    results.Add("\n" + FormattingControlChars + "EU: " + EuropeanRelease.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture));
                else
                    results.Add("\nEU: " + EuropeanRelease.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture));

            if (results.Count > 0)
            {
                string result = "";
                foreach (string line in results)
                    result += line;
                return result;
            }
            else
            { return "Unspecified"; }
        }
    }
}
