/*
 * Base for parsers of formats that begin with a scenegraph header. The constructor parses that
 * header with a SceneGraphData on the same stream. It then sets its own StreamPosition to where
 * the header ended, so later reads start after it.
 */
using System;
using System.Text;

using System.IO;
using System.Windows.Forms;

namespace S3PIWrapper.ResourceDataParser.Parser
{
    public class UnknownScenegraphFileFormat : ResourceDataParser
    {
        protected string DEBUG_PARSER_NAME = "DEBUG: Unknown File Format Parser(): ";
        internal SceneGraphData _SceneGraph;

        /// <summary>
        /// A null stream shows an error box and leaves _SceneGraph null.
        /// </summary>
        public UnknownScenegraphFileFormat(MemoryStream s)
        {
            try
            {
                if (s == null)
                {
                    throw new Exception("The DataStream, cannot be null.");
                }
                __DataStream = s;
                GetSceneGraphData();
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message + "\n\n" + e.StackTrace, "Null Stream", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        protected MemoryStream DataStream
        {
            get
            {
                return __DataStream;
            }
        }

        protected SceneGraphData SceneGraph
        {
            get
            {
                return _SceneGraph;
            }
        }

        /// <summary>
        /// Rewrites a whole 16-byte internal chunk record (instance, then type, then group),
        /// matching the layout SceneGraphData reads, so offset should be an ITG_Chunk_Data.Offset.
        /// Unlike the other methods, this one does not catch exceptions.
        /// </summary>
        public void _UpdateInternalChunkInstanceAtOffset(uint offset, ulong instance, uint type, uint group)
        {
            BinaryWriter writer = new BinaryWriter(_DataStream);
            writer.BaseStream.Seek(offset, SeekOrigin.Begin);
            writer.Write(BitConverter.GetBytes(instance));
            writer.Write(BitConverter.GetBytes(type));
            writer.Write(BitConverter.GetBytes(group));
            writer.Flush();

            return;
        }

        private void GetSceneGraphData()
        {
            try
            {
                _SceneGraph = new SceneGraphData(__DataStream);
                // Both parsers share one MemoryStream but keep separate positions, and ReadByte
                // always seeks. Copying the position is therefore what moves this parser past the
                // header.
                StreamPosition = _SceneGraph.CurrentStreamPosition;
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message + "\n\n" + e.StackTrace);
            }
        }
    }
}
