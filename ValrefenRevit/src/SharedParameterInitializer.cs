/*
 * Attaches shared parameters from two shared-parameter files to categories of a Revit document, so
 * that they appear on its elements. InitializeParameters runs the main-file pass first and then
 * the TM32 pass. Each pass points the application's SharedParametersFilename at its own file,
 * opens it, and hands definition groups to BindParameter. The main pass picks parameters by
 * matching group GUIDs against the SharedParameter enum, while the TM32 pass names each parameter
 * together with its group and properties-palette group. BindParameter builds a category set,
 * creates an instance or type binding and inserts or reinserts it in the document's
 * ParameterBindings. Failures are logged and skipped at every level, so a missing group, category
 * or definition does not stop the rest.
 */
using System;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Core;
using System.Runtime.Versioning;

namespace Valrefen.Revit
{
    [SupportedOSPlatform("windows")]
    public partial class SharedParameterInitializer
    {
        /// <summary>
        /// Target document whose ParameterBindings are changed; the constructor ensures it is
        /// non-null when the object is built.
        /// </summary>
        private readonly Document _document;
        /// <summary>
        /// Supplies both shared parameter file paths and the RemoveParametersMode flag, which
        /// BindParameter reads before every binding.
        /// </summary>
        private readonly SharedParameterManager _manager;

        /// <summary>
        /// Rejects null arguments up front, logging before it throws, so later methods can rely on
        /// both fields; their own null checks only repeat this as a guard.
        /// </summary>
        public SharedParameterInitializer(Document document, SharedParameterManager manager)
        {
            if (document == null)
            {
                StringExtensions.Log("SharedParameterInitializer constructor: document is null");
                throw new ArgumentNullException(nameof(document), "Document cannot be null");
            }

            if (manager is null)
            {
                StringExtensions.Log("SharedParameterInitializer constructor: manager is null");
                throw new ArgumentNullException(nameof(manager), "SharedParameterManager cannot be null");
            }

            _document = document;
            _manager = manager;
        }

        /// <summary>
        /// Entry point that runs both binding passes in a fixed order. Insert and ReInsert change
        /// the document, so Revit requires the caller to have a transaction open around this call.
        /// After it returns, the application's SharedParametersFilename is left at whichever path
        /// was assigned last, which is the TM32 path whenever that pass got far enough to set it.
        /// </summary>
        public void InitializeParameters()
        {
            if (_document is null)
            {
                StringExtensions.Log("SharedParameterInitializer.InitializeParameters: _document is null");
                return;
            }

            if (_manager is null)
            {
                StringExtensions.Log("SharedParameterInitializer.InitializeParameters: _manager is null");
                return;
            }

            // wrap individual calls in try/catch to log where NullReference may occur
            try
            {
                // Runs in its own try so that any exception escaping the main pass is logged and
                // the TM32 pass still runs. Exceptions from OpenSharedParameterFile are one
                // example, because that pass does not catch them itself.
                ApplyMainFileParameters();
            }
            catch (Exception ex)
            {
                ex.Log("SharedParameterInitializer.InitializeParameters: Exception applying main file parameters");
            }

            try
            {
                // Runs independently of the main pass's outcome, so a failure there does not block
                // TM32 bindings.
                ApplyTM32LightningParameters();
            }
            catch (Exception ex)
            {
                ex.Log("SharedParameterInitializer.InitializeParameters: Exception applying TM32 parameters");
            }
        }

        /// <summary>
        /// Binds the main file's ElumTools parameters: view parameters to views, luminaire instance
        /// and type parameters to lighting fixtures, boundary parameters to rooms, spaces, areas and filled regions.
        /// </summary>
        private void ApplyMainFileParameters()
        {
            // A null or empty main path ends this pass quietly, and the TM32 pass is unaffected.
            if (_document?.Application == null || _manager is null || string.IsNullOrEmpty(_manager.MainSharedParameterPath))
            {
                StringExtensions.Log("SharedParameterInitializer.ApplyMainFileParameters: no document or main shared parameter file");
                return;
            }
            // OpenSharedParameterFile reads the file named by SharedParametersFilename, so this
            // assignment must come first. It changes the application-wide setting, not just a
            // setting for this document.
            _document.Application.SharedParametersFilename = _manager.MainSharedParameterPath;
            DefinitionFile file = _document.Application.OpenSharedParameterFile();
            if (file == null)
            {
                StringExtensions.Log($"SharedParameterInitializer.ApplyMainFileParameters: OpenSharedParameterFile returned null for path '{_manager.MainSharedParameterPath}'");
                return;
            }
            // Views get instance bindings. Luminaire parameters are split into an instance group
            // and a type group, both bound to lighting fixtures. Boundary parameters go to four
            // categories in a single binding.
            BindGroup(file, SharedParameterMainFileCreator.ViewGroupName, true, BuiltInCategory.OST_Views);
            BindGroup(file, SharedParameterMainFileCreator.LuminaireInstanceGroupName, true, BuiltInCategory.OST_LightingFixtures);
            BindGroup(file, SharedParameterMainFileCreator.LuminaireTypeGroupName, false, BuiltInCategory.OST_LightingFixtures);
            BindGroup(file, SharedParameterMainFileCreator.CalculationBoundaryElementGroupName, true, BuiltInCategory.OST_Rooms, BuiltInCategory.OST_MEPSpaces, BuiltInCategory.OST_Areas, BuiltInCategory.OST_DetailComponents);
        }

