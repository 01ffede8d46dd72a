/*
 * Turns a packed recipe stream into text labels with the decoded values appended. The constructor
 * builds two dictionaries of labels from the byte-width properties of CustomDataTypes, read by
 * reflection. Convert3ByteRecipeTo11ByteRecipe then reads the stream from its start and appends
 * "|value" to the label each read belongs to. Each two-byte color entry is split into hue,
 * saturation, brightness and pattern numbers. The dictionaries are fields, so each call adds to
 * the text left by earlier calls.
 */
using System;
using System.IO;
using System.Collections.Generic;

namespace S3PIWrapper.ResourceDataParser.Parser
{
    public class CustomParser
    {
        /// <summary>
        /// Holds the stream from the latest Convert call; each call rewinds it and reads from
        /// offset 0.
        /// </summary>
        private MemoryStream _recipeDataStream = null;

        private List<_BYTE_SIZE_TYPE> _recipeData = new List<_BYTE_SIZE_TYPE>();

        /// <summary>
        /// Keys 0 to 12 hold the change flag, then three groups of four labels for the three color
        /// entries that the reader fills.
        /// </summary>
        private Dictionary<int, string> _colorData = new Dictionary<int, string>();

        /// <summary>
        /// Key 0 is the flat change flag. Two blocks of labels start at keys 1 and 38, and the
        /// reader appends into keys up to 76.
        /// </summary>
        private Dictionary<int, string> _flatData = new Dictionary<int, string>();

        /// <summary>
        /// Set to _colorData.Count after the constructor, which is 13, so the color loop runs for i
        /// = 1, 5 and 9.
        /// </summary>
        private int COLOR_DATA_LENGTH;

        private Type customResourceType;

        public CustomParser()
        {
            _colorData.Add(0x00, "Recipe : Layer 00 : Color 00 : Change Flag");

            // GetProperties with no flags also returns public static properties, so all four
            // CustomDataTypes widths are seen; only widths 1 and 4, BYTE and DWORD, produce
            // labels.
            customResourceType = typeof(CustomDataTypes);
            foreach (var field in customResourceType.GetProperties())
            {
                // A static property ignores the target argument, so passing the Type object still
                // returns the width.
                int val = (int)field.GetValue(customResourceType);

                if (val == 0x01)
                {
                    // Keys 1 to 3 are written by both this branch and the DWORD loop, and
                    // whichever property is enumerated later supplies their text.
                    _colorData[0x01] = field.Name + " : HSB : C#1";
                    _colorData[0x02] = field.Name + " : HSB : C#2";
                    _colorData[0x03] = field.Name + " : HSB : C#3";
                }
                else if (val == 0x04)
                {
                    // i runs 1, 5 and 9, filling keys 1 to 12 with Level 1 to Level 3 labels.
                    for (int i = 0x1, j = 0x1; i < 0xC; i += 0x4, ++j)
                    {
                        _colorData[i + 0x00] = field.Name + " : Level " + j + " : C#1";
                        _colorData[i + 0x01] = field.Name + " : Level " + j + " : C#2";
                        _colorData[i + 0x02] = field.Name + " : Level " + j + " : C#3";
                        _colorData[i + 0x03] = field.Name + " : Level " + j + " : Pattern";
                    }
                }
            }

            COLOR_DATA_LENGTH = _colorData.Count;

            _flatData.Add(0x0000, "Flat : Change Flag");

            // i takes only the values 1 and 38, which gives two label blocks keyed as the reader
            // below reads them.
            for (int i = 0x1, j = 0x1; i <= 0x26; i += 0x25, ++j)
            {
                foreach (var field in customResourceType.GetProperties())
                {
                    int val = (int)field.GetValue(customResourceType);

                    if (val == 0x01)
                    {
                        _flatData[0x01 + i] = field.Name + " : HSB : C#1";
                        _flatData[0x02 + i] = field.Name + " : HSB : C#2";
                        _flatData[0x03 + i] = field.Name + " : HSB : C#3";
                    }
                    else if (val == 0x04)
                    {
                        // x runs from 0 to 24 in steps of 4, giving seven levels that cover keys i
                        // to i + 27.
                        for (int x = 0x0, k = 0x1; x < 0x1B; x += 0x4, ++k)
                        {
                            _flatData[x + i + 0x00] = field.Name + " : Level " + k + " : C#1";
                            _flatData[x + i + 0x01] = field.Name + " : Level " + k + " : C#2";
                            _flatData[x + i + 0x02] = field.Name + " : Level " + k + " : C#3";
                            _flatData[x + i + 0x03] = field.Name + " : Level " + k + " : Pattern";
                        }
                    }

                    if (val == 0x01)
                    {
                        // The second HSB trio sits at keys i + 28 to i + 30, which the reader
                        // fills from a single two-byte entry.
                        _flatData[0x1c + i] = field.Name + " : HSB : C#1";
                        _flatData[0x1d + i] = field.Name + " : HSB : C#2";
                        _flatData[0x1e + i] = field.Name + " : HSB : C#3";
                    }
                    else if (val == 0x04)
                    {
                        // x is 31 and 35, giving two levels that cover keys i + 31 to i + 38. For
                        // i = 1 that reaches keys 38 and 39, which the i = 38 block then relabels.
                        for (int x = 0x1f, k = 0x1; x < 0x26; x += 0x04, ++k)
                        {
                            _flatData[x + i + 0x00] = field.Name + " : Level " + k + " : C#1";
                            _flatData[x + i + 0x01] = field.Name + " : Level " + k + " : C#2";
                            _flatData[x + i + 0x02] = field.Name + " : Level " + k + " : C#3";
                            _flatData[x + i + 0x03] = field.Name + " : Level " + k + " : Pattern";
                        }
                    }
                }
            }
        }

