/*
 * Wraps a model resource stream and exposes the scenegraph data held by the base class.
 * GetResourceData walks that data's internal chunk and external resource lists and formats each
 * entry's offsets and type, group and instance as hex text. Instance edits are passed straight to
 * the base class's chunk update. A second class, _LANG_ID_TYPE, holds a name and description GUID
 * pair and a language. From these it derives a 64-bit instance whose top byte is the language
 * value, plus an STBL_ resource name.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

namespace S3PIWrapper.ResourceDataParser.Parser
{
    public class MODLParser : UnknownScenegraphFileFormat
    {
        //=================
        //PUBLIC PROPERTY
        //=================

        public MemoryStream DataStream
        {
            get { return base.DataStream; }
        }

        //----------------------------
        //INITALISE clss, load stream
        //----------------------------
        public MODLParser(MemoryStream s)
            : base(s)
        {
            // The base constructor has already run with s, so this null check only decides what
            // happens here. Any exception, whether from a null stream or from GetResourceData, is
            // shown in a message box under the same caption and swallowed, so construction still
            // completes.
            try
            {
                if (s == null)
                {
                    throw new Exception("The DataStream, cannot be null.");
                }
                GetResourceData();
            }
            catch (Exception E)
            {
                MessageBox.Show(E.Message + "\n\n" + E.StackTrace,"Null Stream",MessageBoxButtons.OK,MessageBoxIcon.Hand);
            }
        }

        



        //=================
        //PUBLIC FUNCTIONS
        //=================


        public SceneGraphData SceneGraph
        {
            get { return base.SceneGraph; }
        }

        //--------------------------------------------
        //Internal replace.
        //--------------------------------------------
        public void UpdateInternalChunkInstanceAtOffset(uint offset, ulong instance, uint type, uint group)
        {
            _UpdateInternalChunkInstanceAtOffset(offset, instance, type, group);
        }

        //======================
        //GET RESOURCE DATA
        //======================
        public void GetResourceData() //MODL
        {


            int i = 0;


            // The null test sits in the loop condition, so a missing list gives zero iterations
            // instead of an exception. X8 pads each 32-bit field to eight hex digits and X16 pads
            // the 64-bit instance to sixteen; an offset of 0x1C prints as 0x0000001C.
            for (i = 0; _SceneGraph.InternalChunks != null && i < _SceneGraph.InternalChunks.Count; i++)
            {
                String ChunkText = "";
                ChunkText = ChunkText + "Internal Chunk: " + "Offset: 0x" + (_SceneGraph.InternalChunks[i].ChunkOffset).ToString("X8") + "\n";
                ChunkText = ChunkText + "StreamOffset: 0x" + _SceneGraph.InternalChunks[i].Offset.ToString("X8") + "\n";
                ChunkText = ChunkText + " Size: 0x" + _SceneGraph.InternalChunks[i].ChunkSize.ToString("X8") + "\n";
                ChunkText = ChunkText + " Type: 0x" + _SceneGraph.InternalChunks[i].TID.ToString("X8") + "\n";
                ChunkText = ChunkText + " Group: 0x" + _SceneGraph.InternalChunks[i].GID.ToString("X8") + "\n";
                ChunkText = ChunkText + " Instance: 0x" + _SceneGraph.InternalChunks[i].I64.ToString("X16");

            }


            // External resources get the same formatting but carry no chunk offset or size.
            for (i = 0; _SceneGraph.ExternalResources != null && i < _SceneGraph.ExternalResources.Count; i++)
            {
                String ResourceText = "";
                ResourceText = ResourceText + "External Resource: " + "StreamOffset: 0x" + _SceneGraph.ExternalResources[i].Offset.ToString("X8") + "\n";
                ResourceText = ResourceText + "Type: 0x" + _SceneGraph.ExternalResources[i].TID.ToString("X8") + "\n";
                ResourceText = ResourceText + " Group: 0x" + _SceneGraph.ExternalResources[i].GID.ToString("X8") + "\n";
                ResourceText = ResourceText + " Intance: 0x" + _SceneGraph.ExternalResources[i].I64.ToString("X16");
            }
        }
    }




    public class _LANG_ID_TYPE
    {
        public ulong NameGUID;
        public string Name;
        public ulong DescGUID;
        public string Description;
        public STBL_LANG_ID LANG_ID;
        public MemoryStream DataStream;


        public ulong LANG_ID_INSTANCE
        {
            get
            {

                ulong _xEXPANSIONINDEX;
                // Joins both GUIDs as sixteen-digit hex, NameGUID first, into one 32-digit string
                // for the shared conversion helper.
                string _xINSTANCE_HEXSTRING = (String)NameGUID.ToString("X16") + DescGUID.ToString("X16");
                _xEXPANSIONINDEX = Public_Shared_Data.PublicFunctions.Convert_String_To_Instance(_xINSTANCE_HEXSTRING);
                // Drops the last two hex digits, the low byte, leaving fourteen digits;
                // 0x0123456789ABCDEF becomes 0123456789ABCD.
                string _xSLICEOFF = ((String)_xEXPANSIONINDEX.ToString("X16")).Remove((_xEXPANSIONINDEX.ToString("X16").Length - "00".Length), "00".Length);

                byte? _xSELECTEDLANGBYTE = null;
                // Keeps, as a byte, the value of the member whose name equals LANG_ID's name. If
                // no member matches, as for a value outside the enum, the nullable stays empty and
                // .Value below throws InvalidOperationException.
                foreach (byte _XVARIABLE in Enum.GetValues(typeof(STBL_LANG_ID)))
                {
                    if (Enum.GetName(typeof(STBL_LANG_ID), _XVARIABLE) == this.LANG_ID.ToString())
                        _xSELECTEDLANGBYTE = _XVARIABLE;
                }

                string _xLANGBYTETOHEXSTRING = (_xSELECTEDLANGBYTE.Value.ToString("X2")).PadLeft(2, '0');
                // The language byte becomes the top two digits. With a byte of 0x05 and the slice
                // above, the result is 0x050123456789ABCD.
                string _OUT = (_xLANGBYTETOHEXSTRING + _xSLICEOFF);

                return Convert.ToUInt64("0x" + _OUT, 16);

            }
        }

        public string LANG_ID_RESNAME
        {
            get
            {
                string _xLANGUAGESTRING_SMALL = null;
                // Same name lookup as in LANG_ID_INSTANCE; with no match the name stays null and
                // the character indexing below throws.
                foreach (byte _XVARIABLE in Enum.GetValues(typeof(STBL_LANG_ID)))
                {
                    if (Enum.GetName(typeof(STBL_LANG_ID), _XVARIABLE) == this.LANG_ID.ToString())
                        _xLANGUAGESTRING_SMALL = Enum.GetName(typeof(STBL_LANG_ID), _XVARIABLE);
                }

                char _xFIRSTCHARACTER = _xLANGUAGESTRING_SMALL.ToCharArray()[0];
                string _xLANGUAGESTRING = _xFIRSTCHARACTER.ToString().ToUpper() + _xLANGUAGESTRING_SMALL.ToCharArray()[1].ToString().ToUpper() + _xLANGUAGESTRING_SMALL.ToCharArray()[2].ToString().ToUpper();
                // The returned name uses the whole member name in upper case, so English gives
                // STBL_ENGLISH.
                _xLANGUAGESTRING = _xLANGUAGESTRING_SMALL.ToString().ToUpper();

                return "STBL_" + _xLANGUAGESTRING;
            }
        }


        /// <summary>
        /// Defaults are the English language, an empty stream, zero GUIDs and empty strings.
        /// </summary>
        public _LANG_ID_TYPE()
        {
            LANG_ID = STBL_LANG_ID.English;

            DataStream = new System.IO.MemoryStream();
            NameGUID = 0x00;
            DescGUID = 0x00;
            Name = "";
            Description = "";
        }

    }

}
