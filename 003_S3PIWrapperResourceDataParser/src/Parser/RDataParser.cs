/*
 * Renders a fixed-grid text into bytes, either overwriting a stream from its start or appending to
 * a byte array. The input is read as rows of 44 characters, each split into 22 two-character
 * cells. Each step looks at the character at the current cell and emits one of several outputs: a
 * symbol with spaces around it, a space, a line break with indentation, an underscore, or two to
 * four copied characters. Both overloads apply the same token rules and the same budget of 110,
 * which only some tokens reduce, to decide when to stop. Strings.Mid from the Visual Basic runtime
 * does the 1-based character reads.
 */
using System;
using System.IO;

using Microsoft.VisualBasic;

namespace S3PIWrapper.ResourceDataParser.Parser
{
    public class RDataParser
    {
        /// <summary>
        /// Each step reads the character at 1-based position HEIGHT_COUNTER × 44 + COUNTER × 2 + 1
        /// and writes the bytes for its token. Running past the end of InputData makes Strings.Mid
        /// return an empty string, and indexing that string throws; the catch logs the message and
        /// returns, keeping what was already written.
        /// </summary>
        public static void RDataOutput(string InputData, MemoryStream RDataStream)
        {
            try
            {
                // The budget starts at 110. A space takes 1, a tab 2, "000" 3, a three-character
                // token ended by '/' 3 and a four-character token 4. The operator symbols and the
                // X00 and XY0 forms take nothing.
                int INPUT_DATA_LENGTH = 110;
                // Cell index within the current row, from 0 to 21; each cell is two characters
                // wide.
                int COUNTER = 0;
                // Row index; each row is 44 characters of InputData.
                int HEIGHT_COUNTER = 0;
                int BASEADDR = 0x00;
                char OperandOne;
                char OperandTwo;
                char OperandThree;
                char OperandFour;

                // Writing starts at offset 0 and overwrites in place. The stream is not truncated,
                // so bytes from longer earlier content remain after the output.
                RDataStream.Seek(0, SeekOrigin.Begin);

                // The loop stops once the budget reaches zero or below, or when a read past the
                // end of InputData throws.
                while (INPUT_DATA_LENGTH > 0)
                {
                    // Example: row 1, cell 3 reads position 44 + 6 + 1 = 51.
                    OperandOne = Strings.Mid(InputData, (((HEIGHT_COUNTER * 44) + (COUNTER * 2)) + 1), 1).ToCharArray()[0];

                    switch (OperandOne)
                    {
                        case ' ':
                            RDataStream.WriteByte(0x20);
                            INPUT_DATA_LENGTH -= 1;
                            ++COUNTER;
                            break;
                        // A tab becomes CR, LF and four spaces, six bytes in all, while the budget
                        // drops by 2.
                        case '\t':
                            RDataStream.WriteByte(0x0D);
                            RDataStream.WriteByte(0x0A);
                            RDataStream.WriteByte(0x20);
                            RDataStream.WriteByte(0x20);
                            RDataStream.WriteByte(0x20);
                            RDataStream.WriteByte(0x20);
                            INPUT_DATA_LENGTH -= 2;
                            ++COUNTER;
                            break;
                        // Each of = + - ^ | . is written with a space on both sides and leaves the
                        // budget unchanged.
                        case '=':
                            RDataStream.WriteByte(0x20);
                            RDataStream.WriteByte(0x3D);
                            RDataStream.WriteByte(0x20);
                            INPUT_DATA_LENGTH -= 0;
                            ++COUNTER;
                            break;
                        case '+':
                            RDataStream.WriteByte(0x20);
                            RDataStream.WriteByte(0x2B);
                            RDataStream.WriteByte(0x20);
                            INPUT_DATA_LENGTH -= 0;
                            ++COUNTER;
                            break;
                        case '-':
                            RDataStream.WriteByte(0x20);
                            RDataStream.WriteByte(0x2D);
                            RDataStream.WriteByte(0x20);
                            INPUT_DATA_LENGTH -= 0;
                            ++COUNTER;
                            break;
                        case '^':
                            RDataStream.WriteByte(0x20);
                            RDataStream.WriteByte(0x5E);
                            RDataStream.WriteByte(0x20);
                            INPUT_DATA_LENGTH -= 0;
                            ++COUNTER;
                            break;
                        case '|':
                            RDataStream.WriteByte(0x20);
                            RDataStream.WriteByte(0x7C);
                            RDataStream.WriteByte(0x20);
                            INPUT_DATA_LENGTH -= 0;
                            ++COUNTER;
                            break;
                        case '.':
                            RDataStream.WriteByte(0x20);
                            RDataStream.WriteByte(0x2E);
                            RDataStream.WriteByte(0x20);
                            INPUT_DATA_LENGTH -= 0;
                            ++COUNTER;
                            break;
                        // Any other character starts a token, and the next two characters are read
                        // from the positions that follow, which run into the next cell.
                        default:
                            OperandTwo = Strings.Mid(InputData, (((HEIGHT_COUNTER * 44) + (COUNTER * 2)) + 2), 1).ToCharArray()[0];
                            OperandThree = Strings.Mid(InputData, (((HEIGHT_COUNTER * 44) + (COUNTER * 2)) + 3), 1).ToCharArray()[0];
                            // "000" is written as a single underscore byte.
                            if (OperandOne == '0' && OperandTwo == '0' && OperandThree == '0')
                            {
                                RDataStream.WriteByte(0x5F);
                                INPUT_DATA_LENGTH -= 3;
                            }
                            else if (OperandOne > '0' & OperandTwo == '0' & OperandThree == '0')
                            {
                                INPUT_DATA_LENGTH -= 0;
                            }
                            else if (OperandOne > '0' & OperandTwo > '0' & OperandThree == '0')
                            {
                                RDataStream.WriteByte(0x20);
                                RDataStream.WriteByte((byte)OperandOne);
                                RDataStream.WriteByte((byte)OperandTwo);
                                INPUT_DATA_LENGTH -= 0;

                            }
                            else
                            {
                                // Any other three characters let the fourth decide between a
                                // three-character and a four-character token.
                                OperandFour = Strings.Mid(InputData, (((HEIGHT_COUNTER * 44) + (COUNTER * 2)) + 4), 1).ToCharArray()[0];

                                // A '/' ends the token: X, Y and Z are written without the slash
                                // and COUNTER moves 2 cells, so the next read is the character
                                // after the slash.
                                if (OperandFour == '/')
                                {
                                    RDataStream.WriteByte((byte)OperandOne);
                                    RDataStream.WriteByte((byte)OperandTwo);
                                    RDataStream.WriteByte((byte)OperandThree);
                                    INPUT_DATA_LENGTH -= 3;
                                }
                                else
                                {
                                    // Example: "ABCD" at cell 0 writes the four bytes, takes the
                                    // budget from 110 to 106 and moves COUNTER to 3, so the next
                                    // read is at position 7.
                                    RDataStream.WriteByte((byte)OperandOne);
                                    RDataStream.WriteByte((byte)OperandTwo);
                                    RDataStream.WriteByte((byte)OperandThree);
                                    RDataStream.WriteByte((byte)OperandFour);
                                    INPUT_DATA_LENGTH -= 4;

                                    ++COUNTER;
                                }

                                OperandFour = '\0';
                                ++COUNTER;
                            }

                            OperandTwo = '\0';
                            OperandThree = '\0';
                            ++COUNTER;
                            break;
                    }

                    // The row changes only when COUNTER equals 22 exactly; COUNTER is then reset
                    // to 0 and HEIGHT_COUNTER moves to the next 44 characters.
                    if (COUNTER == 0x16)
                    {
                        COUNTER -= 0x16;
                        ++HEIGHT_COUNTER;
                        ++BASEADDR;
                    }
                }
            }
            catch (Exception ex)
            {
                // Only the message is printed, and the method returns normally.
                Console.WriteLine(ex.Message);
            }
        }

