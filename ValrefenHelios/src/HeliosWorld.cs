/*
 * Writes a scene model (materials, photometry, entities and a world-level scale, rotation and
 * translation) to a set of HELIOS text files, and reads a world file back into the same model.
 * WriteWorldFiles writes the attributes file, the photometry index, each photometric data file,
 * the world file with its entity files, and an environment file, in that order, and stops at the
 * first step that fails. Files written before a failing step stay on disk. Entity transforms are
 * stored in the world file with the world transform folded in, and ParseFile divides or subtracts
 * it back out. ParseFile rebuilds only entity names, transforms and luminaire data, plus the
 * materials and photometry file names; the Materials and Photometry dictionaries stay empty.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic.FileIO;
using Valrefen.Core;

namespace Valrefen.Helios
{
    /// <summary>
    /// Represents a HELIOS world file (VRE32-V4)
    /// </summary>
    public class HeliosWorld
    {
        /// <summary>
        /// HELIOS version this world file is compatible with
        /// </summary>
        public string HeliosVersion { get; set; }

        /// <summary>
        /// World name
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Applied world scaling
        /// </summary>
        public Vector3 Scaling { get; set; } = new Vector3(1.0, 1.0, 1.0);

        /// <summary>
        /// Applied world rotation
        /// </summary>
        public Vector3 Rotation { get; set; } = new Vector3(0.0, 0.0, 0.0);

        /// <summary>
        /// Applied world translation
        /// </summary>
        public Vector3 Translation { get; set; } = new Vector3(0.0, 0.0, 0.0);

        /// <summary>
        /// HELIOS rotation mode
        /// </summary>
        public RotationMode RotationMode { get; set; }

        /// <summary>
        /// HELIOS material dictionary
        /// </summary>
        public Dictionary<string, HeliosMaterial> Materials { get; set; } = new Dictionary<string, HeliosMaterial>();

        /// <summary>
        /// It is increased by 1 for each material in the HeliosMaterial-File. This number is used in the MZP-File to connect all external parameter to the material type. It needs not to be in order from 1 to n (n equals the number of material of the original HeliosMaterial-File).
        /// </summary>
        public int TextureCount { get; set; }

        /// <summary>
        /// Filename of materials file (with extension)
        /// </summary>
        public string MaterialsFileName { get; set; }

        /// <summary>
        /// HELIOS photometry dictionary
        /// </summary>
        public Dictionary<string, HeliosPhotometry> Photometry { get; set; } = new Dictionary<string, HeliosPhotometry>();

        /// <summary>
        /// Filename of photometry file (with extension)
        /// </summary>
        public string PhotometryFileName { get; set; }

        /// <summary>
        /// HELIOS entities
        /// </summary>
        public List<HeliosEntity> Entities { get; set; } = new List<HeliosEntity>();

        /// <summary>
        /// Precision format for components
        /// </summary>
        public string PrecisionFormat { get; set; } = "0.#########";

        /// <summary>
        /// Writes the simulation environment files to the filepath specified
        /// </summary>
        /// <param name="filepath"></param>
        /// <returns></returns>
        public bool WriteWorldFiles(string filepath)
        {
            // A null or empty path is rejected before any file is touched, so nothing is written
            // in that case.
            if (string.IsNullOrEmpty(filepath))
            {
                "HeliosWorld.WriteWorldFiles: filepath is null or empty, returning false".Log();
                return false;
            }

            try
            {
                // A bare file name such as "world.wld" has an empty directory and a root path has
                // a null one, so both are rejected here; every sibling file is written into this
                // folder.
                string folderpath = Path.GetDirectoryName(filepath);
                if (string.IsNullOrEmpty(folderpath))
                {
                    $"HeliosWorld.WriteWorldFiles: Cannot get directory from filepath '{filepath}', returning false".Log();
                    return false;
                }

                // Write attribute/material file first
                if (string.IsNullOrEmpty(MaterialsFileName))
                {
                    // Default names are stored on the object, not just used locally, because
                    // WriteWorldFile later writes MaterialsFileName and PhotometryFileName into
                    // the world header, so these defaults must be set before that step.
                    MaterialsFileName = "Materials.att";
                }

                try
                {
                    // Each step has its own try/catch so the log names the file that failed; a
                    // false result or an exception both end the whole method with false.
                    if (!WriteAtributesFile(Path.Combine(folderpath, MaterialsFileName)))
                    {
                        "HeliosWorld.WriteWorldFiles: Failed to write attributes file, returning false".Log();
                        return false;
                    }
                }
                catch (Exception ex)
                {
                    ex.Log($"HeliosWorld.WriteWorldFiles: Exception writing attributes file '{MaterialsFileName}'");
                    return false;
                }

                // Write photometry file
                if (string.IsNullOrEmpty(PhotometryFileName))
                {
                    PhotometryFileName = "Photometry.pho";
                }

                try
                {
                    // The photometry index lists only the photometric data file names, while
                    // WritePhotometricFiles writes the data itself into the same folder.
                    if (!WritePhotometryFile(Path.Combine(folderpath, PhotometryFileName)))
                    {
                        "HeliosWorld.WriteWorldFiles: Failed to write photometry file, returning false".Log();
                        return false;
                    }
                }
                catch (Exception ex)
                {
                    ex.Log($"HeliosWorld.WriteWorldFiles: Exception writing photometry file '{PhotometryFileName}'");
                    return false;
                }

                // Write each photometric file
                try
                {
                    // If Photometry is null, WritePhotometryFile has already returned false above,
                    // so this loop is never reached with a null dictionary from here.
                    if (!WritePhotometricFiles(folderpath))
                    {
                        "HeliosWorld.WriteWorldFiles: Failed to write photometric files, returning false".Log();
                        return false;
                    }
                }
                catch (Exception ex)
                {
                    ex.Log($"HeliosWorld.WriteWorldFiles: Exception writing photometric files to '{folderpath}'");
                    return false;
                }

                // Write world file and all entities
                try
                {
                    // Passing true makes WriteWorldFile also write one file per entity and assign
                    // missing entity file names before they are listed in the world file.
                    if (!WriteWorldFile(filepath, true))
                    {
                        "HeliosWorld.WriteWorldFiles: Failed to write world file, returning false".Log();
                        return false;
                    }
                }
                catch (Exception ex)
                {
                    ex.Log($"HeliosWorld.WriteWorldFiles: Exception writing world file '{filepath}'");
                    return false;
                }

                // Write environment file
                try
                {
                    // The environment file gets the world path with its extension changed, e.g.
                    // "C:\out\scene.wld" becomes "C:\out\scene.env".
                    if (!WriteEnvironmentFile(Path.ChangeExtension(filepath, ".env")))
                    {
                        "HeliosWorld.WriteWorldFiles: Failed to write environment file, returning false".Log();
                        return false;
                    }
                }
                catch (Exception ex)
                {
                    ex.Log("HeliosWorld.WriteWorldFiles: Exception writing environment file");
                    return false;
                }

                // True is returned only after all five files were written.
                return true;
            }
            catch (Exception ex)
            {
                ex.Log($"HeliosWorld.WriteWorldFiles: Unexpected exception for filepath '{filepath}'");
                return false;
            }
        }

        /// <summary>
        /// Writes only the world file to the filepath specified
        /// </summary>
        /// <param name="filepath"></param>
        /// <returns></returns>
        public bool WriteWorldFileOnly(string filepath)
        {
            // Only the world file is written; referenced materials, photometry and entity files
            // are neither created nor checked.
            if (string.IsNullOrEmpty(filepath))
            {
                "HeliosWorld.WriteWorldFileOnly: filepath is null or empty, returning false".Log();
                return false;
            }

            try
            {
                // Entities without a file name still receive a generated one, so this call changes
                // the entity objects even though no entity file is written.
                return WriteWorldFile(filepath, writeEntityFiles: false);
            }
            catch (Exception ex)
            {
                ex.Log($"HeliosWorld.WriteWorldFileOnly: Exception writing world file '{filepath}'");
                return false;
            }
        }

        private bool WriteEnvironmentFile(string filepath)
        {
            if (string.IsNullOrEmpty(filepath))
            {
                "HeliosWorld.WriteEnvironmentFile: filepath is null or empty, returning false".Log();
                return false;
            }

            try
            {
                StringBuilder builder = new StringBuilder();
                string filename = Path.GetFileName(filepath);
                if (string.IsNullOrEmpty(filename))
                {
                    $"HeliosWorld.WriteEnvironmentFile: Cannot get filename from '{filepath}', returning false".Log();
                    return false;
                }

                // The single line is the file name of the environment file with a .wld extension
                // and no folder, e.g. "C:\out\scene.env" gives "scene.wld"; it names the world
                // file only when that file ends in .wld and sits in the same folder.
                builder.AppendLine(Path.ChangeExtension(filename, ".wld"));

                // The boolean result of WriteToFile is passed straight to the caller.
                return builder.ToString().WriteToFile(filepath);
            }
            catch (Exception ex)
            {
                ex.Log($"HeliosWorld.WriteEnvironmentFile: Exception writing environment file '{filepath}'");
                return false;
            }
        }

        private bool WriteWorldFile(string filepath, bool writeEntityFiles)
        {
            if (string.IsNullOrEmpty(filepath))
            {
                "HeliosWorld.WriteWorldFile: filepath is null or empty, returning false".Log();
                return false;
            }

            try
            {
                string folderpath = Path.GetDirectoryName(filepath);
                if (string.IsNullOrEmpty(folderpath))
                {
                    $"HeliosWorld.WriteWorldFile: Cannot get directory from '{filepath}', returning false".Log();
                    return false;
                }

                // A null list is rejected, while an empty list gives a valid world file with only
                // the header and END_FILE.
                if (Entities == null)
                {
                    "HeliosWorld.WriteWorldFile: Entities collection is null, returning false".Log();
                    return false;
                }

                StringBuilder builder = new StringBuilder();

                // Create file header
                builder.AppendLine("H32-V6");                                      // Version
                // ParseFile expects the first four non-comment lines in this order, then the
                // materials and photometry names, so the header order must stay matched with its
                // statement counter.
                builder.AppendLine($"WORLD {Name}");                               // Name
                builder.AppendLine("0");                                           // Fragmentation (0 for no, 1 for yes)
                builder.AppendLine("0");                                           // Total entity reflections (future)

                // Write HELIOS++ environmental data as comment, so it can be restored if needed
                builder.AppendFormat("COMMENT EnvironmentScaling=({0}, {1}, {2})", Scaling.X.ToInvariantString(PrecisionFormat), Scaling.Y.ToInvariantString(PrecisionFormat), Scaling.Z.ToInvariantString(PrecisionFormat)).AppendLine();
                // ParseFile finds these lines by the key name inside any COMMENT line and parses
                // the text after '='; they are written before the entity blocks so the world
                // transform is known when entity values are read back.
                builder.AppendFormat("COMMENT EnvironmentRotation=({0}, {1}, {2})", Rotation.X.ToInvariantString(PrecisionFormat), Rotation.Y.ToInvariantString(PrecisionFormat), Rotation.Z.ToInvariantString(PrecisionFormat)).AppendLine();
                builder.AppendFormat("COMMENT EnvironmentTranslation=({0}, {1}, {2})", Translation.X.ToInvariantString(PrecisionFormat), Translation.Y.ToInvariantString(PrecisionFormat), Translation.Z.ToInvariantString(PrecisionFormat)).AppendLine();

                // These are the names set as defaults by WriteWorldFiles; when called through
                // WriteWorldFileOnly they may still be null and are appended as empty lines.
                builder.AppendLine(MaterialsFileName);                             // Materials file
                builder.AppendLine(PhotometryFileName);                            // Photometry file

                // Write entity blocks
                var entityGroups = Entities
                    .GroupBy(x => x.GroupId)
                    .Select(x => x.ToList())
                    .ToList();

                // GroupBy keeps groups in order of first appearance and entities in their list
                // order, so numbering is stable for an unchanged list; the index restarts at zero
                // in each group.
                foreach (var entityGroup in entityGroups)
                {
                    // Generate a filename if it is not defined yet
                    string indexFormat = new string('0', (int)Math.Round(Math.Ceiling(Math.Log10(entityGroup.Count))));
                    for (int entityIndex = 0, loopTo = entityGroup.Count - 1; entityIndex <= loopTo; entityIndex++)
                    {
                        var entity = entityGroup[entityIndex];

                        if (string.IsNullOrEmpty(entity.FileName))
                        {
                            // The group id is converted to ASCII and any character not allowed in
                            // a file name is replaced by "_", so e.g. group "Roof" with 12
                            // entities gives "Roof_00.ent" to "Roof_11.ent".
                            string groupId = PathUtilities.ReplaceInvalidFileNameCharacters(entity.GroupId.ToAscii(), "_");
                            entity.FileName = string.Format("{0}_{1}.ent", groupId, entityIndex.ToString(indexFormat));
                        }

                        // Write entity file
                        if (!writeEntityFiles || entity.WriteFile(Path.Combine(folderpath, entity.FileName)))
                        {
                            if (entity.Enabled)
                            {
                                builder.AppendLine(entity.FileName);

                                // The stored scaling is the entity scaling multiplied by the world
                                // scaling, e.g. entity (1, 1, 1) in a world scaled (2, 2, 2) is
                                // written as "< 2 2 2 >"; ParseFile divides by the world scaling
                                // to undo this.
                                Vector3 scaling = entity.Scaling * Scaling;
                                builder.AppendFormat("< {0} {1} {2} >", scaling.X.ToInvariantString(PrecisionFormat), scaling.Y.ToInvariantString(PrecisionFormat), scaling.Z.ToInvariantString(PrecisionFormat)).AppendLine();

                                // Rotation and translation are added to the world values, e.g.
                                // entity rotation (0, 0, 30) in a world rotated (0, 0, 90) is
                                // written as "< 0 0 120 >"; ParseFile subtracts them again.
                                Vector3 rotation = entity.Rotation + Rotation;
                                builder.AppendFormat("< {0} {1} {2} >", rotation.X.ToInvariantString(PrecisionFormat), rotation.Y.ToInvariantString(PrecisionFormat), rotation.Z.ToInvariantString(PrecisionFormat)).AppendLine();

                                Vector3 translation = entity.Translation + Translation;
                                builder.AppendFormat("< {0} {1} {2} >", translation.X.ToInvariantString(PrecisionFormat), translation.Y.ToInvariantString(PrecisionFormat), translation.Z.ToInvariantString(PrecisionFormat)).AppendLine();

                                // Each source color factor gives one bracket line after the three
                                // transform lines, which is how ParseFile tells luminaire data
                                // from transforms.
                                if (entity.IsLuminaire)
                                {
                                    foreach (var luminance in entity.SourceColorFactors)
                                    {
                                        // Luminance is multiplied by the square of the world scale
                                        // per axis. For example, a world scale of 2 multiplies
                                        // each component by 4. ParseFile divides this back out.
                                        Vector3 scaledLuminance = luminance.ToVector3() * Scaling.Pow(2.0d);
                                        builder.AppendFormat("[ {0} {1} {2} ] {3}", scaledLuminance.X.ToInvariantString(PrecisionFormat), scaledLuminance.Y.ToInvariantString(PrecisionFormat), scaledLuminance.Z.ToInvariantString(PrecisionFormat), entity.RaytraceDirectIllumination.ToInteger()).AppendLine();
                                    }
                                }
                            }
                        }
                        else
                        {
                            $"HeliosWorld.WriteWorldFile: Failed to write entity file '{entity.FileName}', returning false".Log();
                            // Returning here drops the built text, so the world file is not
                            // written, while entity files written earlier in the loop remain on
                            // disk.
                            return false;
                        }
                    }
                }

                builder.AppendLine("END_FILE");

                // END_FILE marks where ParseFile stops reading and applies the last entity's
                // transform.
                return builder.ToString().WriteToFile(filepath);
            }
            catch (Exception ex)
            {
                ex.Log($"HeliosWorld.WriteWorldFile: Exception writing world file '{filepath}'");
                return false;
            }
        }

        private bool WriteAtributesFile(string filepath)
        {
            if (string.IsNullOrEmpty(filepath))
            {
                "HeliosWorld.WriteAtributesFile: filepath is null or empty, returning false".Log();
                return false;
            }

            try
            {
                if (Materials == null)
                {
                    "HeliosWorld.WriteAtributesFile: Materials collection is null, returning false".Log();
                    return false;
                }

                // The index width is the ceiling of log10 of the material count, e.g. 5 materials
                // give width 1 and 150 give width 3; with no materials the width falls back to 1,
                // since log10 of zero is not a usable length.
                int indexLength = Materials.Count > 0 ? (int)Math.Round(Math.Ceiling(Math.Log10(Materials.Count))) : 1;
                string indexFormat = new string('0', indexLength);
                StringBuilder builder = new StringBuilder();

                // Materials
                builder.AppendLine($"ATTRIBUTES {Name}");
                try
                {
                    // Materials are written in Index order, not dictionary order, so the file
                    // lists them by their own numbering.
                    foreach (var material in Materials.Values.OrderBy(x => x.Index))
                    {
                        if (material == null)
                        {
                            "HeliosWorld.WriteAtributesFile: Skipping null material in collection".Log();
                            continue;
                        }

                        // A material whose strings throw is logged and the loop goes on, so the
                        // file is still written but may lack that entry or keep only part of it.
                        try
                        {
                            builder.AppendLine("COMMENT");
                            builder.AppendLine("COMMENT");
                            builder.AppendLine(material.CommentString(indexFormat));
                            builder.AppendLine(material.AttributeString());
                        }
                        catch (Exception ex)
                        {
                            ex.Log($"HeliosWorld.WriteAtributesFile: Exception writing material at index {material?.Index}");
                        }
                    }
                }
                catch (Exception ex)
                {
                    // An exception outside the per-material block, such as one from ordering the
                    // collection, fails the whole attributes file.
                    ex.Log("HeliosWorld.WriteAtributesFile: Exception iterating materials collection");
                    return false;
                }

                // End of file
                builder.AppendLine("COMMENT");
                builder.AppendLine("COMMENT");
                builder.AppendLine("END_FILE");

                // The file ends with two COMMENT lines and END_FILE, the same pattern that
                // precedes each material entry.
                return builder.ToString().WriteToFile(filepath);
            }
            catch (Exception ex)
            {
                ex.Log($"HeliosWorld.WriteAtributesFile: Exception writing attributes file '{filepath}'");
                return false;
            }
        }

        private bool WritePhotometryFile(string filepath)
        {
            if (string.IsNullOrEmpty(filepath))
            {
                "HeliosWorld.WritePhotometryFile: filepath is null or empty, returning false".Log();
                return false;
            }

            try
            {
                if (Photometry == null)
                {
                    "HeliosWorld.WritePhotometryFile: Photometry collection is null, returning false".Log();
                    return false;
                }

                StringBuilder builder = new StringBuilder();

                // Photometry
                builder.AppendLine("PHOTOMETRICS " + Name);
                try
                {
                    // Entries are listed in Index order, the same ordering used for materials.
                    foreach (var photometry in Photometry.Values.OrderBy(x => x.Index))
                    {
                        if (photometry == null)
                        {
                            "HeliosWorld.WritePhotometryFile: Skipping null photometric file in collection".Log();
                            continue;
                        }

                        try
                        {
                            // Write to builder, depending on photometry file extension, which must be in Helios compatible format, i.e. ies or ldt
                            string extension = (Path.GetExtension(photometry.FileName) ?? "").ToLower();
                            switch (extension)
                            {
                                // Only .ies files add a line, in the form "0 name"; .ldt files and
                                // any other extension add nothing to the index, although
                                // WritePhotometricFiles still writes their data.
                                case ".ies":
                                    builder.AppendFormat("0 {0}", photometry.FileName).AppendLine();
                                    break;
                                case ".ldt":
                                    break;
                            }
                        }
                        catch (Exception ex)
                        {
                            // A failing entry is logged and skipped, and the remaining photometry
                            // is still listed.
                            ex.Log($"HeliosWorld.WritePhotometryFile: Exception processing photometric file '{photometry?.FileName}'");
                        }
                    }
                }
                catch (Exception ex)
                {
                    ex.Log("HeliosWorld.WritePhotometryFile: Exception iterating photometry collection");
                    return false;
                }

                // End of file
                builder.AppendLine("END_FILE");

                // An empty dictionary gives a file with only the header and END_FILE.
                return builder.ToString().WriteToFile(filepath);
            }
            catch (Exception ex)
            {
                ex.Log($"HeliosWorld.WritePhotometryFile: Exception writing photometry file '{filepath}'");
                return false;
            }
        }

        private bool WritePhotometricFiles(string folderpath)
        {
            // Each photometric data file is written under its own file name into the world folder;
            // the first failed write returns false and leaves the rest unwritten.
            foreach (var photometry in Photometry.Values)
            {
                string filepath = Path.Combine(folderpath, photometry.FileName);
                // A combined path longer than 260 characters is cut to its first 259 characters,
                // e.g. a 300-character path keeps characters 0 to 258.
                if (filepath.Length > 260)
                {
                    filepath = filepath.Remove(259);
                }

                if (!photometry.FileData.WriteToFile(filepath))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Instantiates a HeliosWorld object from the specified filepath
        /// </summary>
        /// <param name="filepath">Filepath</param>
        /// <returns></returns>
        public static HeliosWorld ParseFile(string filepath)
        {
            // Read errors from File.ReadAllLines, such as a missing file, are not caught here and
            // reach the caller.
            HeliosWorld heliosWorld = new HeliosWorld();

            var lines = File.ReadAllLines(filepath);
            // lineNum is used only in the error message for a bad WORLD line.
            int lineNum = 0;
            // statement counts every line that is neither a COMMENT nor END_FILE, blank lines
            // included, and selects the header field for the first six such lines.
            int statement = 0;
            // entity and the three transform vectors hold the entity being read; its transform is
            // applied only when the next entity name or END_FILE is reached.
            HeliosEntity entity = null;
            Vector3 entityScaling = null;
            Vector3 entityRotation = null;
            Vector3 entityTranslation = null;
            foreach (string line in lines)
            {
                lineNum += 1;
                string txt = line.Trim();
                // COMMENT lines never advance the statement counter, so they can sit anywhere
                // without shifting the header fields.
                if (txt.StartsWith("COMMENT"))
                {
                    if (txt.Contains("EnvironmentScaling"))
                    {
                        // The text after '=' is handed to the Vector3 string constructor, e.g.
                        // "(2, 2, 2)" from the scaling line written by WriteWorldFile.
                        heliosWorld.Scaling = new Vector3(txt.Split('=')[1]);
                    }

                    if (txt.Contains("EnvironmentRotation"))
                    {
                        heliosWorld.Rotation = new Vector3(txt.Split('=')[1]);
                    }

                    if (txt.Contains("EnvironmentTranslation"))
                    {
                        heliosWorld.Translation = new Vector3(txt.Split('=')[1]);
                    }
                }
                else if (txt.Trim().StartsWith("END_FILE"))
                {
                    // With no entities read there is no pending transform to apply, and reading
                    // stops.
                    if (entity == null)
                    {
                        break;
                    }

                    // The last entity's transform is applied only here, so a file without END_FILE
                    // leaves that entity's transform unset.
                    entity.SetTransform(entityScaling, entityRotation, entityTranslation);
                    break;
                }
                else
                {
                    statement += 1;
                    switch (statement)
                    {
                        case 1:
                            // The first statement is kept as the version text without checking it.
                            heliosWorld.HeliosVersion = txt;
                            break;
                        case 2:
                            if (txt.StartsWith("WORLD"))
                            {
                                heliosWorld.Name = txt.RemoveLeft("WORLD").Trim();
                            }
                            else
                            {
                                // A second statement that does not start with WORLD aborts parsing
                                // with the line number in the message.
                                throw new MalformedLineException($"Could not read line ({lineNum}):  {txt}");
                            }

                            break;
                        case 3:
                            // The third statement is converted with the Visual Basic integer
                            // conversion and cast to RotationMode; non-numeric text throws.
                            heliosWorld.RotationMode = (RotationMode)Conversions.ToInteger(txt);
                            break;
                        case 4:
                            heliosWorld.TextureCount = Conversions.ToInteger(txt);
                            break;
                        case 5:
                            // Only the file names are kept; the materials and photometry files
                            // themselves are not read.
                            heliosWorld.MaterialsFileName = txt.Trim();
                            break;
                        case 6:
                            heliosWorld.PhotometryFileName = txt.Trim();
                            break;
                        default:
                            {
                                // The first three "<" lines after an entity name fill scaling,
                                // rotation and translation in that order, and any further "<"
                                // lines for that entity are ignored.
                                if (txt.StartsWith("<"))
                                {
                                    // The cast to object forces a reference check for null, so any
                                    // overloaded == on Vector3 is not used.
                                    if ((object)entityScaling == null)
                                    {
                                        entityScaling = new Vector3(txt);
                                        // Dividing by the world scaling undoes the multiply done
                                        // when writing, e.g. "< 4 4 4 >" in a world scaled (2, 2,
                                        // 2) gives (2, 2, 2).
                                        entityScaling /= heliosWorld.Scaling;
                                    }
                                    else if ((object)entityRotation == null)
                                    {
                                        entityRotation = new Vector3(txt);
                                        // Subtracting the world rotation undoes the addition done
                                        // when writing, e.g. "< 0 0 120 >" with world rotation (0,
                                        // 0, 90) gives (0, 0, 30).
                                        entityRotation -= heliosWorld.Rotation;
                                    }
                                    else if ((object)entityTranslation == null)
                                    {
                                        entityTranslation = new Vector3(txt);
                                        entityTranslation -= heliosWorld.Translation;
                                    }
                                }
                                else if (txt.StartsWith("["))
                                {
                                    // A bracket line updates the current entity, so it is only
                                    // valid after an entity name line; before any entity, entity
                                    // is still null.
                                    entity.IsLuminaire = true;
                                    // The luminance is divided by the square of the world scaling
                                    // and given an alpha of 1, e.g. "[ 8 8 8 ]" in a world scaled
                                    // by 2 gives 2 per component.
                                    entity.SourceColorFactors.Add(new Color4(new Vector3(txt) / heliosWorld.Scaling.Pow(2.0d), 1d));
                                    // An empty separator array splits on whitespace, and empty
                                    // entries are dropped.
                                    string[] array = txt.Split(new char[0], StringSplitOptions.RemoveEmptyEntries);
                                    if (array.Length > 3)
                                    {
                                        entity.RaytraceDirectIllumination = Conversions.ToInteger(array[3]).ToBoolean();
                                    }
                                }
                                else
                                {
                                    // Any other line names a new entity, so the previous entity's
                                    // collected transform is applied before the vectors are reset.
                                    if (entity != null)
                                    {
                                        entity.SetTransform(entityScaling, entityRotation, entityTranslation);
                                    }

                                    entity = new HeliosEntity();
                                    heliosWorld.Entities.Add(entity);
                                    // The line is stored as the entity file name; the entity file
                                    // itself is not read.
                                    entity.FileName = txt;
                                    entityScaling = null;
                                    entityRotation = null;
                                    entityTranslation = null;
                                }

                                break;
                            }
                    }
                }
            }

            // If no END_FILE line is found, the loop runs to the end of the file and the world is
            // returned with the last entity's transform not applied.
            return heliosWorld;
        }
    }
}
