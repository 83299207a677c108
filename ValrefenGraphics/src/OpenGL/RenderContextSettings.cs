/*
 * Builds and owns the OpenGL objects a render context draws with: a table of shader programs keyed
 * by program type and a table of sampler object names keyed by sampling mode. The mode constructor
 * fills both tables from GLSL files in a Shaders folder beside the assembly, unless
 * CanvasOpenGL.LegacyOpenGL is set, in which case both stay empty. The second constructor adopts
 * tables built elsewhere. DisposeOpenGL walks both tables and deletes every program, its shaders
 * and every sampler. Creation and deletion both issue GL calls, so they need a current GL context.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Versioning;
using OpenTK;
using OpenTK.Graphics;
using OpenTK.Graphics.OpenGL;
using Valrefen.Graphics;
using Valrefen.Core;

namespace Valrefen.Graphics.OpenGL
{
	[SupportedOSPlatform("windows")]
	public class RenderContextSettings
	{
		/// <summary>
		/// Chooses which shader set the constructor builds; Helios differs from Default only in the
		/// SurfaceFill program.
		/// </summary>
		public enum Mode
		{
			Default,
            Helios,
		}

		public RenderContextSettings( Mode mode )
		{
			// On the legacy path the field initializers' empty dictionaries remain, so lookups
			// find nothing and DisposeOpenGL deletes nothing.
			if ( !CanvasOpenGL.LegacyOpenGL )
			{
                if (mode == Mode.Helios)
                {
                    this._ShaderPrograms = CreateHeliosShaderPrograms();
                }
                else
                {
                    this._ShaderPrograms = CreateDefaultShaderPrograms();
                }

                this._TextureSamplers = CreateTextureSamplers();
			}
		}

        /// <summary>
        /// Stores the given dictionaries by reference without copying, so DisposeOpenGL will delete
        /// the GL objects held in the caller's tables.
        /// </summary>
        public RenderContextSettings( Dictionary<ShaderProgramType, ShaderProgram> shaderPrograms, Dictionary<TextureSamplingMode, int> textureSamplers )
        {
            this._ShaderPrograms = shaderPrograms;
            this._TextureSamplers = textureSamplers;
        }

		#region Data

		private Dictionary<ShaderProgramType, ShaderProgram> _ShaderPrograms = new Dictionary<ShaderProgramType,ShaderProgram>();
        private Dictionary<TextureSamplingMode, int> _TextureSamplers = new Dictionary<TextureSamplingMode, int>();
        /// <summary>
        /// Cached result of the GL texture-unit query; zero means it has not been queried yet.
        /// </summary>
        private static int _MaxFragmentShaderTextureCount;

        #endregion

		#region Methods

		/// <summary>
		/// Each entry gets a display name, a vertex shader path, a fragment shader path and the
		/// list of uniform names handed to ShaderProgram.
		/// </summary>
		private static Dictionary<ShaderProgramType, ShaderProgram> CreateDefaultShaderPrograms()
		{
			Dictionary<ShaderProgramType, ShaderProgram> ret = new Dictionary<ShaderProgramType,ShaderProgram>();
			
			// Shader files are resolved relative to the assembly's own directory, not the working
			// directory.
			string localFolder = Path.Combine( Path.GetDirectoryName( AssemblyData.Location ), "Shaders" );
			
			ret[ShaderProgramType.SurfaceFill] = new ShaderProgram( 
			    "Surface Fill",
			    Path.Combine( localFolder, @"Surface.Fill.Vertex.glsl" ),
			    Path.Combine( localFolder, @"Surface.Fill.Fragment.glsl" ), 
			    
			    new string[] 
			    {
			        "ModelViewProjection",
			    } );

			ret[ShaderProgramType.SurfaceEdgeBasic] = new ShaderProgram( 
			    "Surface Edge Continuous",
			    Path.Combine( localFolder, @"Surface.Edge.Basic.Vertex.glsl" ),
			    Path.Combine( localFolder, @"Surface.Edge.Basic.Fragment.glsl" ), 
			    
			    new string[] 
			    {
			        "ModelViewProjection",
			        "CameraPosition",
			    } );
			
			ret[ShaderProgramType.SurfaceEdgePattern] = new ShaderProgram(
				"Surface Edge Pattern",
				Path.Combine( localFolder, @"Surface.Edge.Pattern.Vertex.glsl" ),
				Path.Combine( localFolder, @"Surface.Edge.Pattern.Fragment.glsl" ),

				new string[]
			    {
			        "ModelViewProjection",
			        "CameraPosition",
					"Viewport",
					
			        "ForeColor",
			        "BackColor",
			        "StipplePattern",
			        "StipplePatternLength",
			    } );
			
			ret[ShaderProgramType.SurfaceTexture] = new ShaderProgram( 
			    "Surface Texture",
			    Path.Combine( localFolder, @"Surface.Texture.Vertex.glsl" ),
			    Path.Combine( localFolder, @"Surface.Texture.Fragment.glsl" ), 
			    
			    new string[] 
			    {
			        "ModelViewProjection",
			        "Texture0",
			    } );
			
			ret[ShaderProgramType.LineBasic] = new ShaderProgram( 
			    "Line Continuous",
			    Path.Combine( localFolder, @"Line.Basic.Vertex.glsl" ),
			    Path.Combine( localFolder, @"Line.Basic.Fragment.glsl" ), 
			    
			    new string[] 
			    {
			        "ModelViewProjection",
			    } );
			
			ret[ShaderProgramType.LinePattern] = new ShaderProgram( 
			    "Line Pattern",
			    Path.Combine( localFolder, @"Line.Pattern.Vertex.glsl" ),
			    Path.Combine( localFolder, @"Line.Pattern.Fragment.glsl" ), 
			    
			    new string[] 
			    {
			        "ModelViewProjection",
			        "Viewport",
			        
			        "ForeColor",
			        "BackColor",
			        "StipplePattern",
			        "StipplePatternLength",
			    } );
			
			// The text program's uniform list is built at run time because the number of texture
			// page uniforms depends on the GPU.
			List<string> textShaderUniformList = new List<string>();
			textShaderUniformList.Add("ModelViewProjection");
			textShaderUniformList.Add("CameraPosition");
			textShaderUniformList.Add("CameraUp");
			textShaderUniformList.Add("CameraRight");
			textShaderUniformList.Add("BillboardModeEnabled");

			textShaderUniformList.Add("TextColor");

			// Example: if GL reports 16 texture image units, Texture0 to Texture15 are added,
			// giving 22 uniforms in all; if it reports 2, MaxTextTexturePages raises that to 4 and
			// Texture0 to Texture3 are added.
			for (int tPage = 0; tPage < MaxTextTexturePages; tPage++)
			{
				string texturePageUniformString = string.Format("Texture{0}", tPage);
				textShaderUniformList.Add(texturePageUniformString);
			}

			ret[ShaderProgramType.Text] = new ShaderProgram( 
			    "Text",
			    Path.Combine( localFolder, @"Text.Vertex.glsl" ),
			    Path.Combine( localFolder, @"Text.Fragment.glsl" ), 
			    textShaderUniformList );

            return ret;
		}

        private static Dictionary<ShaderProgramType, ShaderProgram> CreateHeliosShaderPrograms()
        {
            // Starts from the full default set and overwrites only the SurfaceFill entry, so the
            // other six programs are identical to Default mode.
            var ret = CreateDefaultShaderPrograms();

            var localFolder = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(AssemblyData.Location), "Shaders");

            // Create custom shader programs
            ret[ShaderProgramType.SurfaceFill] = new ShaderProgram(
                "Surface Fill",
                Path.Combine(localFolder, @"Helios.Surface.Fill.Vertex.glsl"),
                Path.Combine(localFolder, @"Helios.Surface.Fill.Fragment.glsl"),

                new string[]
                {
                    "ModelViewProjection",
                });

            return ret;
        }

        private static Dictionary<TextureSamplingMode, int> CreateTextureSamplers()
        {
			int sampler = -1;

            Dictionary<TextureSamplingMode, int> ret = new Dictionary<TextureSamplingMode,int>();

			// Sampling mode 0
			sampler = GL.GenSampler();
            // Normal mode clamps to an opaque black border, so coordinates outside 0 to 1 sample
            // black; filtering is linear for both minification and magnification.
            GL.SamplerParameter(
					sampler,
					 SamplerParameterName.TextureBorderColor,
					 new float[] { 0f, 0f, 0f, 1f });
            GL.SamplerParameter(sampler, SamplerParameterName.TextureWrapS, (int)TextureWrapMode.ClampToBorder);
            GL.SamplerParameter(sampler, SamplerParameterName.TextureWrapT, (int)TextureWrapMode.ClampToBorder);
            GL.SamplerParameter(sampler, SamplerParameterName.TextureMinFilter, (int)TextureMinFilter.Linear);
            GL.SamplerParameter(sampler, SamplerParameterName.TextureMagFilter, (int)TextureMagFilter.Linear);

            ret[TextureSamplingMode.Normal] = sampler;

			// Sampling mode 1
			sampler = GL.GenSampler();
            // Repeat mode tiles the texture, so no border colour is set.
            GL.SamplerParameter(sampler, SamplerParameterName.TextureWrapS, (int)TextureWrapMode.Repeat);
            GL.SamplerParameter(sampler, SamplerParameterName.TextureWrapT, (int)TextureWrapMode.Repeat);
            GL.SamplerParameter(sampler, SamplerParameterName.TextureMinFilter, (int)TextureMinFilter.Linear);
            GL.SamplerParameter(sampler, SamplerParameterName.TextureMagFilter, (int)TextureMagFilter.Linear);

            ret[TextureSamplingMode.Repeat] = sampler;

			// Sampling mode 2
			sampler = GL.GenSampler();
            // Mirrored repeat flips every other tile, so tile edges meet without a seam.
            GL.SamplerParameter(sampler, SamplerParameterName.TextureWrapS, (int)TextureWrapMode.MirroredRepeat);
            GL.SamplerParameter(sampler, SamplerParameterName.TextureWrapT, (int)TextureWrapMode.MirroredRepeat);
            GL.SamplerParameter(sampler, SamplerParameterName.TextureMinFilter, (int)TextureMinFilter.Linear);
            GL.SamplerParameter(sampler, SamplerParameterName.TextureMagFilter, (int)TextureMagFilter.Linear);

            ret[TextureSamplingMode.RepeatMirrored] = sampler;
			
			return ret;
		}

		private static int MaxFragmentShaderTextureCount
		{
			get
			{
				// Queried lazily on first use and cached in the static field; if the driver
				// reported zero, the check would repeat the query on every access.
				if (_MaxFragmentShaderTextureCount == 0)
				{
					GL.GetInteger(GetPName.MaxTextureImageUnits, out _MaxFragmentShaderTextureCount);
				}

				return _MaxFragmentShaderTextureCount;
			}
		}

		/// <summary>
		/// The number of texture pages that may be used to render text. A minimum of 4 pages is guaranteed.
		/// </summary>
		private static int MaxTextTexturePages
		{
			get
			{
				// Ensure at least 4 pages are provided
				int pages = Math.Max(MaxFragmentShaderTextureCount, 4);
				return pages;
			}
		}

        /// <summary>
        /// Programs are deleted before samplers; afterwards both dictionaries still hold the
        /// deleted ids.
        /// </summary>
        public void DisposeOpenGL()
        {
            this.DeleteShaderPrograms();
            this.DeleteTextureSamplers();
        }

        private void DeleteShaderPrograms()
        {
            foreach (var program in this.ShaderPrograms.Values)
            {
                this.DeleteProgram(program);
            }
        }
        /// <summary>
        /// Null entries are skipped, and so are ids GL no longer reports as programs, so a repeated
        /// call skips those entries.
        /// </summary>
        private void DeleteProgram( ShaderProgram progam )
        {
            if (progam == null)
            {
                return;
            }
            if (GL.IsProgram(progam.Id))
            {
                // Both shaders are detached and deleted before the program itself is deleted.
                this.DeleteShader(progam.Id, progam.VertexShaderId);
                this.DeleteShader(progam.Id, progam.FragmentShaderId);
                GL.DeleteProgram(progam.Id);
            }
        }
        private void DeleteShader( int programId, int shaderId )
        {
            // OpenGL only flags an attached shader for deletion, so it is detached first and then
            // freed at once.
            if (GL.IsShader(shaderId))
            {
                GL.DetachShader(programId, shaderId);
                GL.DeleteShader(shaderId);
            }
        }

        private void DeleteTextureSamplers()
        {
            foreach (var sampler in this.TextureSamplers.Values)
            {
                this.DeleteSampler(sampler);
            }
        }
        private void DeleteSampler( int sampler )
        {
            // The IsSampler guard skips names that were already deleted or never generated.
            if (GL.IsSampler(sampler))
            {
                GL.DeleteSampler(sampler);
            }
        }

        #endregion
        #region Public Accessors

        /// <summary>
        /// Returns the backing dictionary itself behind a read-only view, so callers cannot add
        /// entries but do see any later changes.
        /// </summary>
        public IReadOnlyDictionary<ShaderProgramType, ShaderProgram> ShaderPrograms
		{
			get
			{
				return this._ShaderPrograms;
			}
		}

		public IReadOnlyDictionary<TextureSamplingMode, int> TextureSamplers
        {
			get
			{
				return this._TextureSamplers;
			}
		}

        #endregion
	}
}