        public List<_BYTE_SIZE_TYPE> Convert3ByteRecipeTo11ByteRecipe(MemoryStream CatalogRecipeData)
        {
            List<_BYTE_SIZE_TYPE> CatalogRecipeData_List = new List<_BYTE_SIZE_TYPE>();
            _recipeDataStream = CatalogRecipeData;

            BinaryReader reader = new BinaryReader(_recipeDataStream);
            // Reading always starts at offset 0, and the full read takes 54 bytes: 8 for the color
            // section and 46 for the flat section. A shorter stream makes a read throw
            // EndOfStreamException, which is not caught here, after some labels have already been
            // appended.
            reader.BaseStream.Seek(0, SeekOrigin.Begin);

            // [Change Flag]
            _colorData[0x00] += "|" + reader.ReadUInt16();

            #region Custom Recipe BGCs

            // i takes the values 1, 5 and 9, reading one two-byte entry for each and filling the
            // four labels at i to i + 3.
            for (int i = 0x01, j = 0; i < COLOR_DATA_LENGTH; i += 0x04, ++j)
            {
                byte LHSB = reader.ReadByte();
                byte LPattern = reader.ReadByte();

                // Example: LHSB 0xAB gives h = 21 from its top five bits and s = 3 from its low
                // three bits.
                byte h = (byte)((LHSB & 0xF8) >> 3);
                byte s = (byte)(LHSB & 0x07);

                // The top three bits of LPattern move to bits 4 to 6 and are joined with s, so
                // LPattern 0xC5 with s = 3 gives b = 0x63 (99), and its low five bits give p = 5.
                byte _NHSB = (byte)((LPattern & 0xE0) >> 1);
                byte b = (byte)((_NHSB & 0x70) | s);

                byte p = (byte)(LPattern & 0x1F);

                _colorData[i + 0x00] += "|" + h;
                _colorData[i + 0x01] += "|" + s;
                _colorData[i + 0x02] += "|" + b;
                _colorData[i + 0x03] += "|" + p;
            }

            #endregion

            #region Custom Recipe Flat Data

            //:[Flat : Change Flag] 
            _flatData[0x00] += "|" + reader.ReadUInt16();

            //:[The foal or baby's BGCs] {HSBP}
            for (int i = 0x01, j = 0; i <= 0x26; i += 0x25, ++j)
            {
                // k runs i, i + 4 and so on up to i + 24, reading seven two-byte entries that fill
                // keys i to i + 27.
                for (int k = i, l = 0x00; k < (0x1b + i); k += 0x04, ++l)
                {
                    byte LHSB = reader.ReadByte();
                    byte LPattern = reader.ReadByte();

                    byte h = (byte)((LHSB & 0xF8) >> 3);
                    byte s = (byte)(LHSB & 0x07);

                    byte _NHSB = (byte)((LPattern & 0xE0) >> 1);
                    byte b = (byte)((_NHSB & 0x70) | s);

                    byte p = (byte)(LPattern & 0x1F);


                    _flatData[k + 0x00] += "|" + h;
                    _flatData[k + 0x01] += "|" + s;
                    _flatData[k + 0x02] += "|" + b;
                    _flatData[k + 0x03] += "|" + p;
                }

                {
                    //:[The foal or baby's change flag]
                    _flatData[0x1b + i] += "|" + reader.ReadUInt16();

                    // s and t are the first keys of the lone HSB trio and of the levels after it;
                    // only h, s and b of the trio's entry are appended.
                    int s = (0x1c + i);
                    int t = (0x1f + i);

                    byte LHSB = reader.ReadByte();
                    byte LPattern = reader.ReadByte();

                    byte h = (byte)((LHSB & 0xF8) >> 3);
                    byte _s = (byte)(LHSB & 0x07);

                    byte _NHSB = (byte)((LPattern & 0xE0) >> 1);
                    byte b = (byte)((_NHSB & 0x70) | _s);

                    byte p = (byte)(LPattern & 0x1F);

                    _flatData[s + 0x00] += "|" + h;
                    _flatData[s + 0x01] += "|" + _s;
                    _flatData[s + 0x02] += "|" + b;

                    // Each level entry of this run is recorded under its own labels.
                    for (int k = t, l = 0x00; k < (0x26 + i); k += 0x04, ++l)
                    {
                        LHSB = reader.ReadByte();
                        LPattern = reader.ReadByte();
                        h = (byte)((LHSB & 0xF8) >> 3);
                        _s = (byte)(LHSB & 0x07);

                        _NHSB = (byte)((LPattern & 0xE0) >> 1);
                        b = (byte)((_NHSB & 0x70) | _s);

                        p = (byte)(LPattern & 0x1F);

                        _flatData[k + 0x00] += "|" + h;
                        _flatData[k + 0x01] += "|" + _s;
                        _flatData[k + 0x02] += "|" + b;
                        _flatData[k + 0x03] += "|" + p;
                    }
                }
            }

            #endregion

            return CatalogRecipeData_List;
        }

        public List<_BYTE_SIZE_TYPE> Convert11ByteRecipeTo3ByteRecipe(MemoryStream CatalogRecipeData)
        {
            try
            {
                List<_BYTE_SIZE_TYPE> CatalogRecipeData_List = new List<_BYTE_SIZE_TYPE>();
                _recipeDataStream = CatalogRecipeData;

                BinaryReader reader = new BinaryReader(_recipeDataStream);
                reader.BaseStream.Seek(0, SeekOrigin.Begin);

                return CatalogRecipeData_List;
            }
            catch(Exception ex)
            {
                Console.WriteLine(ex.Message);
            }
            return null;
        }

        /// <summary>
        /// Returns the _recipeData list itself rather than a copy.
        /// </summary>
        public List<_BYTE_SIZE_TYPE> ResourceData
        {
            get
            {
                return _recipeData;
            }
        }
    }
}
