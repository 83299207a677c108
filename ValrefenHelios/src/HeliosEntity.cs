using System.Collections.Generic;
using System.IO;
using Valrefen.Core;

namespace Valrefen.Helios
{
    /// <summary>
    /// One entity of a HELIOS world: its geometry file (.ent), where the world places it and, for
    /// a luminaire, the colour factors of its light sources.
    /// </summary>
    public class HeliosEntity
    {
        /// <summary>
        /// Entity file name (with extension), relative to the world file.
        /// </summary>
        public string FileName { get; set; }

        /// <summary>
        /// Entities of one group are numbered together when they get file names.
        /// </summary>
        public string GroupId { get; set; } = "Entity";

        public bool Enabled { get; set; } = true;
        public bool IsLuminaire { get; set; }
        public bool RaytraceDirectIllumination { get; set; } = true;

        public Vector3 Scaling { get; private set; } = new Vector3(1.0, 1.0, 1.0);
        public Vector3 Rotation { get; private set; } = new Vector3(0.0, 0.0, 0.0);
        public Vector3 Translation { get; private set; } = new Vector3(0.0, 0.0, 0.0);

        public List<Color4> SourceColorFactors { get; set; } = new List<Color4>();

        /// <summary>
        /// The entity file's content; null for an entity read from a world, whose file exists.
        /// </summary>
        public string FileData { get; set; }

        public void SetTransform(Vector3 scaling, Vector3 rotation, Vector3 translation)
        {
            Scaling = scaling;
            Rotation = rotation;
            Translation = translation;
        }

        /// <summary>
        /// Writes the entity file; an entity without data needs its file to be there already.
        /// </summary>
        public bool WriteFile(string filepath)
        {
            return FileData == null ? File.Exists(filepath) : FileData.WriteToFile(filepath);
        }
    }
}