        /// <summary>
        /// Same grid walk and token rules as the stream overload, growing the caller's array by
        /// each token's bytes.
        /// </summary>
        public static void RDataOutput(string InputData, ref byte[] RDataArray)
        {
            try
            {
                int INPUT_DATA_LENGTH = 110;
                int COUNTER = 0;
                int HEIGHT_COUNTER = 0;
                int BASEADDR = 0x00;
                char OperandOne;
                char OperandTwo;
                char OperandThree;
                char OperandFour;

                // Nothing is reset here, so output is appended after whatever RDataArray already
                // holds.
                while (INPUT_DATA_LENGTH > 0)
                {
                    OperandOne = Strings.Mid(InputData, (((HEIGHT_COUNTER * 44) + (COUNTER * 2)) + 1), 1).ToCharArray()[0];

                    switch (OperandOne)
                    {
                        case ' ':
                            // Array.Resize creates a new array, which reaches the caller through
                            // the ref parameter; each token is written after the earlier ones.
                            Array.Resize(ref RDataArray, RDataArray.Length + 1);
                            // The MemoryStream wraps the resized array at a fixed size, so its
                            // writes land directly in that array.
                            MemoryStream a = new MemoryStream(RDataArray);
                            a.Position = RDataArray.Length - 1;
                            a.WriteByte(0x20);
                            INPUT_DATA_LENGTH -= 1;
                            ++COUNTER;
                            break;
                        case '\t':
                            // The array grows by six bytes for CR, LF and four spaces.
                            Array.Resize(ref RDataArray, RDataArray.Length + 6);
                            MemoryStream b = new MemoryStream(RDataArray);
                            b.Position = RDataArray.Length - 6;
                            b.WriteByte(0x0D);
                            b.WriteByte(0x0A);
                            b.WriteByte(0x20);
                            b.WriteByte(0x20);
                            b.WriteByte(0x20);
                            b.WriteByte(0x20);
                            INPUT_DATA_LENGTH -= 2;
                            ++COUNTER;
                            break;
                        case '=':
                            // Each operator symbol grows the array by three bytes: a space, the
                            // symbol and another space.
                            Array.Resize(ref RDataArray, RDataArray.Length + 3);
                            MemoryStream c = new MemoryStream(RDataArray);
                            c.Position = RDataArray.Length - 3;
                            c.WriteByte(0x20);
                            c.WriteByte(0x3D);
                            c.WriteByte(0x20);
                            INPUT_DATA_LENGTH -= 0;
                            ++COUNTER;
                            break;
                        case '+':
                            Array.Resize(ref RDataArray, RDataArray.Length + 3);
                            MemoryStream d = new MemoryStream(RDataArray);
                            d.Position = RDataArray.Length - 3;
                            d.WriteByte(0x20);
                            d.WriteByte(0x2B);
                            d.WriteByte(0x20);
                            INPUT_DATA_LENGTH -= 0;
                            ++COUNTER;
                            break;
                        case '-':
                            Array.Resize(ref RDataArray, RDataArray.Length + 3);
                            MemoryStream e = new MemoryStream(RDataArray);
                            e.Position = RDataArray.Length - 3;
                            e.WriteByte(0x20);
                            e.WriteByte(0x2D);
                            e.WriteByte(0x20);
                            INPUT_DATA_LENGTH -= 0;
                            ++COUNTER;
                            break;
                        case '^':
                            Array.Resize(ref RDataArray, RDataArray.Length + 3);
                            MemoryStream f = new MemoryStream(RDataArray);
                            f.Position = RDataArray.Length - 3;
                            f.WriteByte(0x20);
                            f.WriteByte(0x5E);
                            f.WriteByte(0x20);
                            INPUT_DATA_LENGTH -= 0;
                            ++COUNTER;
                            break;
                        case '|':
                            Array.Resize(ref RDataArray, RDataArray.Length + 3);
                            MemoryStream g = new MemoryStream(RDataArray);
                            g.Position = RDataArray.Length - 3;
                            g.WriteByte(0x20);
                            g.WriteByte(0x7C);
                            g.WriteByte(0x20);
                            INPUT_DATA_LENGTH -= 0;
                            ++COUNTER;
                            break;
                        case '.':
                            Array.Resize(ref RDataArray, RDataArray.Length + 3);
                            MemoryStream h = new MemoryStream(RDataArray);
                            h.Position = RDataArray.Length - 3;
                            h.WriteByte(0x20);
                            h.WriteByte(0x2E);
                            h.WriteByte(0x20);
                            INPUT_DATA_LENGTH -= 0;
                            ++COUNTER;
                            break;
                        default:
                            OperandTwo = Strings.Mid(InputData, (((HEIGHT_COUNTER * 44) + (COUNTER * 2)) + 2), 1).ToCharArray()[0];
                            OperandThree = Strings.Mid(InputData, (((HEIGHT_COUNTER * 44) + (COUNTER * 2)) + 3), 1).ToCharArray()[0];
                            // The array grows by one byte for the underscore.
                            if (OperandOne == '0' && OperandTwo == '0' && OperandThree == '0')
                            {
                                Array.Resize(ref RDataArray, RDataArray.Length + 1);
                                MemoryStream i = new MemoryStream(RDataArray);
                                i.Position = RDataArray.Length - 1;
                                i.WriteByte(0x5F);
                                INPUT_DATA_LENGTH -= 3;
                            }
                            else if (OperandOne > '0' & OperandTwo == '0' & OperandThree == '0')
                            {
                                // No bytes are added for this form.
                                INPUT_DATA_LENGTH -= 0;
                            }
                            else if (OperandOne > '0' & OperandTwo > '0' & OperandThree == '0')
                            {
                                Array.Resize(ref RDataArray, RDataArray.Length + 3);
                                MemoryStream j = new MemoryStream(RDataArray);
                                j.Position = RDataArray.Length - 3;
                                j.WriteByte(0x20);
                                j.WriteByte((byte)OperandOne);
                                j.WriteByte((byte)OperandTwo);
                                INPUT_DATA_LENGTH -= 0;
                            }
                            else
                            {
                                OperandFour = Strings.Mid(InputData, (((HEIGHT_COUNTER * 44) + (COUNTER * 2)) + 4), 1).ToCharArray()[0];
                                // Four bytes are reserved before it is known whether the fourth
                                // character is a '/'.
                                Array.Resize(ref RDataArray, RDataArray.Length + 4);
                                MemoryStream k = new MemoryStream(RDataArray);
                                k.Position = RDataArray.Length - 4;

                                if (OperandFour == '/')
                                {
                                    k.WriteByte((byte)OperandOne);
                                    k.WriteByte((byte)OperandTwo);
                                    k.WriteByte((byte)OperandThree);
                                    // With '/', only three of the four reserved bytes are filled.
                                    // This resize drops the empty last byte, so the token adds
                                    // three bytes.
                                    Array.Resize(ref RDataArray, RDataArray.Length - 1);
                                    INPUT_DATA_LENGTH -= 3;
                                }
                                else
                                {
                                    k.WriteByte((byte)OperandOne);
                                    k.WriteByte((byte)OperandTwo);
                                    k.WriteByte((byte)OperandThree);
                                    k.WriteByte((byte)OperandFour);

                                    INPUT_DATA_LENGTH -= 4;

                                    ++COUNTER;
                                }

                                OperandFour = '\0';
                                ++COUNTER;
                            }

                            OperandTwo = '\0';
                            OperandThree = '\0';
                            ++COUNTER;
                            break;
                    }

                    // The row changes on exactly 22 cells, as in the stream overload.
                    if (COUNTER == 0x16)
                    {
                        COUNTER -= 0x16;
                        ++HEIGHT_COUNTER;
                        ++BASEADDR;
                    }
                }
            }
            catch (Exception ex)
            {
                // Exceptions, including a null RDataArray or a read past the end of the input, are
                // logged. The caller's array is then whatever the last Array.Resize produced,
                // holding the tokens written so far.
                Console.WriteLine(ex.Message);
            }
        }
    }
}
