using Autodesk.Revit.DB;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Helios;

namespace Valrefen.Revit;

public static partial class RevitExtensions
{
    #region View: calculation mode, light component and metric

    /// <summary>
    /// The view's mode, from its ElumTools parameter; GeneralUse when the view has none.
    /// </summary>
    public static CalculationMode GetCalculationMode(this View view) =>
        GetViewEnum(view, SharedParameter.ViewCalculationMode, CalculationMode.Default);

    /// <summary>
    /// Stores the mode on the view; false when the parameter can't be written (for example
    /// because a view template controls it).
    /// </summary>
    public static bool SetCalculationMode(this View view, CalculationMode mode) =>
        SetViewEnum(view, SharedParameter.ViewCalculationMode, mode);

    /// <summary>
    /// Writes the mode the view reads, so a view without a valid stored mode gets the default.
    /// </summary>
    public static void ApplyCalculationMode(this View view)
    {
        if (!TryGetViewEnum<CalculationMode>(view, SharedParameter.ViewCalculationMode, out _)) view.SetCalculationMode(view.GetCalculationMode());
    }

    public static HR_DisplayComponent GetLightComponent(this View view) =>
        GetViewEnum(view, SharedParameter.ViewLightComponent, default(HR_DisplayComponent));

    public static bool SetLightComponent(this View view, HR_DisplayComponent component) =>
        SetViewEnum(view, SharedParameter.ViewLightComponent, component);

    public static Metric GetCalcPointsMetric(this View view) =>
        GetViewEnum(view, SharedParameter.ViewCalcPointsMetric, Metric.Illuminance);

    public static bool SetCalcPointsMetric(this View view, Metric metric) =>
        SetViewEnum(view, SharedParameter.ViewCalcPointsMetric, metric);

    public static void ApplyCalcPointsMetric(this View view)
    {
        if (!TryGetViewEnum<Metric>(view, SharedParameter.ViewCalcPointsMetric, out _)) view.SetCalcPointsMetric(view.GetCalcPointsMetric());
    }

    public static void UpdateModeOrMetric(this View view) => ViewResults.UpdateModeOrMetric(view);

    static bool TryGetViewEnum<T>(View view, SharedParameter parameter, out T value) where T : struct
    {
        value = default;
        var text = view?.SharedParameter(parameter, true)?.AsString();
        return !string.IsNullOrEmpty(text) && Enum.TryParse(text, out value);
    }

    static T GetViewEnum<T>(View view, SharedParameter parameter, T defaultValue) where T : struct =>
        TryGetViewEnum(view, parameter, out T value) ? value : defaultValue;

    static bool SetViewEnum<T>(View view, SharedParameter parameter, T value) where T : struct
    {
        var param = view?.SharedParameter(parameter);
        if (param == null || param.IsReadOnly) return false;
        return param.Set(value.ToString(), null, RevitTransactionWrapper.TransactionWrapper.NewOrExistingTransaction);
    }

    #endregion

    #region View: phase, scale, categories

    public static Phase GetPhase(this View view) =>
        view?.Document.GetElement(view.get_Parameter(BuiltInParameter.VIEW_PHASE)?.AsElementId() ?? ElementId.InvalidElementId) as Phase;

    public static void SetPhase(this View view, Phase phase)
    {
        var param = view.get_Parameter(BuiltInParameter.VIEW_PHASE);
        if (param == null || param.IsReadOnly || phase == null) return;
        if (view.Document.IsModifiable) param.Set(phase.Id);
        else view.Document.InvokeTransaction(() => { param.Set(phase.Id); }, "Set view phase");
    }

    /// <summary>
    /// The view scale, or 1 where the view has none (3D perspective, drafting at full size).
    /// </summary>
    public static int GetScaleOrDefault(this View view) => view?.Scale > 0 ? view.Scale : 1;

    public static void ToggleCategoryVisibility(this View view, Category category) =>
        view.Document.InvokeTransaction(() => { view.SetCategoryHidden(category.Id, !view.GetCategoryHidden(category.Id)); }, $"Toggle {category.Name} visibility");

    /// <summary>
    /// Shows only the given model categories in the view.
    /// </summary>
    public static void IsolateCategoryVisibility(this View view, IEnumerable<Category> categories)
    {
        var shown = new HashSet<long>(categories.Select(c => c.Id.Value));
        foreach (Category category in view.Document.Settings.Categories)
        {
            if (category.ElumToolsCategoryType(true) == CategoryType.Model) view.SetCategoryHidden(category.Id, !shown.Contains(category.Id.Value));
        }
    }

    #endregion

    #region Element

    extension(Element element)
    {
        /// <summary>
        /// True for an element of a linked document.
        /// </summary>
        public bool IsLinked => element.Document.IsLinked;
    }

    public static T As<T>(this Element element) where T : Element => element as T;

    public static string ElumToolsCategoryName(this Category category) => category?.Name ?? "";

    public static string ElumToolsCategoryName(this Element element) => element?.Category?.ElumToolsCategoryName() ?? "";

    /// <summary>
    /// The ElumTools type of the category; with useParent a subcategory takes its parent's type.
    /// </summary>
    public static CategoryType ElumToolsCategoryType(this Category category, bool useParent) =>
        CategoryTypeMap.GetCategoryType(useParent && category.Parent != null ? category.Parent : category);