        /// <summary>
        /// Binds every parameter of the file group that ElumTools knows.
        /// </summary>
        private void BindGroup(DefinitionFile file, string groupName, bool instanceBinding, params BuiltInCategory[] categories)
        {
            // A group that is absent from the file yields null, and the whole group is skipped
            // without a log entry.
            var definitionGroup = file.Groups.get_Item(groupName);
            if (definitionGroup == null) return;
            // Collects the GUIDs of the group's external definitions, so membership is decided by
            // GUID and not by parameter name.
            var guids = new HashSet<Guid>(definitionGroup.Definitions.OfType<ExternalDefinition>().Select(d => d.GUID));
            // Walks every SharedParameter value and binds only those whose GUID appears in this
            // group, each under the General properties group. Example: if the group holds GUIDs A
            // and B, and the enum maps P1 to A, P2 to C and has no GUID for P3, then only P1 is
            // bound.
            foreach (SharedParameter parameter in Enum.GetValues(typeof(SharedParameter)))
            {
                Guid guid;
                // Enum values that have no GUID entry throw KeyNotFoundException here and are
                // skipped instead of ending the loop.
                try { guid = SharedParameterGuids.Guid(parameter); }
                catch (KeyNotFoundException) { continue; }
                if (guids.Contains(guid)) BindParameter(definitionGroup, instanceBinding, parameter, Autodesk.Revit.DB.GroupTypeId.General, categories);
            }
        }

