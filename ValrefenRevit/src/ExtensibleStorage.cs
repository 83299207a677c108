/*
 * Stores plugin data on Revit elements through extensible storage, with one schema per kind of
 * payload and one field per schema. Most payloads travel as text. A setter serializes the object
 * with the data contract serializer, passing the assembly version, compresses the result, puts it
 * in a new Entity and attaches that entity to the element inside a wrapped transaction. A getter
 * reads the field, decompresses it, may patch the text, then deserializes it. Two schemas hold
 * byte arrays instead: one holds a 7z-compressed file and one holds the UTF-8 bytes of a file
 * path. Schemas are looked up or built on first use and cached in static fields shared by every
 * document; DeleteSchemasAndSchemaEntities erases them from a document and clears those caches.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.ExtensibleStorage;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Obsolete.CalcPoints;
using Valrefen.Core.Serialization;
using Valrefen.Revit.Obsolete;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;
using Definition = Valrefen.Core.CalcPoints.Definition;

namespace Valrefen.Revit;

/// <summary>
/// Utility to assist with managing the extensible storage schema and fields.
/// </summary>
[SupportedOSPlatform("windows")]
public sealed class ExtensibleStorage
{
  /// <summary>
  /// The private constructor blocks instantiation. Every member is static, so callers reach this
  /// class only through its schema properties, getters and setters.
  /// </summary>
  private ExtensibleStorage()
  {
  }

  #region CalcPointsDefinition

  /// <summary>
  /// The schema for storing a Definition on an element.
  /// </summary>
  static Schema? _CalcPointsDefinitionSchema;
  /// <summary>
  /// Schema.Lookup finds a registered schema by this GUID in the session. If the GUID changed,
  /// entities already stored under the old GUID would no longer be found by this class.
  /// </summary>
  const string CalcPointsDefinitionSchemaGuid = "4FC5C7FC-0A11-4F8B-9335-8FFDC225FD5F";
  /// <summary>
  /// The schema name is set once, when InitializeSimpleStringSchema builds the schema. A schema
  /// found by GUID keeps the name it was registered with.
  /// </summary>
  const string CalcPointsDefinitionSchemaName = "CalcPointsDefinition";
  /// <summary>
  /// The field name is used both to build the schema and to fetch the field through GetField. If it
  /// changed for a schema that is already registered, GetField would return null, because a
  /// finished schema keeps the fields it was built with.
  /// </summary>
  const string CalcPointsDefinitionFieldName = "CalcPointsDefinition";
  /// <summary>
  /// This text becomes the field's documentation through SetDocumentation. It does not affect how
  /// data is read or written.
  /// </summary>
  const string CalcPointsDefinitionFieldDescription = "Stores a serialized and compressed calc points Definition on a calc points family instance.";
  /// <summary>
  /// The getter and setter below both read this property, so whichever of them runs first in a
  /// session causes the schema to be looked up or built. If creation fails, the initializer
  /// rethrows, so the exception leaves this property and the cache stays null.
  /// </summary>
  public static Schema? CalcPointsDefinitionSchema
  {
    get
    {
      // The schema is built lazily and cached in the static field until the schemas are erased,
      // so every document shares one Schema instance per GUID. This getter pattern repeats for
      // every schema below.
      if (_CalcPointsDefinitionSchema == null)
      {
        // The initializer tries Schema.Lookup before building anything. A schema already
        // registered in the session under this GUID is reused, and a second builder for the same
        // GUID is never attempted.
        _CalcPointsDefinitionSchema = InitializeSimpleStringSchema(new Guid(CalcPointsDefinitionSchemaGuid), CalcPointsDefinitionSchemaName, CalcPointsDefinitionFieldName, CalcPointsDefinitionFieldDescription);
      }
      return _CalcPointsDefinitionSchema;
    }
  }

  /// <summary>
  /// Gets a serialized and compressed calc points Definition from the extensible storage schema on the element.
  /// </summary>
  public static Definition? get_CalcPointsDefinition(Element element)
  {
    // Each guard below logs and returns null. A null result can therefore mean no element, no
    // schema, no field, no stored entity, empty data or data that could not be decoded, and only
    // the log tells these cases apart.
    if (element == null)
    {
      "ExtensibleStorage.get_CalcPointsDefinition: element is null, returning null".Log();
      return null;
    }
    
    // Reading the property here registers the schema in the session on the first call, even when
    // no element carries data for it yet.
    if (CalcPointsDefinitionSchema == null)
    {
      "ExtensibleStorage.get_CalcPointsDefinition: CalcPointsDefinitionSchema is null, returning null".Log();
      return null;
    }
    
    try
    {
      // GetField returns null when the schema registered under this GUID has no field with this
      // name. One example is a schema built earlier from a different field-name constant.
      var field = CalcPointsDefinitionSchema.GetField(CalcPointsDefinitionFieldName);
      if (field == null)
      {
        "ExtensibleStorage.get_CalcPointsDefinition: field is null, returning null".Log();
        return null;
      }
      
      // GetEntity hands back an entity even when the element stores nothing for this schema;
      // IsValid is false in that case. The else branch handles this ordinary "nothing saved" case,
      // not a fault.
      var entity = element.GetEntity(CalcPointsDefinitionSchema);
      if (entity.IsValid())
      {
        // Get<string> matches the string field declared by InitializeSimpleStringSchema. Asking
        // for another type would throw and end in the catch below.
        var content = entity.Get<string>(field);
        // Processing retrieved content
        
        if (string.IsNullOrEmpty(content))
        {
          ($"ExtensibleStorage.get_CalcPointsDefinition: content is null or empty for element {element.Id}, returning null").Log();
          return null;
        }
        
        // Decompression must come before deserialization because the field holds the compressed
        // text written by the setter. The two emptiness checks guard the raw stage and the
        // decompressed stage separately.
        content = CompressionZip.Decompress(content);
        // Content decompressed
        
        if (string.IsNullOrEmpty(content))
        {
          ($"ExtensibleStorage.get_CalcPointsDefinition: decompressed content is null or empty for element {element.Id}, returning null").Log();
          // The read path builds its serializer without setting SerializationMode, although
          // set_CalcPointsDefinition writes with JsonDotNetJson. Working out the format is left to
          // Deserialize, which sees only the content.
          return null;
        }
        
        // Deserializing content

        ValrefenDataContractSerializationObject<Definition> definitionObject = new ValrefenDataContractSerializer<Definition>().Deserialize(content);
        // Deserialization completed
        
        if (definitionObject?.DataObject == null)
        {
          ($"ExtensibleStorage.get_CalcPointsDefinition: deserialization returned null for element {element.Id}").Log();
          // This is reached when Deserialize gives back no wrapper or a wrapper whose DataObject
          // is null. The ?. operator stops a null wrapper from throwing before the check.
          return null;
        }
        // Deserialization successful

        return definitionObject.DataObject;
      }
      else
      {
        ($"ExtensibleStorage.get_CalcPointsDefinition: entity is not valid for element {element.Id}, returning null").Log();
      }
    }
    catch (Exception e)
    {
      // The element cannot be null here because of the first guard. The id is logged so a decode
      // failure can be traced to the element that holds the bad data.
      e.Log($"ExtensibleStorage.get_CalcPointsDefinition: Exception for element {element?.Id}");
      return null;
    }
    // Reached only from the invalid-entity branch, after its log line.
    return null;
  }

  /// <summary>
  /// Stores a serialized and compressed calc points Definition in the extensible storage schema on the element.
  /// </summary>
  public static void set_CalcPointsDefinition(Element element, Definition value)
  {
    // The guards run in order: element first, then its Document, which is needed to open the
    // transaction, then the schema. Each one returns without writing.
    if (element == null)
    {
      "ExtensibleStorage.set_CalcPointsDefinition: element is null".Log();
      return;
    }
    
    // InvokeTransaction receives element.Document in both branches below, so a null document would
    // leave nothing to run the transaction on.
    if (element.Document == null)
    {
      ($"ExtensibleStorage.set_CalcPointsDefinition: element.Document is null for element {element.Id}").Log();
      return;
    }
    
    if (CalcPointsDefinitionSchema == null)
    {
      "ExtensibleStorage.set_CalcPointsDefinition: CalcPointsDefinitionSchema is null".Log();
      return;
    }
    
    try
    {
      // A null value removes the stored entity instead of writing an empty one. DeleteEntity runs
      // inside the wrapped transaction because Revit allows element changes only while a
      // transaction is open.
      if (value == null)
      {
        RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.DeleteEntity(CalcPointsDefinitionSchema), "ExtensibleStorage_DeleteCalcPointsDefinition");
        // Deleted entity
      }
      else
      {
        // Serializing definition

        var valrefenSerializer = new ValrefenDataContractSerializer<Definition>() { SerializationMode = Valrefen.Core.Serialization.Mode.JsonDotNetJson };
        // The serializer is set to JsonDotNetJson, and Serialize receives the running assembly
        // version along with the object. The emptiness check that follows stops an empty result
        // before compression.
        var content = valrefenSerializer.Serialize(AssemblyData.AssemblyVersion, value);        
        // Serialization completed

        if (string.IsNullOrEmpty(content))
        {
          ($"ExtensibleStorage.set_CalcPointsDefinition: serialization returned null or empty for element {element.Id}").Log();
          return;
        }
        
        // Compression runs on the text that was already serialized. Its output is still a string,
        // which matches the string field of this schema.
        content = CompressionZip.Compress(content);
        // Compression completed
        
        if (string.IsNullOrEmpty(content))
        {
          ($"ExtensibleStorage.set_CalcPointsDefinition: compression returned null or empty for element {element.Id}").Log();
          return;
        }

        // A new Entity is built for every write, and SetEntity replaces any entity of this schema
        // that the element already holds. Fields are never merged. The using block disposes the
        // entity after the transaction.
        using (var entity = new Entity(CalcPointsDefinitionSchema))
        {
          // The field is fetched inside the using block, so returning early on a null field still
          // disposes the entity that was just created.
          var field = CalcPointsDefinitionSchema.GetField(CalcPointsDefinitionFieldName);
          if (field == null)
          {
            ($"ExtensibleStorage.set_CalcPointsDefinition: field is null for element {element.Id}").Log();
            return;
          }
          
          // Field retrieved
          entity.Set(field, content);
          // Set field content
          
          RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.SetEntity(entity), "ExtensibleStorage_SetCalcPointsDefinition");
          // Entity set on element
        }
      }
    }
    catch (Exception e)
    {
      // Exceptions from serialization, compression or the transaction are logged with the element
      // id and then swallowed. The method returns void, so the caller gets no sign that the write
      // failed.
      e.Log($"ExtensibleStorage.set_CalcPointsDefinition: Could not store calc points entity on element {element?.Id}");
    }
  }
  #endregion

  #region CalcPointsGroup

  /// <summary>
  /// The schema for storing a group of samples on an element.
  /// </summary>
  static Schema? _CalcPointsSeriesGroupSchema;
  /// <summary>
  /// The series group has its own GUID, which makes it a separate schema. Its entity can sit on the
  /// same element next to the definition entity without replacing it.
  /// </summary>
  const string CalcPointsSeriesGroupSchemaGuid = "008CA0A7-3998-4DE1-A3F5-D917FD4C2166";
  const string CalcPointsSeriesGroupSchemaName = "CalcPointsSeriesGroup";
  const string CalcPointsSeriesGroupFieldName = "CalcPointsSeriesGroup";
  const string CalcPointsSeriesGroupFieldDescription = "Stores a serialized and compressed calc points SeriesGroup on a calc points family instance.";
  /// <summary>
  /// Uses the same lazy, cached lookup-or-build pattern as CalcPointsDefinitionSchema, with the
  /// series group constants.
  /// </summary>
  public static Schema? CalcPointsSeriesGroupSchema
  {
    get
    {
      if (_CalcPointsSeriesGroupSchema == null)
      {
        _CalcPointsSeriesGroupSchema = InitializeSimpleStringSchema(new Guid(CalcPointsSeriesGroupSchemaGuid), CalcPointsSeriesGroupSchemaName, CalcPointsSeriesGroupFieldName, CalcPointsSeriesGroupFieldDescription);
      }
      return _CalcPointsSeriesGroupSchema;
    }
  }

  /// <summary>
  /// Stores a serialized and compressed calc points SeriesGroup in the extensible storage schema on the element.
  /// </summary>
  public static SeriesGroup? get_CalcPointsSeriesGroup(Element element)
  {
    // This is the compact form of the getter, with no logging. Any exception inside the try
    // becomes null: a bad field, undecodable compressed text, a failed deserialization or a null
    // wrapper from Deserialize.
    if (element == null)
      return null;
      
    if (CalcPointsSeriesGroupSchema != null)
    {
      try
      {
        // The field is not null-checked here. Any exception caused by an unusable field is handled
        // by the catch below.
        var field = CalcPointsSeriesGroupSchema.GetField(CalcPointsSeriesGroupFieldName);
        var entity = element.GetEntity(CalcPointsSeriesGroupSchema);
        if (entity.IsValid())
        {
          var content = entity.Get<string>(field);
          // Content is not checked for empty before decompression; whatever Decompress does with
          // it, a failure ends in the catch.
          content = CompressionZip.Decompress(content);
          ValrefenDataContractSerializer<SeriesGroup> valrefenSerializer = new ValrefenDataContractSerializer<SeriesGroup>();
          // DataObject is read directly from the result of Deserialize, so a null wrapper throws
          // here, and the catch below turns that into null.
          return valrefenSerializer.Deserialize(content).DataObject;
        }
      }
      catch (Exception) { return null; }
    }
    // Reached when the schema is null or the element holds no valid entity for it.
    return null;
  }

  /// <summary>
  /// Stores a serialized and compressed calc points SeriesGroup in the extensible storage schema on the element.
  /// </summary>
  public static void set_CalcPointsSeriesGroup(Element element, SeriesGroup? value)
  {
    // The checks run in a different order from set_CalcPointsDefinition: the schema is checked
    // first, and the element inside the try. A null element does nothing and logs nothing.
    if (CalcPointsSeriesGroupSchema != null)
    {
      try
      {
        if (element != null)
        {
          if (value == null)
          {
            // A null SeriesGroup deletes the entity. The transaction name passed to the wrapper
            // differs from the one used for the set, so each operation is labelled on its own.
            RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.DeleteEntity(CalcPointsSeriesGroupSchema), "ExtensibleStorage_DeleteCalcPointsSeriesGroup");
          }
          else
          {
            // The series group is written in JsonDotNetJson mode, the same as the definition.
            var valrefenSerializer = new ValrefenDataContractSerializer<SeriesGroup>() { SerializationMode = Valrefen.Core.Serialization.Mode.JsonDotNetJson };
            var content = valrefenSerializer.Serialize(AssemblyData.AssemblyVersion, value);
            // The serialized and compressed strings are not checked for empty here; whatever
            // Compress returns is written as it is.
            content = CompressionZip.Compress(content);
            using (var entity = new Entity(CalcPointsSeriesGroupSchema))
            {
              var field = CalcPointsSeriesGroupSchema.GetField(CalcPointsSeriesGroupFieldName);
              entity.Set(field, content);
              // SetEntity replaces any earlier series group entity on the element, and it runs
              // only inside the wrapped transaction.
              RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.SetEntity(entity), "ExtensibleStorage_SetCalcPointsSeriesGroup");
            }
          }
        }
      }
      catch (Exception e)
      {
        // The failure is logged with a fixed message that does not include the element id.
        e.Log("Could not store calc points entity on element.");
      }
    }
  }
  #endregion

  #region ResultsGroup

  /// <summary>
  /// The schema for storing a group of RESULTS on ResultsGroup 026A703B-CFA7-4F98-A372-F6511AC6ACD4 element.
  /// </summary>
  static Schema? _CalcPointsResultsGroupSchema;
  /// <summary>
  /// The results group uses its own GUID, which keeps it separate from the definition and series
  /// group entities stored on the same element.
  /// </summary>
  const string CalcPointsResultsGroupSchemaGuid = "508BA701-BF16-4AE8-B578-13F066A0A385";
  const string CalcPointsResultsGroupSchemaName = "CalcPointsResultsGroup";
  const string CalcPointsResultsGroupFieldName = "CalcPointsResultsGroup";
  const string CalcPointsResultsGroupFieldDescription = "Stores a serialized and compressed calc points ResultsGroup on a calc points family instance.";
  /// <summary>
  /// Uses the same lazy, cached lookup-or-build pattern, with the results group constants.
  /// </summary>
  public static Schema? CalcPointsResultsGroupSchema
  {
    get
    {
      if (_CalcPointsResultsGroupSchema == null)
      {
        _CalcPointsResultsGroupSchema = InitializeSimpleStringSchema(new Guid(CalcPointsResultsGroupSchemaGuid), CalcPointsResultsGroupSchemaName, CalcPointsResultsGroupFieldName, CalcPointsResultsGroupFieldDescription);
      }
      return _CalcPointsResultsGroupSchema;
    }
  }

  /// <summary>
  /// Stores a serialized and compressed calc points ResultsGroup in the extensible storage schema on ResultsGroup 026A703B-CFA7-4F98-A372-F6511AC6ACD4 element.
  /// </summary>
  public static ResultGroup? get_CalcPointsResultsGroup(Element element)
  {
    // A null element returns null at once. Everything after this follows the compact getter: read,
    // decompress, deserialize, and null on any exception.
    if (element == null)
      return null;
      
    if (CalcPointsResultsGroupSchema != null)
    {
      try
      {
        var field = CalcPointsResultsGroupSchema.GetField(CalcPointsResultsGroupFieldName);
        var entity = element.GetEntity(CalcPointsResultsGroupSchema);
        if (entity.IsValid())
        {
          var content = entity.Get<string>(field);
          content = CompressionZip.Decompress(content);
          ValrefenDataContractSerializer<ResultGroup> valrefenSerializer = new ValrefenDataContractSerializer<ResultGroup>();
          // The text is deserialized into ResultGroup with a serializer that has no mode set,
          // although the setter below writes in JsonDotNetJson mode.
          return valrefenSerializer.Deserialize(content).DataObject;
        }
      }
      catch (Exception) { return null; }
    }
    return null;
  }

  /// <summary>
  /// Stores a serialized and compressed calc points ResultsGroup in the extensible storage schema on ResultsGroup 026A703B-CFA7-4F98-A372-F6511AC6ACD4 element.
  /// </summary>
  public static void set_CalcPointsResultsGroup(Element element, ResultGroup? value)
  {
    // The schema is checked first and the element inside the try, so a null element is silently
    // ignored.
    if (CalcPointsResultsGroupSchema != null)
    {
      try
      {
        if (element != null)
        {
          if (value == null)
          {
            // A null value removes the results group entity from the element inside its own named
            // transaction.
            RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.DeleteEntity(CalcPointsResultsGroupSchema), "ExtensibleStorage_DeleteCalcPointsResultsGroup");
          }
          else
          {
            // Results groups are written in JsonDotNetJson mode, and the assembly version is
            // passed to Serialize.
            var valrefenSerializer = new ValrefenDataContractSerializer<ResultGroup>() { SerializationMode = Valrefen.Core.Serialization.Mode.JsonDotNetJson };
            var content = valrefenSerializer.Serialize(AssemblyData.AssemblyVersion, value);
            content = CompressionZip.Compress(content);
            using (var entity = new Entity(CalcPointsResultsGroupSchema))
            {
              var field = CalcPointsResultsGroupSchema.GetField(CalcPointsResultsGroupFieldName);
              entity.Set(field, content);
              // A new entity replaces any earlier results group entity on the element.
              RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.SetEntity(entity), "ExtensibleStorage_SetCalcPointsResultsGroup");
            }
          }
        }
      }
      catch (Exception e)
      {
        // Logged with a fixed message that does not include the element id.
        e.Log("Could not store calc points entity on element.");
      }
    }
  }
  #endregion

  #region StatisticsOptions

  /// <summary>
  /// The schema for storing a StatisticsOptions on a Revit instance.
  /// </summary>
  static Schema? _CalcPointsStatisticsOptionsSchema;
  /// <summary>
  /// This GUID gives the statistics options their own schema, independent of the other calc points
  /// payloads.
  /// </summary>
  const string CalcPointsStatisticsOptionsSchemaGuid = "F4E5D9E2-6C2E-4872-BDF9-63729FB5AFDB";
  const string CalcPointsStatisticsOptionsSchemaName = "CalcPointsStatisticsOptions";
  const string CalcPointsStatisticsOptionsFieldName = "CalcPointsStatisticsOptions";
  const string CalcPointsStatisticsOptionsFieldDescription = "Stores a serialized and compressed calc points StatisticsOptions on a calc points family instance.";
  /// <summary>
  /// Uses the same lazy, cached lookup-or-build pattern, with the statistics options constants.
  /// </summary>
  public static Schema? CalcPointsStatisticsOptionsSchema
  {
    get
    {
      if (_CalcPointsStatisticsOptionsSchema == null)
      {
        _CalcPointsStatisticsOptionsSchema = InitializeSimpleStringSchema(new Guid(CalcPointsStatisticsOptionsSchemaGuid), CalcPointsStatisticsOptionsSchemaName, CalcPointsStatisticsOptionsFieldName, CalcPointsStatisticsOptionsFieldDescription);
      }
      return _CalcPointsStatisticsOptionsSchema;
    }
  }

  /// <summary>
  /// Stores a serialized and compressed calc points StatisticsOptions in the extensible storage schema on the element.
  /// </summary>
  public static StatisticsOptions? get_CalcPointsStatisticsOptions(Element element)
  {
    // The compact getter: null for a null element, a null schema, an invalid entity or any
    // exception during the read.
    if (element == null)
      return null;

    if (CalcPointsStatisticsOptionsSchema != null)
    {
      try
      {
        var field = CalcPointsStatisticsOptionsSchema.GetField(CalcPointsStatisticsOptionsFieldName);
        var entity = element.GetEntity(CalcPointsStatisticsOptionsSchema);
        if (entity.IsValid())
        {
          var content = entity.Get<string>(field);
          content = CompressionZip.Decompress(content);
          ValrefenDataContractSerializer<StatisticsOptions> valrefenSerializer = new ValrefenDataContractSerializer<StatisticsOptions>();
          // A null wrapper from Deserialize throws when DataObject is read, and the catch turns
          // that into null.
          return valrefenSerializer.Deserialize(content).DataObject;
        }
      }
      catch (Exception) { return null; }
    }
    return null;
  }

  /// <summary>
  /// Stores a serialized and compressed calc points StatisticsOptions in the extensible storage schema on the element.
  /// </summary>
  public static void set_CalcPointsStatisticsOptions(Element element, StatisticsOptions? value)
  {
    // A null element does nothing. Because the element is checked inside the schema check, a null
    // schema also skips the element check.
    if (CalcPointsStatisticsOptionsSchema != null)
    {
      try
      {
        if (element != null)
        {
          if (value == null)
          {
            // A null StatisticsOptions deletes the entity in a transaction named for this schema.
            RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.DeleteEntity(CalcPointsStatisticsOptionsSchema), "ExtensibleStorage_DeleteCalcPointsStatisticsOptions");
          }
          else
          {
            // Written in JsonDotNetJson mode, like the other calc points payloads except the
            // obsolete entity.
            var valrefenSerializer = new ValrefenDataContractSerializer<StatisticsOptions>() { SerializationMode = Valrefen.Core.Serialization.Mode.JsonDotNetJson };
            var content = valrefenSerializer.Serialize(AssemblyData.AssemblyVersion, value);
            content = CompressionZip.Compress(content);
            using (var entity = new Entity(CalcPointsStatisticsOptionsSchema))
            {
              var field = CalcPointsStatisticsOptionsSchema.GetField(CalcPointsStatisticsOptionsFieldName);
              entity.Set(field, content);
              // The new entity replaces any earlier statistics options entity on the element.
              RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.SetEntity(entity), "ExtensibleStorage_SetCalcPointsStatisticsOptions");
            }
          }
        }
      }
      catch (Exception e)
      {
        e.Log("Could not store calc points entity on element.");
      }
    }
  }
  #endregion

  #region CalcPointsEntities_Obsolete

  /// <summary>
  /// The schema for storing a CalcPointsEntity on a Revit instance.
  /// Note that this schema and its methods are deprecated, but still included here for compatibility with a few older models.
  /// </summary>
  static Schema? _CalcPointsEntitySchema_Obsolete;
  /// <summary>
  /// The GUID of the older calc points entity schema. It has to stay the same so that elements
  /// already holding data under it can still be read.
  /// </summary>
  const string CalcPointsEntitySchemaGuid_Obsolete = "6BF48A4B-5F74-4FD1-A7D0-24060FBEC1B5";
  const string CalcPointsEntitySchemaName_Obsolete = "CalcPointsEntity";
  const string CalcPointsEntityFieldName_Obsolete = "CalcPointsEntity";
  const string CalcPointsEntityFieldDescription_Obsolete = "Stores a serialized and compressed calc points entity on a calc points family instance.";
  /// <summary>
  /// Uses the same lazy, cached lookup-or-build pattern. The schema is still built when absent, so
  /// reading from a document that never used it registers it in the session.
  /// </summary>
  public static Schema? CalcPointsEntitySchema_Obsolete
  {
    get
    {
      if (_CalcPointsEntitySchema_Obsolete == null)
      {
        _CalcPointsEntitySchema_Obsolete = InitializeSimpleStringSchema(new Guid(CalcPointsEntitySchemaGuid_Obsolete), CalcPointsEntitySchemaName_Obsolete, CalcPointsEntityFieldName_Obsolete, CalcPointsEntityFieldDescription_Obsolete);
      }
      return _CalcPointsEntitySchema_Obsolete;
    }
  }

  /// <summary>
  /// Stores a serialized and compressed calc points definition in the extensible storage schema on the element.
  /// Note that this schema and its methods are deprecated, but still included here for compatibility with a few older models.
  /// </summary>
  public static ICalcPointsEntity? get_CalcPointsEntity_Obsolete(Element element)
  {
    // The compact getter for the older interface-typed payload: null on a null element, no entity,
    // or any exception.
    if (element == null)
      return null;
      
    if (CalcPointsEntitySchema_Obsolete != null)
    {
      try
      {
        var field = CalcPointsEntitySchema_Obsolete.GetField(CalcPointsEntityFieldName_Obsolete);
        var entity = element.GetEntity(CalcPointsEntitySchema_Obsolete);
        if (entity.IsValid())
        {
          var content = entity.Get<string>(field);
          content = CompressionZip.Decompress(content);
          // KnownTypes lists the concrete classes that may stand behind the ICalcPointsEntity
          // interface, which a data contract serializer needs in order to resolve polymorphic
          // content. Content that holds any other implementation is not covered by this list.
          ValrefenDataContractSerializer<ICalcPointsEntity> valrefenSerializer = new ValrefenDataContractSerializer<ICalcPointsEntity>() { KnownTypes = { typeof(PlanarCalcPointGrid), typeof(ProxyCalcPointGrid) } };
          return valrefenSerializer.Deserialize(content).DataObject;
        }
      }
      catch (Exception) { return null; }
    }
    return null;
  }

  /// <summary>
  /// Stores a serialized and compressed calc points definition in the extensible storage schema on the element.
  /// Note that this schema and its methods are deprecated, but still included here for compatibility with a few older models.
  /// </summary>
  public static void set_CalcPointsEntity_Obsolete(Element element, ICalcPointsEntity? value)
  {      
    if (CalcPointsEntitySchema_Obsolete != null)
    {
      try
      {
        if (element != null)
        {
          if (value == null)
          {
            // A null value deletes the obsolete entity. The transaction name passed here does not
            // follow the naming used by the other setters.
            RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.DeleteEntity(CalcPointsEntitySchema_Obsolete), "ExtensibleStorage_DeleteDefaultCalcPoints");
          }
          else
          {
            // The same known types as the getter are registered, and no SerializationMode is set,
            // so this payload is written in the serializer's default mode, unlike the newer calc
            // points setters.
            var valrefenSerializer = new ValrefenDataContractSerializer<ICalcPointsEntity>() { KnownTypes = { typeof(PlanarCalcPointGrid), typeof(ProxyCalcPointGrid) } };
            var content = valrefenSerializer.Serialize(AssemblyData.AssemblyVersion, value);
            content = CompressionZip.Compress(content);
            using (var entity = new Entity(CalcPointsEntitySchema_Obsolete))
            {
              var field = CalcPointsEntitySchema_Obsolete.GetField(CalcPointsEntityFieldName_Obsolete);
              entity.Set(field, content);
              // The new entity replaces any earlier obsolete entity on the element.
              RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.SetEntity(entity), "ExtensibleStorage_SetDefaultCalcPoints");
            }
          }
        }
      }
      catch (Exception e)
      {
        e.Log("Could not store calc points entity on element.");
      }
    }
  }
  #endregion

  #region MaterialMap

  /// <summary>
  /// The schema for storing a MaterialMap on a Revit instance.
  /// </summary>
  static Schema? _MaterialMapSchema;
  /// <summary>
  /// The material map has its own GUID. The schema name and field name both use the
  /// "MaterialMapEntity" text, which is what ends up persisted.
  /// </summary>
  const string MaterialMapSchemaGuid = "EB4A039D-2AF9-4C3D-B6F1-E95D7BFC538E";
  const string MaterialMapSchemaName = "MaterialMapEntity";
  const string MaterialMapFieldName = "MaterialMapEntity";
  const string MaterialMapFieldDescription = "Stores serialized and compressed material map entities on the project information or linked model instances.";
  /// <summary>
  /// Uses the same lazy, cached lookup-or-build pattern, with the material map constants.
  /// </summary>
  public static Schema? MaterialMapSchema
  {
    get
    {
      if (_MaterialMapSchema == null)
      {
        _MaterialMapSchema = InitializeSimpleStringSchema(new Guid(MaterialMapSchemaGuid), MaterialMapSchemaName, MaterialMapFieldName, MaterialMapFieldDescription);
      }
      return _MaterialMapSchema;
    }
  }

  /// <summary>
  /// Stores a serialized and compressed MaterialMap in the extensible storage schema on the element.
  /// </summary>
  public static MaterialMap? get_MaterialMap(Element element, bool repairMap = false)
  {
    // repairMap defaults to false, so callers have to ask for the text patching below. The guards
    // and logging follow the same sequence as get_CalcPointsDefinition.
    if (element == null)
    {
      "ExtensibleStorage.get_MaterialMap: element is null, returning null".Log();
      return null;
    }
    
    if (MaterialMapSchema == null)
    {
      "ExtensibleStorage.get_MaterialMap: MaterialMapSchema is null, returning null".Log();
      return null;
    }
    
    try
    {
      // A null field is caught and logged here, before GetEntity is called.
      var field = MaterialMapSchema.GetField(MaterialMapFieldName);
      if (field == null)
      {
        "ExtensibleStorage.get_MaterialMap: field is null, returning null".Log();
        return null;
      }
      
      var entity = element.GetEntity(MaterialMapSchema);
      // An invalid entity falls to the else branch, which logs and then reaches the final return
      // null.
      if (entity.IsValid())
      {
        var content = entity.Get<string>(field);
        // Processing retrieved content
        
        if (string.IsNullOrEmpty(content))
        {
          ($"ExtensibleStorage.get_MaterialMap: content is null or empty for element {element.Id}, returning null").Log();
          return null;
        }
        
        // Decompression comes first because the text patches below operate on the plain serialized
        // text, not on the compressed form.
        content = CompressionZip.Decompress(content);
        // Content decompressed
        
        if (string.IsNullOrEmpty(content))
        {
          ($"ExtensibleStorage.get_MaterialMap: decompressed content is null or empty for element {element.Id}, returning null").Log();
          return null;
        }
        
        // There was an error in the schema... Correct the error
        if (repairMap) 
        {
          // The first replacement turns an opening DataObject tag that declares the d2p1 prefix,
          // together with its d2p1:Materials child, into plain unprefixed tags. The second
          // replacement does the same for the closing Materials tag. Both must run before the
          // general prefix removal, because once every "d2p1:" was gone the first pattern would no
          // longer match and the xmlns declaration would remain.
          content = content.Replace(@"<DataObject xmlns:d2p1=""Valrefen.Materials""><d2p1:Materials>", @"<DataObject><Materials>");
          content = content.Replace(@"</d2p1:Materials>", @"</Materials>");
          
          // Removes every remaining "d2p1:" prefix in the text. For example,
          // "<d2p1:Name>x</d2p1:Name>" becomes "<Name>x</Name>". String.Replace leaves unmatched
          // text unchanged, so patching content that has no d2p1 prefix changes nothing.
          content = content.Replace(@"d2p1:", @"");
        }
        
        // Deserializing content

        ValrefenDataContractSerializationObject<MaterialMap> materialMapObject = new ValrefenDataContractSerializer<MaterialMap>().Deserialize(content);
        // Deserialization completed
        
        if (materialMapObject?.DataObject == null)
        {
          ($"ExtensibleStorage.get_MaterialMap: deserialization returned null for element {element.Id}").Log();
          // Reached when Deserialize gives back no wrapper or no DataObject for the patched or
          // unpatched text.
          return null;
        }
        // Deserialization successful

        return materialMapObject.DataObject;
      }
      else
      {
        ($"ExtensibleStorage.get_MaterialMap: entity is not valid for element {element.Id}, returning null").Log();
      }
    }
    catch (Exception e)
    {
      // The element cannot be null here because of the first guard. The id in the log points to
      // the element whose stored map failed to decode.
      e.Log($"ExtensibleStorage.get_MaterialMap: Exception for element {element?.Id}");
      return null;
    }
    return null;
  }

  /// <summary>
  /// Stores a serialized and compressed MaterialMap in the extensible storage schema on the element.
  /// </summary>
  public static void set_MaterialMap(Element element, bool repairMap = false, MaterialMap? value = null)
  {
    // value defaults to null, and a null value deletes the entity. A call that passes only the
    // element therefore erases the stored material map.
    if (element == null)
    {
      "ExtensibleStorage.set_MaterialMap: element is null".Log();
      return;
    }
    
    // The Document supplies the transaction for both the delete and the set branches, so without
    // it the method stops early.
    if (element.Document == null)
    {
      ($"ExtensibleStorage.set_MaterialMap: element.Document is null for element {element.Id}").Log();
      return;
    }
    
    if (MaterialMapSchema == null)
    {
      "ExtensibleStorage.set_MaterialMap: MaterialMapSchema is null".Log();
      return;
    }
    
    try
    {
      if (value == null)
      {
        // Deletes the material map entity inside a wrapped transaction, because Revit rejects
        // element changes made outside one.
        RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.DeleteEntity(MaterialMapSchema), "ExtensibleStorage_DeleteMaterialMap");
        // Deleted entity
      }
      else
      {
        // Serializing definition

        var valrefenSerializer = new ValrefenDataContractSerializer<MaterialMap>();
        // No SerializationMode is set, so the map is written in the serializer's default mode. The
        // getter's text patches target content in that form.
        var content = valrefenSerializer.Serialize(AssemblyData.AssemblyVersion, value);        
        // Serialization completed

        if (string.IsNullOrEmpty(content))
        {
          ($"ExtensibleStorage.set_MaterialMap: serialization returned null or empty for element {element.Id}").Log();
          return;
        }
        
        // The compressed text is checked for empty separately from the serialized text, so the log
        // says which stage produced nothing.
        content = CompressionZip.Compress(content);
        // Compression completed
        
        if (string.IsNullOrEmpty(content))
        {
          ($"ExtensibleStorage.set_MaterialMap: compression returned null or empty for element {element.Id}").Log();
          return;
        }

        // A new entity replaces any material map already stored on the element; the using block
        // disposes it even on the early field-null return.
        using (var entity = new Entity(MaterialMapSchema))
        {
          var field = MaterialMapSchema.GetField(MaterialMapFieldName);
          if (field == null)
          {
            ($"ExtensibleStorage.set_MaterialMap: field is null for element {element.Id}").Log();
            return;
          }
          
          // Field retrieved
          entity.Set(field, content);
          // Set field content
          
          RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.SetEntity(entity), "ExtensibleStorage_SetMaterialMap");
          // Entity set on element
        }
      }
    }
    catch (Exception e)
    {
      // Exceptions are logged with the element id and swallowed, and nothing is returned to the
      // caller.
      e.Log($"ExtensibleStorage.set_MaterialMap: Could not store material map entity on element {element?.Id}");
    }
  }
  #endregion

  #region CategoryMaterialMap

  /// <summary>
  /// The schema for storing a CategoryMaterialMap on a Revit instance.
  /// </summary>
  static Schema? _CategoryMaterialMapSchema;
  /// <summary>
  /// The category material map has its own GUID, separate from the plain material map, so both can
  /// be stored on one element.
  /// </summary>
  const string CategoryMaterialMapSchemaGuid = "34D25836-1932-4ED4-ADB6-7B3A6253AD57";
  const string CategoryMaterialMapSchemaName = "CategoryMaterialMapEntity";
  const string CategoryMaterialMapFieldName = "CategoryMaterialMapEntity";
  const string CategoryMaterialMapFieldDescription = "Stores serialized and compressed material map entities on the project information or linked model instances.";
  /// <summary>
  /// Uses the same lazy, cached lookup-or-build pattern, with the category material map constants.
  /// </summary>
  public static Schema? CategoryMaterialMapSchema
  {
    get
    {
      if (_CategoryMaterialMapSchema == null)
      {
        _CategoryMaterialMapSchema = InitializeSimpleStringSchema(new Guid(CategoryMaterialMapSchemaGuid), CategoryMaterialMapSchemaName, CategoryMaterialMapFieldName, CategoryMaterialMapFieldDescription);
      }
      return _CategoryMaterialMapSchema;
    }
  }

  /// <summary>
  /// Stores a serialized and compressed CategoryMaterialMap in the extensible storage schema on the element.
  /// </summary>
  public static CategoryMaterialMap? get_CategoryMaterialMap(Element element, bool repairMap = false)
  {
    // The compact getter with the same opt-in repairMap flag as get_MaterialMap. It returns null
    // without logging on any failure.
    if (element == null)
      return null;
      
    if (CategoryMaterialMapSchema != null)
    {
      try
      {
        var field = CategoryMaterialMapSchema.GetField(CategoryMaterialMapFieldName);
        var entity = element.GetEntity(CategoryMaterialMapSchema);
        if (entity.IsValid())
        {
          var content = entity.Get<string>(field);
          // When repairMap is true and Decompress gives null, the Replace call below throws, and
          // the catch turns that into null.
          content = CompressionZip.Decompress(content);
          // There was an error in the schema... Correct the error
          if (repairMap)
          {
            // Applies the same three replacements as get_MaterialMap, in the same order, after
            // decompression and before deserialization, so the category map text is patched the
            // same way.
            content = content.Replace(@"<DataObject xmlns:d2p1=""Valrefen.Materials""><d2p1:Materials>", @"<DataObject><Materials>");
            content = content.Replace(@"</d2p1:Materials>", @"</Materials>");

            content = content.Replace(@"d2p1:", @"");
          }

          ValrefenDataContractSerializer<CategoryMaterialMap> valrefenSerializer = new ValrefenDataContractSerializer<CategoryMaterialMap>();

          // A null wrapper from Deserialize throws on DataObject and comes back as null through
          // the catch.
          return valrefenSerializer.Deserialize(content).DataObject;
        }
      }
      catch (Exception) { return null; }
    }
    return null;
  }

  /// <summary>
  /// Stores a serialized and compressed CategoryMaterialMap in the extensible storage schema on the element.
  /// </summary>
  public static void set_CategoryMaterialMap(Element element, bool repairMap = false, CategoryMaterialMap? value = null)
  {
    // value defaults to null, so calling this with only the element deletes the stored category
    // map. A null element or schema does nothing.
    if (CategoryMaterialMapSchema != null)
    {
      try
      {
        if (element != null)
        {
          if (value == null)
          {
            RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.DeleteEntity(CategoryMaterialMapSchema), "ExtensibleStorage_DeleteCategoryMaterialMap");
          }
          else
          {
            // Written in the serializer's default mode, like the plain material map.
            var valrefenSerializer = new ValrefenDataContractSerializer<CategoryMaterialMap>();
            var content = valrefenSerializer.Serialize(AssemblyData.AssemblyVersion, value);
            content = CompressionZip.Compress(content);
            using (var entity = new Entity(CategoryMaterialMapSchema))
            {
              var field = CategoryMaterialMapSchema.GetField(CategoryMaterialMapFieldName);
              entity.Set(field, content);
              // The new entity replaces any earlier category map entity, in a transaction named
              // for this schema.
              RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.SetEntity(entity), "ExtensibleStorage_SetCategoryMaterialMap");
            }
          }
        }
      }
      catch (Exception e)
      {
        // Logged with a fixed message that does not include the element id.
        e.Log("Could not store material map entity on element.");
      }
    }
  }
  #endregion

  #region ProjectVersionEntity

  /// <summary>
  /// The schema for storing a ProjectVersion on a Revit instance.
  /// </summary>
  static Schema? _ProjectVersionSchema;
  /// <summary>
  /// The project version has its own GUID and its own schema.
  /// </summary>
  const string ProjectVersionSchemaGuid = "303FC4DB-667E-440A-BE62-320DFA91C14C";
  const string ProjectVersionSchemaName = "ProjectVersionEntity";
  const string ProjectVersionFieldName = "ProjectVersionEntity";
  const string ProjectVersionFieldDescription = "Stores serialized and compressed project version information.";
  /// <summary>
  /// Uses the same lazy, cached lookup-or-build pattern, with the project version constants.
  /// </summary>
  public static Schema? ProjectVersionSchema
  {
    get
    {
      if (_ProjectVersionSchema == null)
      {
        _ProjectVersionSchema = InitializeSimpleStringSchema(new Guid(ProjectVersionSchemaGuid), ProjectVersionSchemaName, ProjectVersionFieldName, ProjectVersionFieldDescription);
      }
      return _ProjectVersionSchema;
    }
  }

  /// <summary>
  /// Stores a serialized and compressed ProjectVersion in the extensible storage schema on the element.
  /// </summary>
  public static ElumToolsVersionInfo? get_ProjectVersion(Element element)
  {
    // The compact getter for the version info: null on a null element, no entity, or any
    // exception.
    if (element == null)
      return null;
      
    if (ProjectVersionSchema != null)
    {
      try
      {
        var field = ProjectVersionSchema.GetField(ProjectVersionFieldName);
        var entity = element.GetEntity(ProjectVersionSchema);
        if (entity.IsValid())
        {
          var content = entity.Get<string>(field);
          content = CompressionZip.Decompress(content);
          // Version info is read with a serializer that has no mode set, matching the setter,
          // which also sets none.
          ValrefenDataContractSerializer<ElumToolsVersionInfo> valrefenSerializer = new ValrefenDataContractSerializer<ElumToolsVersionInfo>();
          return valrefenSerializer.Deserialize(content).DataObject;
        }
      }
      catch (Exception) { return null; }
    }
    return null;
  }

  /// <summary>
  /// Stores a serialized and compressed ProjectVersion in the extensible storage schema on the element.
  /// </summary>
  public static void set_ProjectVersion(Element element, ElumToolsVersionInfo? value)
  {
    if (ProjectVersionSchema != null)
    {
      try
      {
        if (element != null)
        {
          // A null value deletes the version entity instead of storing an empty one.
          if (value == null)
          {
            RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.DeleteEntity(ProjectVersionSchema), "ExtensibleStorage_DeleteProjectVersion");
          }
          else
          {
            // Written in the serializer's default mode, with the assembly version passed to
            // Serialize.
            var valrefenSerializer = new ValrefenDataContractSerializer<ElumToolsVersionInfo>();
            var content = valrefenSerializer.Serialize(AssemblyData.AssemblyVersion, value);
            content = CompressionZip.Compress(content);
            using (var entity = new Entity(ProjectVersionSchema))
            {
              var field = ProjectVersionSchema.GetField(ProjectVersionFieldName);
              entity.Set(field, content);
              // The new entity replaces any earlier version entity on the element.
              RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.SetEntity(entity), "ExtensibleStorage_SetProjectVersion");
            }
          }
        }
      }
      catch (Exception e)
      {
        // Failures are logged and swallowed, so a caller cannot tell whether the version was
        // stored.
        e.Log("Could not store project Version entity on element.");
      }
    }
  }
  #endregion

  #region ProjectSettingsEntity

  /// <summary>
  /// The schema for storing ProjectSettings on a Revit instance.
  /// </summary>
  static Schema? _ProjectSettingsSchema;
  /// <summary>
  /// Project settings have their own GUID and schema, separate from the version and dependency
  /// data.
  /// </summary>
  const string ProjectSettingsSchemaGuid = "970FA2E4-EB4C-4A6F-93D6-6B0663B59DDD";
  const string ProjectSettingsSchemaName = "ProjectSettingsEntity";
  const string ProjectSettingsFieldName = "ProjectSettingsEntity";
  const string ProjectSettingsFieldDescription = "Stores serialized and compressed project settings information on the project information instance.";
  /// <summary>
  /// Uses the same lazy, cached lookup-or-build pattern, with the project settings constants.
  /// </summary>
  public static Schema? ProjectSettingsSchema
  {
    get
    {
      if (_ProjectSettingsSchema == null)
      {
        _ProjectSettingsSchema = InitializeSimpleStringSchema(new Guid(ProjectSettingsSchemaGuid), ProjectSettingsSchemaName, ProjectSettingsFieldName, ProjectSettingsFieldDescription);
      }
      return _ProjectSettingsSchema;
    }
  }

  /// <summary>
  /// Stores a serialized and compressed ProjectSettings in the extensible storage schema on the element.
  /// </summary>
  public static ProjectSettings? get_ProjectSettings(Element element)
  {
    // Follows the logged sequence of get_CalcPointsDefinition: each guard logs its reason and
    // returns null.
    if (element == null)
    {
      "ExtensibleStorage.get_ProjectSettings: element is null, returning null".Log();
      return null;
    }
    
    if (ProjectSettingsSchema == null)
    {
      "ExtensibleStorage.get_ProjectSettings: ProjectSettingsSchema is null, returning null".Log();
      return null;
    }
    
    try
    {
      // A null field is caught before GetEntity is called, so it is logged rather than surfacing
      // as an exception.
      var field = ProjectSettingsSchema.GetField(ProjectSettingsFieldName);
      if (field == null)
      {
        "ExtensibleStorage.get_ProjectSettings: field is null, returning null".Log();
        return null;
      }
      
      var entity = element.GetEntity(ProjectSettingsSchema);
      // An invalid entity means nothing is stored for this schema on the element; the else branch
      // logs it.
      if (entity.IsValid())
      {
        var content = entity.Get<string>(field);
        // Processing retrieved content
        
        if (string.IsNullOrEmpty(content))
        {
          ($"ExtensibleStorage.get_ProjectSettings: content is null or empty for element {element.Id}, returning null").Log();
          return null;
        }
        
        // Decompression comes before the empty check on the decoded text, which is logged
        // separately from the check on the raw field.
        content = CompressionZip.Decompress(content);
        // Content decompressed
        
        if (string.IsNullOrEmpty(content))
        {
          ($"ExtensibleStorage.get_ProjectSettings: decompressed content is null or empty for element {element.Id}, returning null").Log();
          return null;
        }
        
        // Deserializing content

        ValrefenDataContractSerializationObject<ProjectSettings> projectSettingsObject = new ValrefenDataContractSerializer<ProjectSettings>().Deserialize(content);
        // Deserialization completed
        
        if (projectSettingsObject?.DataObject == null)
        {
          ($"ExtensibleStorage.get_ProjectSettings: deserialization returned null for element {element.Id}").Log();
          // Reached when deserialization yields no wrapper or no DataObject.
          return null;
        }
        // Deserialization successful

        return projectSettingsObject.DataObject;
      }
      else
      {
        ($"ExtensibleStorage.get_ProjectSettings: entity is not valid for element {element.Id}, returning null").Log();
      }
    }
    catch (Exception e)
    {
      // The id is logged so a failed settings read can be traced to its element.
      e.Log($"ExtensibleStorage.get_ProjectSettings: Exception for element {element?.Id}");
      return null;
    }
    // Reached only after the invalid-entity log.
    return null;
  }

  /// <summary>
  /// Stores a serialized and compressed ProjectSettings in the extensible storage schema on the element.
  /// </summary>
  public static void set_ProjectSettings(Element element, ProjectSettings? value)
  {
    // Guards run in order: element, Document, then schema. Each logs and returns without writing.
    if (element == null)
    {
      "ExtensibleStorage.set_ProjectSettings: element is null".Log();
      return;
    }
    
    if (element.Document == null)
    {
      ($"ExtensibleStorage.set_ProjectSettings: element.Document is null for element {element.Id}").Log();
      return;
    }
    
    if (ProjectSettingsSchema == null)
    {
      "ExtensibleStorage.set_ProjectSettings: ProjectSettingsSchema is null".Log();
      return;
    }
    
    try
    {
      if (value == null)
      {
        // A null value removes the settings entity inside its own named transaction.
        RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.DeleteEntity(ProjectSettingsSchema), "ExtensibleStorage_DeleteProjectSettings");
        // Deleted entity
      }
      else
      {
        // Serializing ProjectSettings

        var valrefenSerializer = new ValrefenDataContractSerializer<ProjectSettings>();
        // Written in the serializer's default mode, not in JsonDotNetJson mode.
        var content = valrefenSerializer.Serialize(AssemblyData.AssemblyVersion, value);        
        // Serialization completed

        if (string.IsNullOrEmpty(content))
        {
          ($"ExtensibleStorage.set_ProjectSettings: serialization returned null or empty for element {element.Id}").Log();
          return;
        }
        
        // The compressed result is checked for empty separately, so the log tells a compression
        // problem apart from a serialization problem.
        content = CompressionZip.Compress(content);
        // Compression completed
        
        if (string.IsNullOrEmpty(content))
        {
          ($"ExtensibleStorage.set_ProjectSettings: compression returned null or empty for element {element.Id}").Log();
          return;
        }

        // A new entity replaces any earlier settings entity; the using block disposes it on every
        // path.
        using (var entity = new Entity(ProjectSettingsSchema))
        {
          var field = ProjectSettingsSchema.GetField(ProjectSettingsFieldName);
          if (field == null)
          {
            ($"ExtensibleStorage.set_ProjectSettings: field is null for element {element.Id}").Log();
            return;
          }
          
          // Field retrieved
          entity.Set(field, content);
          // Set field content
          
          RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.SetEntity(entity), "ExtensibleStorage_SetProjectSettings");
          // Entity set on element
        }
      }
    }
    catch (Exception e)
    {
      // Exceptions are logged with the element id and swallowed.
      e.Log($"ExtensibleStorage.set_ProjectSettings: Could not store project settings entity on element {element?.Id}");
    }
  }
  #endregion

  #region CalculationDependenciesEntity

  /// <summary>
  /// The schema for storing CalculationDependencies on a Revit instance.
  /// </summary>
  static Schema? _CalculationDependenciesSchema;
  /// <summary>
  /// Calculation dependencies have their own GUID and schema.
  /// </summary>
  const string CalculationDependenciesSchemaGuid = "25171BCF-6550-4434-ABB2-4A41B49078E4";
  const string CalculationDependenciesSchemaName = "CalculationDependenciesEntity";
  const string CalculationDependenciesFieldName = "CalculationDependenciesEntity";
  const string CalculationDependenciesFieldDescription = "Stores serialized and compressed calculation dependency information on the project information instance.";
  /// <summary>
  /// Uses the same lazy, cached lookup-or-build pattern, with the calculation dependencies
  /// constants.
  /// </summary>
  public static Schema? CalculationDependenciesSchema
  {
    get
    {
      if (_CalculationDependenciesSchema == null)
      {
        _CalculationDependenciesSchema = InitializeSimpleStringSchema(new Guid(CalculationDependenciesSchemaGuid), CalculationDependenciesSchemaName, CalculationDependenciesFieldName, CalculationDependenciesFieldDescription);
      }
      return _CalculationDependenciesSchema;
    }
  }

  /// <summary>
  /// Gets a serialized and compressed ProjectCalculationDependencies from the extensible storage schema on the element.
  /// </summary>
  public static ProjectCalculationDependencies? get_CalculationDependencies(Element element)
  {
    // The compact getter: null on a null element, no entity, or any exception, with nothing
    // logged.
    if (element == null)
      return null;

    if (CalculationDependenciesSchema != null)
    {
      try
      {
        var field = CalculationDependenciesSchema.GetField(CalculationDependenciesFieldName);
        var entity = element.GetEntity(CalculationDependenciesSchema);
        if (entity.IsValid())
        {
          var content = entity.Get<string>(field);
          content = CompressionZip.Decompress(content);
          ValrefenDataContractSerializer<ProjectCalculationDependencies> valrefenSerializer = new ValrefenDataContractSerializer<ProjectCalculationDependencies>();
          // A null wrapper from Deserialize throws on DataObject and is returned as null through
          // the catch.
          return valrefenSerializer.Deserialize(content).DataObject;
        }
      }
      catch (Exception) { return null; }
    }
    return null;
  }

  /// <summary>
  /// Stores a serialized and compressed ProjectCalculationDependencies in the extensible storage schema on the element.
  /// </summary>
  public static void set_CalculationDependencies(Element element, ProjectCalculationDependencies? value)
  {
    // A null element or schema makes this a silent no-op.
    if (CalculationDependenciesSchema != null)
    {
      try
      {
        if (element != null)
        {
          if (value == null)
          {
            // A null value deletes the dependencies entity.
            RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.DeleteEntity(CalculationDependenciesSchema), "ExtensibleStorage_DeleteCalculationDependencies");
          }
          else
          {
            // Written in the serializer's default mode.
            var valrefenSerializer = new ValrefenDataContractSerializer<ProjectCalculationDependencies>();
            var content = valrefenSerializer.Serialize(AssemblyData.AssemblyVersion, value);
            content = CompressionZip.Compress(content);
            using (var entity = new Entity(CalculationDependenciesSchema))
            {
              var field = CalculationDependenciesSchema.GetField(CalculationDependenciesFieldName);
              entity.Set(field, content);
              // The new entity replaces any earlier dependencies entity on the element.
              RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.SetEntity(entity), "ExtensibleStorage_SetCalculationDependencies");
            }
          }
        }
      }
      catch (Exception e)
      {
        e.Log("Could not store calculation dependency entity on element.");
      }
    }
  }
  #endregion


  #region CalculationInfoEntity

  /// <summary>
  /// The schema for storing CalculationInfo on a Revit instance.
  /// </summary>
  static Schema? _CalculationInfoSchema;
  /// <summary>
  /// Calculation info has its own GUID and schema.
  /// </summary>
  const string CalculationInfoSchemaGuid = "F9064BB6-A6FA-4543-82E9-538D43ECD6D0";
  const string CalculationInfoSchemaName = "CalculationInfoEntity";
  const string CalculationInfoFieldName = "CalculationInfoEntity";
  const string CalculationInfoFieldDescription = "Stores serialized and compressed calc points rendering info on a data storage element.";
  /// <summary>
  /// Uses the same lazy, cached lookup-or-build pattern, with the calculation info constants.
  /// </summary>
  public static Schema? CalculationInfoSchema
  {
    get
    {
      if (_CalculationInfoSchema == null)
      {
        _CalculationInfoSchema = InitializeSimpleStringSchema(new Guid(CalculationInfoSchemaGuid), CalculationInfoSchemaName, CalculationInfoFieldName, CalculationInfoFieldDescription);
      }
      return _CalculationInfoSchema;
    }
  }

  /// <summary>
  /// Get a serialized and compressed CalculationInfo in the extensible storage schema on the element.
  /// </summary>
  public static CalculationInfo? get_CalculationInfo(Element element)
  {
    // The compact getter with one text substitution before deserialization.
    if (element == null)
      return null;

    if (CalculationInfoSchema != null)
    {
      try
      {
        var field = CalculationInfoSchema.GetField(CalculationInfoFieldName);
        var entity = element.GetEntity(CalculationInfoSchema);
        if (entity.IsValid())
        {
          var content = entity.Get<string>(field);
          content = CompressionZip.Decompress(content);
          // The serializer is built before the text is patched; it is used only afterwards, on the
          // patched content.
          ValrefenDataContractSerializer<CalculationInfo> valrefenSerializer = new ValrefenDataContractSerializer<CalculationInfo>();
          // From v2026.0.0.0 to v2026.0.2.0, there was an error where a certain value was stored incorrectly
          if (content.Contains("DirectOnly")) { content = content.Replace("DirectOnly", "Custom"); }
          // The substitution above works on the whole decompressed text, so every occurrence of
          // DirectOnly, wherever it appears, becomes Custom before the text reaches Deserialize.
          return valrefenSerializer.Deserialize(content).DataObject;
        }
      }
      catch (Exception) { return null; }
    }
    return null;
  }

  /// <summary>
  /// Set a serialized and compressed CalculationInfo in the extensible storage schema on the element.
  /// </summary>
  public static void set_CalculationInfo(Element element, CalculationInfo? value)
  {
    // A null element does nothing, and so does a null schema.
    if (CalculationInfoSchema != null)
    {
      try
      {
        if (element != null)
        {
          if (value == null)
          {
            // A null value deletes the calculation info entity.
            RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.DeleteEntity(CalculationInfoSchema), "ExtensibleStorage_DeleteCalculationInfo");
          }
          else
          {
            // Written in JsonDotNetJson mode, like the calc points payloads.
            var valrefenSerializer = new ValrefenDataContractSerializer<CalculationInfo>() { SerializationMode = Valrefen.Core.Serialization.Mode.JsonDotNetJson };
            var content = valrefenSerializer.Serialize(AssemblyData.AssemblyVersion, value);
            content = CompressionZip.Compress(content);
            using (var entity = new Entity(CalculationInfoSchema))
            {
              var field = CalculationInfoSchema.GetField(CalculationInfoFieldName);
              entity.Set(field, content);
              // The new entity replaces any earlier calculation info entity on the element.
              RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.SetEntity(entity), "ExtensibleStorage_SetCalculationInfo");
            }
          }
        }
      }
      catch (Exception e)
      {
        e.Log("Could not store calc points rendering info entity on element.");
      }
    }
  }
  #endregion


  #region RadiositySolutionFileEntity

  /// <summary>
  /// The schema for storing RadiositySolutionFile on a Revit instance.
  /// </summary>
  static Schema? _RadiositySolutionFileSchema;
  /// <summary>
  /// The radiosity solution file has its own GUID, and its schema holds bytes rather than text.
  /// </summary>
  const string RadiositySolutionFileSchemaGuid = "DC912A08-B6EE-49E9-B55A-798661496B9F";
  const string RadiositySolutionFileSchemaName = "RadiositySolutionFileEntity";
  const string RadiositySolutionFileFieldName = "RadiositySolutionFileEntity";
  const string RadiositySolutionFileFieldDescription = "Stores a radiosity solution file on a data storage element.";
  public static Schema? RadiositySolutionFileSchema
  {
    get
    {
      if (_RadiositySolutionFileSchema == null)
      {
        // Uses InitializeByteArraySchema, so the field is a byte array and is read and written as
        // IList<byte>, not as string.
        _RadiositySolutionFileSchema = InitializeByteArraySchema(new Guid(RadiositySolutionFileSchemaGuid), RadiositySolutionFileSchemaName, RadiositySolutionFileFieldName, RadiositySolutionFileFieldDescription);
      }
      return _RadiositySolutionFileSchema;
    }
  }

  /// <summary>
  /// Gets a stored compressed radiosity solution file from the extensible storage schema on the element, decompresses it,
  /// and saves it to a destination file path specified in the call.
  /// </summary>
  public static string? GetRadiositySolutionFile(Element element, string destinationFilePath)
  {
    // Returns null for a null element. Otherwise the stored bytes are decompressed into the file
    // at destinationFilePath.
    if (element == null)
      return null;

    if (RadiositySolutionFileSchema != null)
    {
      try
      {
        Field? field = RadiositySolutionFileSchema.GetField(RadiositySolutionFileFieldName);
        Entity? entity = element.GetEntity(RadiositySolutionFileSchema);
        if (entity.IsValid())
        {
          // Get<IList<byte>> matches the byte array field, and ToArray copies the bytes into the
          // array that Compression7Z.Decompress takes.
          byte[] measuredDataFileBytes = entity.Get<IList<byte>>(field).ToArray();
          // Decompress writes to the FileInfo built from destinationFilePath, so that location
          // receives the file.
          var file = Compression7Z.Decompress(measuredDataFileBytes, new System.IO.FileInfo(destinationFilePath));
          // Returns the path exactly as the caller passed it, not the FileInfo's full path, and
          // only if the file exists after decompression. Otherwise it returns null.
          return file.Exists ? destinationFilePath : null;
        }
      }
      catch (Exception) { return null; }
    }
    return null;
  }

  /// <summary>
  /// Stores a compressed radiosity solution file in the extensible storage schema on the element.
  /// Return the number of stored bytes.
  /// </summary>
  public static int SetRadiositySolutionFile(Element element, string sourceFilePath)
  {
    // There is no delete path here, because the method takes a file path, not an object that could
    // be null. It returns 0 when the schema or element is null or when anything fails.
    if (RadiositySolutionFileSchema != null)
    {
      try
      {
        if (element != null)
        {
          // The source file is compressed into memory first; any exception from that step is
          // caught below and the method returns 0.
          byte[] binaryContent = Compression7Z.Compress(new System.IO.FileInfo(sourceFilePath));
          using (Entity entity = new Entity(RadiositySolutionFileSchema))
          {
            Field field = RadiositySolutionFileSchema.GetField(RadiositySolutionFileFieldName);
            // The byte[] is passed as IList<byte>, the type the array field expects.
            entity.Set<IList<byte>>(field, binaryContent);
            RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.SetEntity(entity), "ExtensibleStorage_SetRadiositySolutionFile");
            // Returns the compressed size, not the source size. For example, if Compress yields
            // 2,048 bytes, the result is 2048 whatever the size of the original file.
            return binaryContent.Count();
          }
        }
      }
      catch (Exception e)
      {
        // Failures are logged and the method falls through to return 0, which the caller can treat
        // as "nothing stored".
        e.Log("Could not store radiosity solution file entity on element.");
      }
    }
    return 0;
  }
  #endregion


  #region CalculationPointsFileEntity

  /// <summary>
  /// The schema for storing CalculationPointsFile on a data storage element.
  /// </summary>
  static Schema? _CalculationPointsFileSchema;
  /// <summary>
  /// The calculation points file has its own GUID and a byte array schema, although only a path is
  /// stored in it.
  /// </summary>
  const string CalculationPointsFileSchemaGuid = "E7D38A5C-6A23-4F3B-89D2-B54F3A918CA1";
  const string CalculationPointsFileSchemaName = "CalculationPointsFileEntity";
  const string CalculationPointsFileFieldName = "CalculationPointsFileEntity";
  const string CalculationPointsFileFieldDescription = "Stores a calculation points file on a data storage element.";
  public static Schema? CalculationPointsFileSchema
  {
    get
    {
      if (_CalculationPointsFileSchema == null)
      {
        // Uses the byte array initializer; the path is kept as encoded bytes rather than in a
        // string field.
        _CalculationPointsFileSchema = InitializeByteArraySchema(new Guid(CalculationPointsFileSchemaGuid), CalculationPointsFileSchemaName, CalculationPointsFileFieldName, CalculationPointsFileFieldDescription);
      }
      return _CalculationPointsFileSchema;
    }
  }

  /// <summary>
  /// Gets the path to a calculation points file from the extensible storage schema on the element.
  /// </summary>
  public static string? GetCalculationPointsFile(Element element)
  {
    // Returns the stored path decoded from UTF-8, or null. It does not check that the file exists.
    if (element == null)
      return null;

    if (CalculationPointsFileSchema != null)
    {
      try
      {
        Field? field = CalculationPointsFileSchema.GetField(CalculationPointsFileFieldName);
        Entity? entity = element.GetEntity(CalculationPointsFileSchema);
        if (entity.IsValid())
        {
          IList<byte> pathBytes = entity.Get<IList<byte>>(field);
          // Decoding uses UTF-8, the same encoding SetCalculationPointsFile uses, so the path
          // round-trips unchanged.
          return System.Text.Encoding.UTF8.GetString(pathBytes.ToArray());
        }
      }
      catch (Exception ex)
      {
        // Unlike most compact getters, this one logs the exception before returning null.
        ex.Log("Could not retrieve calculation points file path from element.");
        return null;
      }
    }
    return null;
  }

  /// <summary>
  /// Stores the path to a calculation points file in the extensible storage schema on the element.
  /// Return the number of stored bytes.
  /// </summary>
  public static int SetCalculationPointsFile(Element element, string sourceFilePath)
  {
    if (CalculationPointsFileSchema != null)
    {
      try
      {
        // A null element or an empty path leaves storage untouched and returns 0. This method
        // cannot delete a stored path.
        if (element != null && !string.IsNullOrEmpty(sourceFilePath))
        {
          using (Entity entity = new Entity(CalculationPointsFileSchema))
          {
            Field field = CalculationPointsFileSchema.GetField(CalculationPointsFileFieldName);
            
            // The path is encoded as UTF-8. For example, "C:\Data\pts.csv" has 15 characters and
            // gives 15 bytes. A character such as é takes two bytes, so the return value counts
            // bytes, not characters.
            byte[] pathBytes = System.Text.Encoding.UTF8.GetBytes(sourceFilePath);

            // Save the path bytes as an entity field
            entity.Set<IList<byte>>(field, pathBytes);
            RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.SetEntity(entity), "ExtensibleStorage_SetCalculationPointsFile");
            // Returns the encoded length once the transaction call has returned.
            return pathBytes.Length;
          }
        }
      }
      catch (Exception e)
      {
        // Failures are logged and the method returns 0.
        e.Log("Could not store calculation points file path on element.");
      }
    }
    return 0;
  }
  #endregion


  #region CalculationOriginatingElementInfo

  /// <summary>
  /// The schema for storing CalculationOriginatingElementInfo on a data storage element.
  /// </summary>
  static Schema? _CalculationOriginatingElementInfoSchema;
  /// <summary>
  /// The originating element info has its own GUID and string schema.
  /// </summary>
  const string CalculationOriginatingElementInfoSchemaGuid = "94C8991B-624B-4ABC-8676-CB8FB024DF2D";
  const string CalculationOriginatingElementInfoSchemaName = "CalculationOriginatingElementInfoEntity";
  const string CalculationOriginatingElementInfoFieldName = "CalculationOriginatingElementInfoEntity";
  const string CalculationOriginatingElementInfoFieldDescription = "Stores serialized and compressed association between a calculation and an element that originated the calculation on a data storage element.";
  /// <summary>
  /// Uses the same lazy, cached lookup-or-build pattern, with the originating element info
  /// constants.
  /// </summary>
  public static Schema? CalculationOriginatingElementInfoSchema
  {
    get
    {
      if (_CalculationOriginatingElementInfoSchema == null)
      {
        _CalculationOriginatingElementInfoSchema = InitializeSimpleStringSchema(new Guid(CalculationOriginatingElementInfoSchemaGuid), CalculationOriginatingElementInfoSchemaName, CalculationOriginatingElementInfoFieldName, CalculationOriginatingElementInfoFieldDescription);
      }
      return _CalculationOriginatingElementInfoSchema;
    }
  }

  /// <summary>
  /// Gets the stored compressed calculation originating element info from the extensible storage schema on the element.
  /// </summary>
  public static CalculationOriginatingElementInfo? get_CalculationOriginatingElementInfo(Element element)
  {
    // The compact getter: null on a null element, no entity, or any exception.
    if (element == null)
      return null;

    if (CalculationOriginatingElementInfoSchema != null)
    {
      try
      {
        var field = CalculationOriginatingElementInfoSchema.GetField(CalculationOriginatingElementInfoFieldName);
        var entity = element.GetEntity(CalculationOriginatingElementInfoSchema);
        if (entity.IsValid())
        {
          var content = entity.Get<string>(field);
          content = CompressionZip.Decompress(content);
          ValrefenDataContractSerializer<CalculationOriginatingElementInfo> valrefenSerializer = new ValrefenDataContractSerializer<CalculationOriginatingElementInfo>();
          // A null wrapper from Deserialize throws on DataObject, and the catch turns that into
          // null.
          return valrefenSerializer.Deserialize(content).DataObject;
        }
      }
      catch (Exception) { return null; }
    }
    return null;
  }

  /// <summary>
  /// Stores a serialized and compressed CalculationOriginatingElementInfo in the extensible storage schema on the element.
  /// </summary>
  public static void set_CalculationOriginatingElementInfo(Element element, CalculationOriginatingElementInfo? value)
  {
    // A null element does nothing, and so does a null schema.
    if (CalculationOriginatingElementInfoSchema != null)
    {
      try
      {
        if (element != null)
        {
          if (value == null)
          {
            // A null value deletes the originating element info entity.
            RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.DeleteEntity(CalculationOriginatingElementInfoSchema), "ExtensibleStorage_DeleteCalculationOriginatingElementInfo");
          }
          else
          {
            // Written in the serializer's default mode.
            var valrefenSerializer = new ValrefenDataContractSerializer<CalculationOriginatingElementInfo>();
            var content = valrefenSerializer.Serialize(AssemblyData.AssemblyVersion, value);
            content = CompressionZip.Compress(content);
            using (var entity = new Entity(CalculationOriginatingElementInfoSchema))
            {
              var field = CalculationOriginatingElementInfoSchema.GetField(CalculationOriginatingElementInfoFieldName);
              entity.Set(field, content);
              // The new entity replaces any earlier entity of this schema on the element.
              RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.SetEntity(entity), "ExtensibleStorage_SetCalculationOriginatingElementInfo");
            }
          }
        }
      }
      catch (Exception e)
      {
        // Logged with a fixed message that names neither the schema nor the element.
        e.Log("Could not store calc points rendering info entity on element.");
      }
    }
  }
  #endregion


  #region ResultsVisibilityEntity

  /// <summary>
  /// The schema for storing ResultsVisibility on a data storage element.
  /// </summary>
  static Schema? _ResultsVisibilitySchema;
  /// <summary>
  /// The results visibility settings have their own GUID and string schema.
  /// </summary>
  const string ResultsVisibilitySchemaGuid = "8FA99C1C-7625-4824-BBBF-AE59E7E6B161";
  const string ResultsVisibilitySchemaName = "ResultsVisibilitySettingsEntity";
  const string ResultsVisibilityFieldName = "ResultsVisibilitySettingsEntity";
  const string ResultsVisibilityFieldDescription = "Stores serialized and compressed results visibility settings ";
  /// <summary>
  /// Uses the same lazy, cached lookup-or-build pattern, with the results visibility constants.
  /// </summary>
  public static Schema? ResultsVisibilitySchema
  {
    get
    {
      if (_ResultsVisibilitySchema == null)
      {
        _ResultsVisibilitySchema = InitializeSimpleStringSchema(new Guid(ResultsVisibilitySchemaGuid), ResultsVisibilitySchemaName, ResultsVisibilityFieldName, ResultsVisibilityFieldDescription);
      }
      return _ResultsVisibilitySchema;
    }
  }

  /// <summary>
  /// Gets the stored compressed results visibility settings from the extensible storage schema on the element.
  /// </summary>
  public static ViewResultsInfo? get_ResultsVisibilitySettings(Element element)
  {
    // The compact getter, deserializing into ViewResultsInfo and returning null on any failure.
    if (element == null)
      return null;

    if (ResultsVisibilitySchema != null)
    {
      try
      {
        var field = ResultsVisibilitySchema.GetField(ResultsVisibilityFieldName);
        var entity = element.GetEntity(ResultsVisibilitySchema);
        if (entity.IsValid())
        {
          var content = entity.Get<string>(field);
          content = CompressionZip.Decompress(content);
          ValrefenDataContractSerializer<ViewResultsInfo> valrefenSerializer = new ValrefenDataContractSerializer<ViewResultsInfo>();
          // A null wrapper from Deserialize throws on DataObject, and the catch turns that into
          // null.
          return valrefenSerializer.Deserialize(content).DataObject;
        }
      }
      catch (Exception) { return null; }
    }
    return null;
  }

  /// <summary>
  /// Stores a serialized and compressed ResultsVisibility in the extensible storage schema on the element.
  /// </summary>
  public static void set_ResultsVisibilitySettings(Element element, ViewResultsInfo? value)
  {
    // A null element does nothing, and so does a null schema.
    if (ResultsVisibilitySchema != null)
    {
      try
      {
        if (element != null)
        {
          if (value == null)
          {
            // A null value deletes the visibility entity in a transaction named for it.
            RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.DeleteEntity(ResultsVisibilitySchema), "ExtensibleStorage_DeleteResultsVisibilityInfo");
          }
          else
          {
            // Written in the serializer's default mode.
            var valrefenSerializer = new ValrefenDataContractSerializer<ViewResultsInfo>();
            var content = valrefenSerializer.Serialize(AssemblyData.AssemblyVersion, value);
            content = CompressionZip.Compress(content);
            using (var entity = new Entity(ResultsVisibilitySchema))
            {
              var field = ResultsVisibilitySchema.GetField(ResultsVisibilityFieldName);
              entity.Set(field, content);
              // The new entity replaces any earlier visibility entity on the element.
              RevitTransactionWrapper.InvokeTransaction(element.Document, () => element.SetEntity(entity), "ExtensibleStorage_SetResultsVisibilityInfo");
            }
          }
        }
      }
      catch (Exception e)
      {
        e.Log("Could not store ResultsVisibilityInfo entity on element.");
      }
    }
  }
  #endregion

  #region CalculationGroupsEntity

  /// <summary>
  /// The schema for storing Room Groups on a data storage element.
  /// </summary>
  static Schema? _calculationSetsSchema;
  /// <summary>
  /// The group list has its own GUID. The persisted schema and field names come from these
  /// constants, not from the property name below.
  /// </summary>
  const string CalculationGroupsSchemaGuid = "AA3AEF1D-C58F-4D35-9CBB-3E02C59849BD";
  const string CalculationGroupsSchemaName = "CalculationGroupsEntity";
  const string CalculationGroupsFieldName = "CalculationGroupsEntity";
  const string CalculationGroupsFieldDescription = "Stores serialized and compressed groups of spatial elements information for ElumTools.";
  /// <summary>
  /// Uses the same lazy, cached lookup-or-build pattern, with the calculation group constants.
  /// </summary>
  public static Schema? CalculationSetsSchema
  {
    get
    {
      if (_calculationSetsSchema == null)
      {
        _calculationSetsSchema = InitializeSimpleStringSchema(new Guid(CalculationGroupsSchemaGuid), CalculationGroupsSchemaName, CalculationGroupsFieldName, CalculationGroupsFieldDescription);
      }
      return _calculationSetsSchema;
    }
  }


  /// <summary>
  /// Get the spatial element group definitions stored in project information element extensible storage.
  /// </summary>
  public static List<RoomGroup>? get_CalculationSets(Element projectInfo)
  {
    // projectInfo can be any element; nothing here checks what kind of element it is.
    if (projectInfo == null)
    {
      "ExtensibleStorage.get_CalculationSets: projectInfo is null, returning null".Log();
      return null;
    }
    
    if (CalculationSetsSchema == null)
    {
      "ExtensibleStorage.get_CalculationSets: CalculationSetsSchema is null, returning null".Log();
      return null;
    }
    
    try
    {
      // The field is fetched and null-checked before the entity is read, and the check is logged
      // with the element id.
      var field = CalculationSetsSchema.GetField(CalculationGroupsFieldName);
      if (field == null)
      {
        ($"ExtensibleStorage.get_CalculationSets: field is null for projectInfo {projectInfo.Id}, returning null").Log();
        return null;
      }
      
      var entity = projectInfo.GetEntity(CalculationSetsSchema);
      // Before reading, the field's schema GUID is compared with the entity's schema GUID, so
      // entity.Get is never called with a field from a different schema.
      if (entity.IsValid())
      {
        // Verify that the field belongs to the correct schema/entity
        if (field.Schema.GUID != entity.Schema.GUID)
        {
          ($"ExtensibleStorage.get_CalculationSets: Field schema GUID does not match entity schema GUID for projectInfo {projectInfo.Id}, returning null").Log();
          // Reached when the field and the entity belong to different schema GUIDs.
          return null;
        }
        
        // The string is read only after both the field check and the GUID check have passed.
        var content = entity.Get<string>(field);
        
        // Processing retrieved content
        
        if (string.IsNullOrEmpty(content))
        {
          ($"ExtensibleStorage.get_CalculationSets: content is null or empty for projectInfo {projectInfo.Id}, returning null").Log();
          return null;
        }
        
        // The text is decompressed before the second emptiness check and before deserialization.
        content = CompressionZip.Decompress(content);
        // Content decompressed
        
        if (string.IsNullOrEmpty(content))
        {
          ($"ExtensibleStorage.get_CalculationSets: decompressed content is null or empty for projectInfo {projectInfo.Id}, returning null").Log();
          return null;
        }
        
        // Deserializing content
        ValrefenDataContractSerializationObject<List<RoomGroup>> roomGroupsObject = new ValrefenDataContractSerializer<List<RoomGroup>>().Deserialize(content);
        // Deserialization completed
        
        if (roomGroupsObject?.DataObject == null)
        {
          ($"ExtensibleStorage.get_CalculationSets: deserialization returned null for projectInfo {projectInfo.Id}").Log();
          // Reached when Deserialize gives no wrapper or no list. An empty list is still returned
          // as a list.
          return null;
        }
        
        // Deserialization successful
        return roomGroupsObject.DataObject;
      }
      else
      {
        ($"ExtensibleStorage.get_CalculationSets: Entity is not valid for projectInfo {projectInfo.Id}, returning null").Log();
        // Unlike the other logged getters, this branch returns directly, so every path through the
        // method ends in its own return.
        return null;
      }
    }
    catch (Exception e)
    {
      // projectInfo cannot be null here because of the first guard; the id is logged to tie the
      // failure to the element.
      e.Log($"ExtensibleStorage.get_CalculationSets: Exception getting room groups for projectInfo {projectInfo?.Id}");
      return null;
    }
  }

  /// <summary>
  /// Set the spatial element group definitions stored in project information element extensible storage.
  /// </summary>
  public static void set_CalculationSets(Element projectInfo, List<RoomGroup>? value)
  {
    // Guards run in order: element, Document, then schema. Each logs and returns without writing.
    if (projectInfo == null)
    {
      "ExtensibleStorage.set_CalculationSets: projectInfo is null".Log();
      return;
    }
    
    if (projectInfo.Document == null)
    {
      ($"ExtensibleStorage.set_CalculationSets: projectInfo.Document is null for element {projectInfo.Id}").Log();
      return;
    }
    
    if (CalculationSetsSchema == null)
    {
      "ExtensibleStorage.set_CalculationSets: CalculationSetsSchema is null".Log();
      return;
    }
    
    try
    {
      if (value == null)
      {
        // A null list deletes the entity. An empty list is not null, so it is serialized and
        // stored.
        RevitTransactionWrapper.InvokeTransaction(projectInfo.Document, () => projectInfo.DeleteEntity(CalculationSetsSchema), "ExtensibleStorage_DeleteRoomGroups");
      }
      else
      {

        // Serializing RoomGroups

        var valrefenSerializer = new ValrefenDataContractSerializer<List<RoomGroup>>() { SerializationMode = Valrefen.Core.Serialization.Mode.JsonDotNetJson };
        // The list is written in JsonDotNetJson mode.
        var content = valrefenSerializer.Serialize(AssemblyData.AssemblyVersion, value);        
        // Serialization completed

        if (string.IsNullOrEmpty(content))
        {
          ($"ExtensibleStorage.set_CalculationSets: serialization returned null or empty for {value.Count} groups").Log();
          // The log uses value.Count, which is the number of groups that failed to serialize.
          return;
        }
        
        content = CompressionZip.Compress(content);
        // Compression completed

        if (string.IsNullOrEmpty(content))
        {
          ($"ExtensibleStorage.set_CalculationSets: compression returned null or empty for {value.Count} groups").Log();
          return;
        }

        // A new entity replaces any earlier group list on the element.
        using (var entity = new Entity(CalculationSetsSchema))
        {
          var field = CalculationSetsSchema.GetField(CalculationGroupsFieldName);
          if (field == null)
          {
            ($"ExtensibleStorage.set_CalculationSets: field is null for projectInfo {projectInfo.Id}").Log();
            return;
          }
          
          // Field retrieved
          entity.Set(field, content);
          // Set field content
          
          RevitTransactionWrapper.InvokeTransaction(projectInfo.Document, () => projectInfo.SetEntity(entity), "ExtensibleStorage_SetRoomGroups");
        }
      }
    }
    catch (Exception ex)
    {
      // value?.Count ?? 0 logs 0 when the failure happened while deleting with a null value,
      // because there is no list to count.
      ex.Log($"ExtensibleStorage.set_CalculationSets: Could not store {value?.Count ?? 0} room groups on projectInfo {projectInfo?.Id}");
    }
  }
  #endregion

  #region ExtensibleStorage_Boilerplate

  /// <summary>
  /// Every schema built here gets this vendor id, and with Vendor access only the add-in registered
  /// under it can read or write the data. Changing the value affects only schemas built afterwards;
  /// schemas already registered keep their vendor.
  /// </summary>
  public static string RevitVendorId = "VALREFEN1";

  /// <summary>
  /// Initialize and return a schema for storing a simple string field.
  /// </summary>
  static Schema? InitializeSimpleStringSchema(Guid schemaGuid, string schemaName, string fieldName, string fieldDescription)
  {
    try
    {
      // Lookup returns the schema registered under this GUID, or null. Revit will not build a
      // second schema with an existing GUID, so the lookup has to come first.
      var schema = Schema.Lookup(schemaGuid);
      if (schema == null)
      {
        // The builder is disposed by the using block once Finish has produced the schema.
        using (var sb = new SchemaBuilder(schemaGuid))
        {
          // Set name
          sb.SetSchemaName(schemaName);
          // The vendor id must match the one the add-in is registered under for Vendor access to
          // permit reads and writes.
          sb.SetVendorId(RevitVendorId);
          // Read access is limited to the vendor, so other add-ins cannot read these entities.
          sb.SetReadAccessLevel(AccessLevel.Vendor);
          // Write access is limited to the vendor in the same way.
          sb.SetWriteAccessLevel(AccessLevel.Vendor);

          // create a field to store a string
          sb.AddSimpleField(fieldName, typeof(string)).SetDocumentation(fieldDescription);
          // Finish registers the schema and returns it. A finished schema cannot gain or change
          // fields, so changing the field's type or name would need a new GUID.
          schema = sb.Finish();
        }
      }
      // Returns either the schema that was found or the one just built. A found schema is returned
      // unchanged even if its field differs from fieldName.
      return schema;
    }
    catch (Exception e)
    {
      e.Log("Could not initialize extensible storage schema:  " + schemaName);
      // Logs and then rethrows, so the schema property does not cache a result and the next access
      // tries again.
      throw;
    }
  }

  /// <summary>
  /// Initialize and return a schema for storing a byte array field.
  /// </summary>
  static Schema? InitializeByteArraySchema(Guid schemaGuid, string schemaName, string fieldName, string fieldDescription)
  {
    // Identical to InitializeSimpleStringSchema except for the field, which is an array of bytes.
    try
    {
      // Looks up first here too, so an existing GUID is reused and not rebuilt.
      var schema = Schema.Lookup(schemaGuid);
      if (schema == null)
      {
        using (var sb = new SchemaBuilder(schemaGuid))
        {
          // Set name
          sb.SetSchemaName(schemaName);
          sb.SetVendorId(RevitVendorId);
          sb.SetReadAccessLevel(AccessLevel.Vendor);
          sb.SetWriteAccessLevel(AccessLevel.Vendor);

          // create a field to store bytes
          sb.AddArrayField(fieldName, typeof(byte)).SetDocumentation(fieldDescription);
          // Finish registers the byte array schema; its field is then accessed as IList<byte>.
          schema = sb.Finish();
        }
      }
      return schema;
    }
    catch (Exception e)
    {
      e.Log("Could not initialize extensible storage schema:  " + schemaName);
      // Rethrows after logging, leaving the calling property's cache null.
      throw;
    }
  }

  /// <summary>
  /// Delete the schemas in the schema database and all entities stored on any element.
  /// This method should never be called within a transaction.
  /// </summary>
  public static void DeleteSchemasAndSchemaEntities(Document doc)
  {
    // A null document is logged and ignored.
    if (doc == null) {
      "ExtensibleStorage.DeleteSchemasAndSchemaEntities: doc is null".Log();
      return;
    }
    try
    {
      // All erasures run inside one wrapped transaction. Only doc is passed in, whatever the
      // transaction name says.
      RevitTransactionWrapper.InvokeTransaction(doc, () => { DeleteSchemasAndSchemaEntitiesInternal(doc); }, "DeleteSchemasAndSchemaEntitiesForAllOpenDocuments");
    }
    catch (Exception e)
    {
      // Exceptions from the wrapper are logged, not rethrown, so the caller cannot tell whether
      // the schemas were erased.
      e.Log("ExtensibleStorage.DeleteSchemasAndSchemaEntities: Exception deleting schemas");
    }
  }

  /// <summary>
  /// Delete the schemas in the schema database and all entities stored on any element.
  /// </summary>
  static void DeleteSchemasAndSchemaEntitiesInternal(Document doc)
  {
    // Repeats the null guard because this method can also be called on its own within the class.
    if (doc == null) {
      "ExtensibleStorage.DeleteSchemasAndSchemaEntitiesInternal: doc is null".Log();
      return;
    }
    // Every erasure sits in one try block, so an exception stops the remaining erasures. The
    // finally block still clears every cache.
    try
    {
      // Each property read first looks up or builds its schema before it is erased, so this can
      // register a schema that the document never used, just to erase it.
      doc.EraseSchemaAndAllEntities(CalcPointsDefinitionSchema);
      doc.EraseSchemaAndAllEntities(CalcPointsSeriesGroupSchema);
      doc.EraseSchemaAndAllEntities(CalcPointsResultsGroupSchema);
      doc.EraseSchemaAndAllEntities(MaterialMapSchema);
      doc.EraseSchemaAndAllEntities(CategoryMaterialMapSchema);
      doc.EraseSchemaAndAllEntities(ProjectVersionSchema);
      doc.EraseSchemaAndAllEntities(ProjectSettingsSchema);
      doc.EraseSchemaAndAllEntities(CalculationDependenciesSchema);
      doc.EraseSchemaAndAllEntities(CalculationInfoSchema);
      doc.EraseSchemaAndAllEntities(RadiositySolutionFileSchema);

      // The obsolete schema is erased along with the current ones, so older data stored under it
      // is removed as well.
      doc.EraseSchemaAndAllEntities(CalcPointsEntitySchema_Obsolete);
      doc.EraseSchemaAndAllEntities(ResultsVisibilitySchema);
      doc.EraseSchemaAndAllEntities(CalcPointsStatisticsOptionsSchema);
      doc.EraseSchemaAndAllEntities(CalculationOriginatingElementInfoSchema);
      doc.EraseSchemaAndAllEntities(CalculationSetsSchema);
      // Sixteen schemas are erased here, matching the sixteen cache fields cleared below. A new
      // schema needs an entry in both lists.
      doc.EraseSchemaAndAllEntities(CalculationPointsFileSchema);

    }
    catch (Exception e)
    {
      e.Log("ExtensibleStorage.DeleteSchemasAndSchemaEntitiesInternal: Exception erasing schemas");
    }
    finally
    {
      // Drop cached schema objects so the next access looks up or rebuilds them.
      _CalcPointsDefinitionSchema = null;
      // Each field here backs one schema property. After this, the next access to any property
      // goes through the initializer again.
      _CalcPointsSeriesGroupSchema = null;
      _CalcPointsResultsGroupSchema = null;
      _CalcPointsStatisticsOptionsSchema = null;
      _CalcPointsEntitySchema_Obsolete = null;
      _MaterialMapSchema = null;
      _CategoryMaterialMapSchema = null;
      _ProjectVersionSchema = null;
      _ProjectSettingsSchema = null;
      _CalculationDependenciesSchema = null;
      _CalculationInfoSchema = null;
      _RadiositySolutionFileSchema = null;
      _CalculationPointsFileSchema = null;
      _CalculationOriginatingElementInfoSchema = null;
      _ResultsVisibilitySchema = null;
      // This lower-case field backs CalculationSetsSchema, so it is the one to reset for the group
      // list schema.
      _calculationSetsSchema = null;
    }
  }
  #endregion
}