    public static bool CategoryVisibleInView(this Element element, View view) => element.Category == null || element.Category.get_Visible(view);

    public static string CategoryAndElementName(this Element element) => $"{element.ElumToolsCategoryName()}: {element.Name}";

    public static string FullName(this Category category) => category.Parent == null ? category.Name : $"{category.Parent.Name}: {category.Name}";

    /// <summary>
    /// Family and type name for family instances, else category and name.
    /// </summary>
    public static string FullName(this Element element) => element is FamilyInstance instance
        ? $"{instance.Symbol?.FamilyName}: {instance.Symbol?.Name}"
        : element.CategoryAndElementName();

    /// <summary>
    /// The name a room, space or area shows (number and name), else the element's name.
    /// </summary>
    public static string GetBoundaryElementName(this Element element) => element switch
    {
        SpatialElement spatial => $"{spatial.Number} {spatial.Name}".Trim(),
        _ => element?.Name ?? ""
    };

    /// <summary>
    /// The materials of the element's geometry and painted faces.
    /// </summary>
    public static ICollection<ElementId> GetMaterialIdsAll(this Element element)
    {
        var ids = new HashSet<ElementId>(element.GetMaterialIds(false));
        ids.UnionWith(element.GetMaterialIds(true));
        return ids;
    }

    public static List<string> GetMaterialUniqueIds(this Element element) =>
        element.GetMaterialIdsAll().Select(id => element.Document.GetElement(id)?.UniqueId).Where(id => id != null).ToList();

    /// <summary>
    /// True when both instances are of one symbol, at one place, turned and flipped alike.
    /// </summary>
    public static bool GeometricallyEqual(this FamilyInstance a, FamilyInstance b)
    {
        if (a.Symbol?.Id != b.Symbol?.Id) return false;
        var ta = a.GetTransform();
        var tb = b.GetTransform();
        return ta.Origin.IsAlmostEqualTo(tb.Origin) && ta.BasisX.IsAlmostEqualTo(tb.BasisX) && ta.BasisY.IsAlmostEqualTo(tb.BasisY) && ta.BasisZ.IsAlmostEqualTo(tb.BasisZ);
    }

    /// <summary>
    /// True when the element's type has the Exterior function (walls, floors), and for types
    /// without one.
    /// </summary>
    public static bool IsExterior(this HostObject element) =>
        (element.Document.GetElement(element.GetTypeId())?.get_Parameter(BuiltInParameter.FUNCTION_PARAM)?.AsInteger() ?? 1) == 1;

    public static bool AsBoolean(this Parameter parameter) => parameter.AsInteger() != 0;

    public static bool Set(this Parameter parameter, bool value) => parameter.Set(value ? 1 : 0);

    /// <summary>
    /// Sets the value and, when it changed the parameter or the parameter had no value, runs onChanged.
    /// </summary>
    public static bool Set(this Parameter parameter, int value, Action onChanged) => SetAndNotify(parameter, parameter?.AsInteger() != value, () => parameter.Set(value), onChanged);

    public static bool Set(this Parameter parameter, double value, Action onChanged) => SetAndNotify(parameter, parameter?.AsDouble() != value, () => parameter.Set(value), onChanged);

    public static bool Set(this Parameter parameter, string value, Action onChanged) => SetAndNotify(parameter, parameter?.AsString() != value, () => parameter.Set(value), onChanged);

    public static bool Set(this Parameter parameter, bool value, Action onChanged) => SetAndNotify(parameter, parameter?.AsBoolean() != value, () => parameter.Set(value), onChanged);

    /// <summary>
    /// Sets the value in the transaction the wrapper picks and, when it changed, runs onChanged.
    /// </summary>
    public static bool Set(this Parameter parameter, string value, Action onChanged, RevitTransactionWrapper.TransactionWrapper transaction) =>
        SetAndNotify(parameter, parameter?.AsString() != value, () => parameter.Element.Document.InvokeTransaction(() => parameter.Set(value), transaction, $"Set {parameter.Definition.Name}"), onChanged);

    static bool SetAndNotify(Parameter parameter, bool changes, Func<bool> set, Action onChanged)
    {
        if (parameter == null || parameter.IsReadOnly) return false;
        if (!changes && parameter.HasValue) return true;
        var result = set();
        if (result) onChanged?.Invoke();
        return result;
    }

    /// <summary>
    /// True for the length and angle parameters that shape the geometry.
    /// </summary>
    public static bool IsGeometric(this Parameter parameter)
    {
        var type = parameter.Definition.GetDataType();
        return type == SpecTypeId.Length || type == SpecTypeId.Angle;
    }

    /// <summary>
    /// The material a mesh keeps without a public id, read from its non-public MaterialElement
    /// property; null where it has none.
    /// </summary>
    public static Element InternalMaterialElement(this Mesh mesh) =>
        mesh.GetType().GetProperty("MaterialElement", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Public)?.GetValue(mesh) as Element;

    public static string SurfaceMaterialId(this Face face, string materialGroup) => GeometryParser.SurfaceMaterialId(face, materialGroup);

    #endregion
}
