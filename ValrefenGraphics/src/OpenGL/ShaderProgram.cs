/*
 * Builds and owns one linked OpenGL program from a vertex shader source file and a fragment shader
 * source file, then caches the locations of requested uniforms by name. The constructor works in a
 * fixed order: it reads each file, compiles it through CreateShader, links both through
 * CreateShaderProgram using the ids just stored, and only then queries uniform locations, which
 * need a linked program. Compile or link failures are reported by a message box only while a
 * debugger is attached; otherwise the ids are returned as they are.
 */
using System.Collections.Generic;
using System.IO;
using System.Runtime.Versioning;
using System.Windows.Forms;

using OpenTK.Graphics.OpenGL;

namespace Valrefen.Graphics.OpenGL
{
    [SupportedOSPlatform("windows")]
    public class ShaderProgram
    {
        private string _Name = null;
        private int _Id = -1;
        private int _VertexShaderId = -1;
        private int _FragmentShaderId = -1;
        private string _VertexShaderFilePath = null;
        private string _FragmentShaderFilePath = null;
        /// <summary>
        /// Filled once by the constructor; names that are not active uniforms in the program map to
        /// -1, which is what GetUniformLocation returns for them.
        /// </summary>
        private Dictionary<string, int> _UniformLocations = new Dictionary<string, int>();

        public ShaderProgram(string name, string vertexShaderFilePath, string fragmentShaderFilePath, IEnumerable<string> uniformLocationNames) 
        {
            _Name = name;
            _VertexShaderFilePath = vertexShaderFilePath;
            _FragmentShaderFilePath = fragmentShaderFilePath;

            _VertexShaderId = CreateShader(ShaderType.VertexShader, File.ReadAllText(vertexShaderFilePath));
            _FragmentShaderId = CreateShader(ShaderType.FragmentShader, File.ReadAllText(fragmentShaderFilePath));
            // Reads the properties set on the two preceding lines, so those assignments must stay
            // first.
            _Id = CreateShaderProgram(new int[] { VertexShaderId, FragmentShaderId});

            foreach (string uniformLocationName in uniformLocationNames)
            { 
                string nameValue = uniformLocationName;
                // Indexer assignment rather than Add, so a name repeated in the input overwrites
                // its entry instead of throwing.
                _UniformLocations[nameValue] = GL.GetUniformLocation(_Id, nameValue);
            }
        }

        public string Name
        { 
            get {  return _Name; } 
        }

        public int Id
        { 
            get { return _Id; }
        }

        public int VertexShaderId
        { 
            get {  return _VertexShaderId; }
        }

        public int FragmentShaderId
        {
            get {  return _FragmentShaderId; }
        }

        public string VertexShaderFilePath
        { 
            get {  return _VertexShaderFilePath; }
        }

        public string FragmentShaderFilePath
        { 
            get {  return _FragmentShaderFilePath; }
        }

        public IReadOnlyDictionary<string, int> UniformLocations
        {
            get {  return _UniformLocations; }
        }

        private int CreateShader(ShaderType shaderType, string shaderText)
        {
            int shaderId = GL.CreateShader(shaderType);
            GL.ShaderSource(shaderId, shaderText);
            GL.CompileShader(shaderId);

            int statusCode = -1;
            // A CompileStatus of 0 means the shader failed to compile; the id is still returned
            // and the caller carries on.
            GL.GetShader(shaderId, ShaderParameter.CompileStatus, out statusCode);
            if (statusCode == 0 && System.Diagnostics.Debugger.IsAttached)
            {
                MessageBox.Show("Shader compilation failed:  " + this.Name + " (" + shaderType.ToString() + ")");
            }

            return shaderId;
        }

        private int CreateShaderProgram(IEnumerable<int> shaders)
        {
            int programId = GL.CreateProgram();
            foreach (int shader in shaders)
            { 
                GL.AttachShader(programId, shader);
            }

            GL.LinkProgram(programId);

            int statusCode = -1;
            GL.GetProgram(programId, GetProgramParameterName.LinkStatus, out statusCode);
            if (statusCode == 0 && System.Diagnostics.Debugger.IsAttached)
            {
                MessageBox.Show("Shader program linking failed:  " + this.Name + " (" + programId + ")");
            }

            return programId;
        }
    }
}
