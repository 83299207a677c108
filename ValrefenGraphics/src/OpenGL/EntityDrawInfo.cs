using Valrefen.Core;
#region Imports

using System;
using System.Collections.Generic;
using System.Runtime.Versioning;
using OpenTK;
using OpenTK.Graphics;
using OpenTK.Graphics.OpenGL;
using OpenTK.Platform;

#endregion

namespace Valrefen.Graphics.OpenGL
{
    /// <summary>
    ///     Encapsulates draw info required to draw any entity.
    /// </summary>
    [SupportedOSPlatform("windows")]
    public class EntityDrawInfo
    {
        #region Private Fields

        /// <summary>
        /// Fields stay zero or null with the parameterless constructor, because only the other
        /// constructor allocates GL objects.
        /// </summary>
        private ShaderProgram _ShaderProgram;
        private PrimitiveMode _PrimitiveMode;
        private int _IndexBufferId;
        private int _VertexArrayObjectId;
        private readonly Dictionary<VertexAttribute, int> _VertexBufferIds = new();

        #endregion

        /// <summary>
        /// Each group covers one range of the shared index buffer with its own style.
        /// </summary>
        public List<GroupDrawInfo> Groups { get; set; } = [];

        #region Constructors

        /// <summary>
        ///     Initializes new instance of <see cref="EntityDrawInfo" />.
        /// </summary>
        public EntityDrawInfo() { }

        /// <summary>
        ///     Gets new instance of <see cref="EntityDrawInfo" />.
        /// </summary>
        /// <param name="shaderProgram">Shader program to use to draw.</param>
        /// <param name="primitiveMode">
        ///     <see cref="PrimitiveMode" /> of primitive to draw.
        /// </param>
        /// <param name="vertexBuffers">
        ///     <see cref="VertexAttribute" /> IDs of vertex buffers containing
        ///     vertex buffer ids.
        /// </param>
        public EntityDrawInfo(ShaderProgram shaderProgram, PrimitiveMode primitiveMode, IEnumerable<VertexAttribute> vertexBuffers)
        {
            this._ShaderProgram = shaderProgram;

            this._PrimitiveMode = primitiveMode;

            // GL object names are generated here, so a current GL context is required when
            // constructing.
            this._IndexBufferId = GL.GenBuffer();

            this._VertexArrayObjectId = GL.GenVertexArray();

            foreach (var vertexBuffer in vertexBuffers)
            {
                // A duplicate attribute overwrites the earlier buffer ID, leaving that buffer
                // unreferenced.
                this._VertexBufferIds[vertexBuffer] = GL.GenBuffer();
            }
        }

        #endregion

        #region Public Properties

        /// <summary>
        ///     Gets a <see cref="ShaderProgram" /> containing vertex and fragment
        ///     shaders.
        /// </summary>
        public ShaderProgram ShaderProgram
        {
            get
            {
                return this._ShaderProgram;
            }
        }

        public PrimitiveMode PrimitiveMode
        {
            get
            {
                return this._PrimitiveMode;
            }
        }

        /// <summary>
        ///     Gets an <see cref="int" /> specifying the index buffer.
        /// </summary>
        public int IndexBufferId
        {
            get
            {
                return this._IndexBufferId;
            }
        }

        /// <summary>
        ///     Gets an <see cref="int" /> specifying the vertex array object.
        /// </summary>
        public int VertexArrayObjectId
        {
            get
            {
                return this._VertexArrayObjectId;
            }
        }

        /// <summary>
        ///     Returns a <see cref="IReadOnlyDictionary{TKey, TValue}" /> whose keys specify the attributes of each vertex buffer
        ///     and whose values specify the IDs of the corresponding
        ///     vertex buffers.
        /// </summary>
        public IReadOnlyDictionary<VertexAttribute, int> VertexBufferIds
        {
            get
            {
                return this._VertexBufferIds;
            }
        }

        #endregion

        #region Public Member Functions

        /// <summary>
        ///     Gets a <see cref="bool" /> indicating whether the state in this <see cref="EntityDrawInfo" /> is valid.
        /// </summary>
        public bool IsValid
        {
            get
            {
                // Validity depends only on having at least one group, not on whether buffers were
                // filled.
                return Groups.Count > 0;
            }
        }

        /// <summary>
        /// Converts instance to a comma-separated summary.
        /// </summary>
        /// <returns><see cref="string"/> containing shader name, primitive mode and validity.</returns>
        public override string ToString()
        {
            // Shader program is null after the parameterless constructor, so the catch keeps
            // ToString from throwing.
            try
            {
                return $"{ShaderProgram.Name}, {PrimitiveMode}, {IsValid}";
            }
            catch (Exception e)
            {
                return base.ToString();
            }
        }
        #endregion
    }
}