        /// <summary>
        /// Binds the TM32 lighting parameters from named groups of the TM32 file. Each precondition
        /// and file step is guarded and logged, so a bad path or an unreadable file ends the pass
        /// without throwing.
        /// </summary>
        private void ApplyTM32LightningParameters()
        {
            if (_document?.Application == null)
            {
                StringExtensions.Log("SharedParameterInitializer.ApplyTM32LightningParameters: _document.Application is null");
                return;
            }

            if (_manager is null)
            {
                StringExtensions.Log("SharedParameterInitializer.ApplyTM32LightningParameters: _manager is null");
                return;
            }

            if (string.IsNullOrEmpty(_manager.TM32SharedParameterPath))
            {
                StringExtensions.Log("SharedParameterInitializer.ApplyTM32LightningParameters: TM32SharedParameterPath is null or empty");
                return;
            }

            // Setting the filename and opening the file are wrapped separately, so the log shows
            // which of the two steps failed.
            try
            {
                _document.Application.SharedParametersFilename = _manager.TM32SharedParameterPath;
            }
            catch (Exception ex)
            {
                ex.Log($"SharedParameterInitializer.ApplyTM32LightningParameters: Exception setting SharedParametersFilename to '{_manager.TM32SharedParameterPath}'");
                return;
            }

            DefinitionFile file = null;
            try
            {
                // The file is read from the path just assigned, so this must follow the
                // SharedParametersFilename change above.
                file = _document.Application.OpenSharedParameterFile();
                if (file == null)
                {
                    StringExtensions.Log($"SharedParameterInitializer.ApplyTM32LightningParameters: OpenSharedParameterFile returned null for path '{_manager.TM32SharedParameterPath}'");
                    return;
                }
            }
            catch (Exception ex)
            {
                ex.Log($"SharedParameterInitializer.ApplyTM32LightningParameters: Exception opening shared parameter file '{_manager.TM32SharedParameterPath}'");
                return;
            }

            // electrical
            string groupName = "Electrical - Required";
            var parameterGroup = Autodesk.Revit.DB.GroupTypeId.ElectricalLighting;
            // This stays false for the whole method, so every TM32 parameter becomes a type
            // parameter of lighting fixtures.
            bool instanceBinding = false;
            // Each call looks up the named group on its own; if a group or definition is missing,
            // only that one parameter is skipped.
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.Dimmable, parameterGroup, BuiltInCategory.OST_LightingFixtures);
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.DimmingRange, parameterGroup, BuiltInCategory.OST_LightingFixtures);
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.LEDModuleReplaceable, parameterGroup, BuiltInCategory.OST_LightingFixtures);
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.LightSource, parameterGroup, BuiltInCategory.OST_LightingFixtures);
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.RatedInputPower, parameterGroup, BuiltInCategory.OST_LightingFixtures);
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.VoltageNominal, parameterGroup, BuiltInCategory.OST_LightingFixtures);

            // tm32 general
            groupName = "General - Required";
            // In this group each call passes its own properties-palette group, so the Electrical
            // Lighting value held in parameterGroup is not used here.
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.Description, Autodesk.Revit.DB.GroupTypeId.IdentityData, BuiltInCategory.OST_LightingFixtures);
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.Diameter, Autodesk.Revit.DB.GroupTypeId.Geometry, BuiltInCategory.OST_LightingFixtures);
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.DiameterofLuminousArea, Autodesk.Revit.DB.GroupTypeId.LightPhotometrics, BuiltInCategory.OST_LightingFixtures);
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.Height, Autodesk.Revit.DB.GroupTypeId.Geometry, BuiltInCategory.OST_LightingFixtures);
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.HeightofLuminousArea, Autodesk.Revit.DB.GroupTypeId.LightPhotometrics, BuiltInCategory.OST_LightingFixtures);
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.LastUpdated, Autodesk.Revit.DB.GroupTypeId.Geometry, BuiltInCategory.OST_LightingFixtures);
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.Length, Autodesk.Revit.DB.GroupTypeId.Geometry, BuiltInCategory.OST_LightingFixtures);
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.LengthofLuminousArea, Autodesk.Revit.DB.GroupTypeId.LightPhotometrics, BuiltInCategory.OST_LightingFixtures);
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.Manufacturer, Autodesk.Revit.DB.GroupTypeId.IdentityData, BuiltInCategory.OST_LightingFixtures);
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.ManufacturerURL, Autodesk.Revit.DB.GroupTypeId.IdentityData, BuiltInCategory.OST_LightingFixtures);
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.ProductName, Autodesk.Revit.DB.GroupTypeId.IdentityData, BuiltInCategory.OST_LightingFixtures);
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.Width, Autodesk.Revit.DB.GroupTypeId.Geometry, BuiltInCategory.OST_LightingFixtures);
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.WidthofLuminousArea, Autodesk.Revit.DB.GroupTypeId.LightPhotometrics, BuiltInCategory.OST_LightingFixtures);

            // mechanical
            groupName = "Mechanical - Required";
            // This value carries over to the mounting and photometric calls below, so all three of
            // those parameters appear under Light Photometrics.
            parameterGroup = Autodesk.Revit.DB.GroupTypeId.LightPhotometrics;
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.NumberofLightoutputs, parameterGroup, BuiltInCategory.OST_LightingFixtures);

            // mounting
            groupName = "Mounting - Required";
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.MountingType, parameterGroup, BuiltInCategory.OST_LightingFixtures);

            // photometric
            groupName = "Photometric - Required";
            BindParameterFromFile(file, groupName, instanceBinding, SharedParameter.ColorRenderingIndex, parameterGroup, BuiltInCategory.OST_LightingFixtures);
        }

        /// <summary>
        /// Binds a single shared parameter from shared parameter groupName to the specified categories for the document.
        /// </summary>
        /// <param name="file">The shared parameter definition file.</param>
        /// <param name="InstanceBinding">True to use <see cref="Document.Application.Create.NewInstanceBinding(ElementBinding)"/>, False to use <see cref="Document.Application.Create.NewTypeBinding(ElementBinding)"/>.</param>
        /// <param name="SharedParameter">The metadata for the shared parameter.</param>
        /// <param name="parameterGroup">Specifies the group under which the parameter should appear in the Revit Properties palette.</param>
        /// <param name="categories">Categories to bind the parameter to.</param>
        private void BindParameterFromFile(Autodesk.Revit.DB.DefinitionFile file, string groupName, bool InstanceBinding, SharedParameter SharedParameter, ForgeTypeId parameterGroup, params BuiltInCategory[] categories)
        {
            // Checks what BindParameter never sees, namely the file and the group name. It also
            // rejects an empty category list before doing any group lookup.
            if (file == null)
            {
                StringExtensions.Log($"SharedParameterInitializer.BindParameterFromFile: file is null for parameter '{SharedParameter}', skipping");
                return;
            }
            if (string.IsNullOrEmpty(groupName))
            {
                StringExtensions.Log($"SharedParameterInitializer.BindParameterFromFile: groupName is null or empty for parameter '{SharedParameter}', skipping");
                return;
            }
            if (categories is null || categories.Length == 0)
            {
                StringExtensions.Log($"SharedParameterInitializer.BindParameterFromFile: categories is null or empty for parameter '{SharedParameter}', skipping");
                return;
            }

            try
            {
                // Resolves the named group. Any exception from this lookup or from BindParameter
                // is caught below and logged, so one failed parameter never stops the remaining
                // calls in ApplyTM32LightningParameters.
                var definitionGroup = ParameterManagerBase.GetParameterGroup(file, groupName);
                if (definitionGroup == null)
                {
                    StringExtensions.Log($"SharedParameterInitializer.BindParameterFromFile: GetParameterGroup returned null for group '{groupName}', parameter '{SharedParameter}', skipping");
                    return;
                }

                BindParameter(definitionGroup, InstanceBinding, SharedParameter, parameterGroup, categories);
            }
            catch (Exception ex)
            {
                ex.Log($"SharedParameterInitializer.BindParameterFromFile: Exception binding parameter '{SharedParameter}' from group '{groupName}'");
            }
        }


        /// <summary>
        /// Bind a parameter to a definition and categories in the document.
        /// </summary>
        /// <param name="definitionGroup">The definition group the parameter definition resides within.</param>
        /// <param name="InstanceBinding">True to use <see cref="Document.Application.Create.NewInstanceBinding(ElementBinding)"/>, False to use <see cref="Document.Application.Create.NewTypeBinding(ElementBinding)"/>.</param>
        /// <param name="SharedParameter">The Shared Parameter itself. This contains the parameter definition retrieval logic.</param>
        /// <param name="parameterGroup">The group to place the parameter under in the parameters list.</param>
        /// <param name="categories">Categories to bind to.</param>
        protected internal void BindParameter(DefinitionGroup definitionGroup, bool instanceBinding, SharedParameter SharedParameter, ForgeTypeId parameterGroup, params BuiltInCategory[] categories)
        {
            // Turns one definition into a document binding in four guarded steps: find the
            // definition, build the category set, create the binding, then insert or reinsert it.
            // Each step logs and returns when it fails instead of passing the error up.
            if (definitionGroup == null)
            {
                StringExtensions.Log($"SharedParameterInitializer.BindParameter: definitionGroup is null for parameter '{SharedParameter}', skipping");
                return;
            }

            // check Document and Application are not null before any Document API calls
            if (_document == null || _document.Application == null || _document.Application.Create == null)
            {
                StringExtensions.Log($"SharedParameterInitializer.BindParameter: _document.Application.Create is null for parameter '{SharedParameter}', skipping");
                return;
            }

            // The category lookup below goes through Settings.Categories, so a missing category
            // table ends the call before any other work.
            if (_document.Settings == null || _document.Settings.Categories == null)
            {
                StringExtensions.Log($"SharedParameterInitializer.BindParameter: _document.Settings.Categories is null for parameter '{SharedParameter}', skipping");
                return;
            }

            if (_document.ParameterBindings == null)
            {
                StringExtensions.Log($"SharedParameterInitializer.BindParameter: _document.ParameterBindings is null for parameter '{SharedParameter}', skipping");
                return;
            }

            // Both callers already reject empty lists; this check covers direct callers of the
            // protected internal method.
            if (categories is null || categories.Length == 0)
            {
                StringExtensions.Log($"SharedParameterInitializer.BindParameter: categories is null or empty for parameter '{SharedParameter}', skipping");
                return;
            }

            try
            {
                // In remove mode, or for a parameter reported as obsolete, nothing is bound and no
                // existing binding is touched here.
                if (_manager.RemoveParametersMode || SharedParameter.IsObsolete())
                    return;

                // get parameter definition
                Autodesk.Revit.DB.Definition definition = null;
                try
                {
                    // Fetches the definition for this SharedParameter value from the given group;
                    // a null result means the file does not contain it.
                    definition = ParameterManagerBase.GetParameterDefinition(definitionGroup, SharedParameter);
                    if (definition == null)
                    {
                        StringExtensions.Log($"SharedParameterInitializer.BindParameter: GetParameterDefinition returned null for parameter '{SharedParameter}', skipping");
                        return;
                    }
                }
                catch (Exception ex)
                {
                    ex.Log($"SharedParameterInitializer.BindParameter: Exception getting parameter definition for '{SharedParameter}'");
                    return;
                }

                // create category set
                CategorySet categorySet = null;
                try
                {
                    categorySet = _document.Application.Create.NewCategorySet();
                    foreach (BuiltInCategory bic in categories)
                    {
                        // Categories that the document lacks are skipped one at a time. Example:
                        // with OST_Rooms and OST_MEPSpaces requested and only rooms found, the set
                        // holds one category and binding still goes ahead.
                        Category category = _document.Settings.Categories.get_Item(bic);
                        if (category == null)
                        {
                            StringExtensions.Log($"SharedParameterInitializer.BindParameter: Category '{bic}' not found for parameter '{SharedParameter}', skipping this category");
                            continue;
                        }
                        categorySet.Insert(category);
                    }

                    // The parameter goes unbound only when none of the requested categories exist
                    // in the document.
                    if (categorySet.IsEmpty)
                    {
                        StringExtensions.Log($"SharedParameterInitializer.BindParameter: categorySet is empty after processing for parameter '{SharedParameter}', skipping");
                        return;
                    }
                }
                catch (Exception ex)
                {
                    ex.Log($"SharedParameterInitializer.BindParameter: Exception creating category set for parameter '{SharedParameter}'");
                    return;
                }

                // create binding
                Autodesk.Revit.DB.Binding binding = null;
                try
                {
                    // An instance binding places the parameter on each element in the categories,
                    // while a type binding places it on their element types.
                    if (instanceBinding)
                    {
                        binding = _document.Application.Create.NewInstanceBinding(categorySet);
                    }
                    else
                    {
                        binding = _document.Application.Create.NewTypeBinding(categorySet);
                    }

                    if (binding == null)
                    {
                        StringExtensions.Log($"SharedParameterInitializer.BindParameter: Failed to create binding for parameter '{SharedParameter}', skipping");
                        return;
                    }
                }
                catch (Exception ex)
                {
                    ex.Log($"SharedParameterInitializer.BindParameter: Exception creating binding for parameter '{SharedParameter}'");
                    return;
                }

                // insert or reinsert binding
                try
                {
                    // An existing binding for this definition is replaced through ReInsert, so its
                    // categories and properties group are updated; Insert is used only for a
                    // definition not yet bound.
                    if (_document.ParameterBindings.Contains(definition))
                    {
                        if (!_document.ParameterBindings.ReInsert(definition, binding, parameterGroup))
                        {
                            StringExtensions.Log($"SharedParameterInitializer.BindParameter: Failed to rebind parameter '{definition.Name}'");
                            // Besides the log entry, a failed rebind shows a modal dialog to the
                            // user, one dialog per failing parameter.
                            TaskDialog.Show(ApplicationData.ProductNameId, $"Could not rebind shared parameter:  {definition.Name}");
                        }
                    }
                    else
                    {
                        if (!_document.ParameterBindings.Insert(definition, binding, parameterGroup))
                        {
                            StringExtensions.Log($"SharedParameterInitializer.BindParameter: Failed to bind parameter '{definition.Name}'");
                            // Same handling as a failed rebind: a log entry plus a modal dialog,
                            // after which the method continues normally.
                            TaskDialog.Show(ApplicationData.ProductNameId, $"Could not bind shared parameter:  {definition.Name}");
                        }
                    }
                }
                catch (Exception ex)
                {
                    // When the definition name is not available, the message falls back to the
                    // enum value's name.
                    ex.Log($"SharedParameterInitializer.BindParameter: Exception inserting/reinserting binding for parameter '{definition?.Name ?? SharedParameter.ToString()}'");
                }
            }
            catch (Exception ex)
            {
                // Catches anything raised outside the inner steps, such as reading
                // RemoveParametersMode or calling IsObsolete, so the caller's loop keeps going.
                ex.Log($"SharedParameterInitializer.BindParameter: Unexpected exception for parameter '{SharedParameter}'");
            }
        }
    }
}
