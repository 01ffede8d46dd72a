/*
 * Gives public access to a scene-graph resource held by UnknownScenegraphFileFormat. The stream
 * and the parsed SceneGraph come straight from the base class, and
 * UpdateInternalChunkInstanceAtOffset passes its arguments unchanged to the base method
 * _UpdateInternalChunkInstanceAtOffset. At the end of construction, GetResourceData walks the
 * internal chunk list and the external resource list of _SceneGraph. It tolerates either list
 * being null.
 */
using System;

using System.IO;
using System.Windows.Forms;

namespace S3PIWrapper.ResourceDataParser.Parser
{
    /// <summary>
    /// Public face of the scene-graph parser that exposes the stream, the parsed data and the
    /// in-place ID rewrite.
    /// </summary>
    public class MLODParser : UnknownScenegraphFileFormat
    {
        public MemoryStream DataStream
        {
            get
            {
                return base.DataStream;
            }
        }

        /// <summary>
        /// The base constructor has already parsed the stream before this body runs.
        /// </summary>
        public MLODParser(MemoryStream s)
            : base(s)
        {
            try
            {
                // This check runs only after base(s) has already received the stream. The throw is
                // caught just below, so a null stream shows a dialog and still leaves a
                // constructed object.
                if (s == null)
                {
                    throw new Exception("The DataStream, cannot be null.");
                }
                GetResourceData();
            }
            catch (Exception e)
            {
                // Every exception caught here gets the caption "Null Stream", including one thrown
                // from GetResourceData.
                MessageBox.Show(e.Message + "\n\n" + e.StackTrace, "Null Stream", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        public SceneGraphData SceneGraph
        {
            get
            { 
                return base.SceneGraph; 
            }
        }

        /// <summary>
        /// Arguments pass through in the same order: offset, instance, type, group.
        /// </summary>
        public void UpdateInternalChunkInstanceAtOffset(uint offset, ulong instance, uint type, uint group)
        {
            _UpdateInternalChunkInstanceAtOffset(offset, instance, type, group);
        }

        /// <summary>
        /// Only builds text and counts; nothing is printed or stored.
        /// </summary>
        public void GetResourceData()
        {

            // Both loops share this index, and each loop starts it again at 0.
            int DEBUG_INT_INDEX = 0;

            //debug
            for (DEBUG_INT_INDEX = 0; _SceneGraph.InternalChunks != null && DEBUG_INT_INDEX < _SceneGraph.InternalChunks.Count; DEBUG_INT_INDEX++)
            {
                string Console_Extra = "";
                // X8 pads a value to eight hex digits, so an offset of 0x1A becomes 0000001A. The
                // 64-bit instance uses X16 instead.
                Console_Extra = Console_Extra + "Internal Chunk: Offset: 0x" + _SceneGraph.InternalChunks[DEBUG_INT_INDEX].ChunkOffset.ToString("X8") + "\n";
                Console_Extra = Console_Extra + "StreamOffset: 0x" + _SceneGraph.InternalChunks[DEBUG_INT_INDEX].Offset.ToString("X8") + "\n";
                Console_Extra = Console_Extra + " Size: 0x" + _SceneGraph.InternalChunks[DEBUG_INT_INDEX].ChunkSize.ToString("X8") + "\n";
                Console_Extra = Console_Extra + " Type: 0x" + _SceneGraph.InternalChunks[DEBUG_INT_INDEX].TID.ToString("X8") + "\n";
                Console_Extra = Console_Extra + " Group: 0x" + _SceneGraph.InternalChunks[DEBUG_INT_INDEX].GID.ToString("X8") + "\n";
                Console_Extra = Console_Extra + " Instance: 0x" + _SceneGraph.InternalChunks[DEBUG_INT_INDEX].I64.ToString("X16");
            }

            // This is 0 when InternalChunks is null and the list's count otherwise, so an empty or
            // missing list gives the same result.
            int ITG_NUM = _SceneGraph.InternalChunks == null ? 0 : _SceneGraph.InternalChunks.Count;

            //debug
            for (DEBUG_INT_INDEX = 0; _SceneGraph.ExternalResources != null && DEBUG_INT_INDEX < _SceneGraph.ExternalResources.Count; DEBUG_INT_INDEX++)
            {
                string Console_Extra = "";
                Console_Extra = Console_Extra + "External Resource: StreamOffset: 0x" + _SceneGraph.ExternalResources[DEBUG_INT_INDEX].Offset.ToString("X8") + "\n";
                Console_Extra = Console_Extra + "Type: 0x" + _SceneGraph.ExternalResources[DEBUG_INT_INDEX].TID.ToString("X8") + "\n";
                Console_Extra = Console_Extra + " Group: 0x" + _SceneGraph.ExternalResources[DEBUG_INT_INDEX].GID.ToString("X8") + "\n";
                Console_Extra = Console_Extra + " Intance: 0x" + _SceneGraph.ExternalResources[DEBUG_INT_INDEX].I64.ToString("X16");
            }

            int ITX_NUM = _SceneGraph.InternalChunks == null ? 0 : _SceneGraph.InternalChunks.Count;
        }
    }
}
