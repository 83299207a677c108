/*
 * Holds two immutable, data-contract-serializable value types for a calculation.
 * RoadwayStandardOptions carries traffic-side and luminaire-cycle settings. Series carries one
 * calculation unit: ids, metric flags, point positions, an aiming mode with its direction data,
 * orientations and observers. Series changes only through With* methods, each of which clones the
 * instance, clears the cached hash and sets one field. Per-point directions and orientations are
 * derived on read from the aiming mode. Equality compares every field in turn, and hash codes are
 * computed once and cached.
 */
#nullable enable

using System;
using System.Collections.Immutable;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using System.ComponentModel;

namespace Valrefen.Core.CalcPoints
{
    /// <summary>
    /// The serializer reads and writes the private fields, while the public properties only expose
    /// them, so the type has no setters yet still round-trips.
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class RoadwayStandardOptions : IEquatable<RoadwayStandardOptions>
    {
        /// <summary>
        /// The serialized member name is taken from the property name, so renaming the property
        /// changes the serialized format.
        /// </summary>
        [DataMember(Name = nameof(DefaultDriverSideIsRight))]
        private bool _DefaultDriverSideIsRight;
        /// <summary>
        /// Сторона движения по-умолчанию для расчета на пересечениях, которая используется при обработке DriverSideId=default.
        /// </summary>
        public bool DefaultDriverSideIsRight => _DefaultDriverSideIsRight;

        [DataMember(Name = nameof(TwoWayTrafficUsesEntireRoadway))]
        private bool _TwoWayTrafficUsesEntireRoadway;
        /// <summary>
        /// На двухстороннем движении сразу разрешает использовать всю ширину проезжей части в качестве трассы движения. Обычно используют False для случаев работы на автодорогах.
        /// </summary>
        public bool TwoWayTrafficUsesEntireRoadway => _TwoWayTrafficUsesEntireRoadway;

        [DataMember(Name = nameof(LuminaireCyclesBefore))]
        private LuminaireCycleOptions _LuminaireCyclesBefore;
        /// <summary>
        /// Технические циклы при переходе на трассу с тротуаров
        /// </summary>
        public LuminaireCycleOptions LuminaireCyclesBefore => _LuminaireCyclesBefore;

        [DataMember(Name = nameof(LuminaireCyclesAfter))]
        private LuminaireCycleOptions _LuminaireCyclesAfter;
        /// <summary>
        /// Технические циклы при переходе на тротуаров с трассы
        /// </summary>
        public LuminaireCycleOptions LuminaireCyclesAfter => _LuminaireCyclesAfter;

        /// <summary>
        /// Values are stored exactly as given, with no checks; null cycle options are kept and
        /// later hash to 0.
        /// </summary>
        public RoadwayStandardOptions(bool defaultDriverSideIsRight, bool twoWayTrafficUsesEntireRoadway, LuminaireCycleOptions luminaireCyclesBefore, LuminaireCycleOptions luminaireCyclesAfter)
        {
            this._DefaultDriverSideIsRight = defaultDriverSideIsRight;
            this._TwoWayTrafficUsesEntireRoadway = twoWayTrafficUsesEntireRoadway;
            this._LuminaireCyclesBefore = luminaireCyclesBefore;
            this._LuminaireCyclesAfter = luminaireCyclesAfter;
        }

        /// <summary>
        /// An exact runtime type match is required, so an instance of a derived type never equals a
        /// base instance even with identical fields.
        /// </summary>
        public override bool Equals(object? other)
        {
            if (ReferenceEquals(this, other))
                return true;
            if (ReferenceEquals(other, null))
                return false;
            if (GetType() != other.GetType())
                return false;
            return Equals((RoadwayStandardOptions)other);
        }

        public bool Equals(RoadwayStandardOptions? other)
        {
            if (ReferenceEquals(other, null))
                return false;
            // Fields are compared in declaration order, and the first mismatch returns false
            // without checking the rest.
            var comparer = new MemberwiseSingleObjectComparer();
            if (!comparer.Equals(_DefaultDriverSideIsRight, other._DefaultDriverSideIsRight))
                return false;
            if (!comparer.Equals(_TwoWayTrafficUsesEntireRoadway, other._TwoWayTrafficUsesEntireRoadway))
                return false;
            if (!comparer.Equals(_LuminaireCyclesBefore, other._LuminaireCyclesBefore))
                return false;
            if (!comparer.Equals(_LuminaireCyclesAfter, other._LuminaireCyclesAfter))
                return false;
            return true;
        }

        /// <summary>
        /// This cache is not a data member, so it starts empty after deserialization or
        /// construction and is filled on the first GetHashCode call. It stays correct only because
        /// the fields never change after construction.
        /// </summary>
        private int? _hashCodeCache;
        public override int GetHashCode()
        {
            if (_hashCodeCache.HasValue)
                return _hashCodeCache.Value;
            // The two cycle options may be null and then contribute 0, so two instances with null
            // options still hash alike.
            _hashCodeCache = HashCodeCreator.Create(_DefaultDriverSideIsRight.GetHashCode(), _TwoWayTrafficUsesEntireRoadway.GetHashCode(), _LuminaireCyclesBefore?.GetHashCode() ?? 0, _LuminaireCyclesAfter?.GetHashCode() ?? 0);
            return _hashCodeCache.Value;
        }
    }

    /// <summary>
    /// Класс для внутреннего оперирования минимальными модулями расчетов.
    /// Он имеет ссылку на исходную <see cref="Geometry"/>, если мы производим расчет по полноценной трассе.
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class Series : IEquatable<Series>
    {
        [DataMember(Name = nameof(Id))]
        private string _Id;
        [DataMember(Name = nameof(DefinitionId))]
        private string _DefinitionId;
        [DataMember(Name = nameof(Metrics))]
        private Metric _Metrics;
        [DataMember(Name = nameof(Positions))]
        private ImmutableArray<Vector3> _Positions;
        /// <summary>
        /// The mode decides how _Directions is read. Uniform takes entry 0 as the common direction,
        /// AtPoint takes entry 0 as a target point, and Variable indexes one entry per position.
        /// </summary>
        [DataMember(Name = nameof(Aiming))]
        private MeterAiming _Aiming;
        [DataMember(Name = nameof(Directions))]
        private ImmutableArray<Vector3> _Directions;
        [DataMember(Name = nameof(Orientations))]
        private ImmutableArray<Vector3> _Orientations;
        [DataMember(Name = nameof(Observers))]
        private ImmutableArray<Observer> _Observers;
        /// <summary>
        /// No constructor assigns this field, so it is null until WithGeometryId sets it.
        /// </summary>
        [DataMember(Name = nameof(GeometryId))]
        private string _GeometryId;

        /// <summary>
        /// With five arguments only the directions overload matches, so this yields Variable
        /// aiming, the given empty ids and empty arrays.
        /// </summary>
        private Series() : this(null, null, Metric.None, null, null) { }
        /// <summary>
        /// The single vector is wrapped into a one-element array. It acts as the shared direction
        /// for Uniform or as the target point for AtPoint, and with no orientations they are
        /// derived from the direction.
        /// </summary>
        public Series(string id, string definitionId, Metric metrics, IEnumerable<Vector3> positions,
            MeterAiming aiming, Vector3 aimingParameter)
            : this(id, definitionId, metrics, positions,
            aiming, [aimingParameter], null)
        { }
        /// <summary>
        /// Aiming is fixed to Variable, so Directions(i) reads directions[i]; the sequence needs at
        /// least one entry per position.
        /// </summary>
        public Series(string id, string definitionId, Metric metrics, IEnumerable<Vector3> positions,
            IEnumerable<Vector3> directions)
            : this(id, definitionId, metrics, positions,
            MeterAiming.Variable, directions, null)
        { }
        public Series(string id, string definitionId, Metric metrics, IEnumerable<Vector3> positions,
            MeterAiming aiming, IEnumerable<Vector3> directions, IEnumerable<Vector3> orientations)
            : this(id, definitionId, metrics, positions, aiming, directions, orientations, null) { }

        /// <summary>
        /// Null sequences become empty arrays, and each sequence is copied into an immutable array,
        /// so later changes to the caller's collection do not reach the series.
        /// </summary>
        public Series(string id, string definitionId, Metric metrics, IEnumerable<Vector3> positions,
            MeterAiming aiming, IEnumerable<Vector3> directions, IEnumerable<Vector3> orientations, IEnumerable<Observer> observers)
        {
            _Id = id.EmptyIfNull();
            _DefinitionId = definitionId.EmptyIfNull();
            _Metrics = metrics;
            _Positions = (positions ?? []).ToImmutableArray();
            _Aiming = aiming;
            _Directions = (directions ?? []).ToImmutableArray();
            _Orientations = (orientations ?? []).ToImmutableArray();
            _Observers = (observers ?? []).ToImmutableArray();
        }

        /// <summary>
        /// MemberwiseClone also copies the original's cached hash. Clearing it before the action
        /// runs makes the modified copy compute its own hash instead of returning the original's.
        /// </summary>
        private Series ShallowCopyWith(Action<Series> action)
        {
            var result = (Series)MemberwiseClone();
            result._hashCodeCache = null;
            action(result);
            return result;
        }

        /// <summary>
        /// For DefinitionId "D1" and Id "S2" this gives "D1|S2".
        /// </summary>
        public string DefinitionSeriesKey => $"{DefinitionId}|{Id}";

        #region Id
        /// <summary>
        /// Внутренний поинтер безотносительно к Calculation.
        /// </summary>
        public string Id => _Id;
        /// <summary>
        /// Unlike the constructor, the With* methods store the value as passed, so a null id stays
        /// null; GetHashCode tolerates that.
        /// </summary>
        public Series WithId(string value) => ShallowCopyWith(x => x._Id = value);

        /// <summary>
        /// Индекс исходной калькуляции.
        /// </summary>
        public string DefinitionId => _DefinitionId; 
        public Series WithDefinitionId(string value) => ShallowCopyWith(x => x._DefinitionId = value);
        #endregion Id

        #region Метрики Расчета
        /// <summary>
        /// Метрика расчета.
        /// </summary>
        public Metric Metrics => _Metrics;
        public Series WithMetrics(Metric value) => ShallowCopyWith(x => x._Metrics = value);

        /// <summary>
        /// Список коорднинат в 3D пространстве для расчета с нулем, до которого предстоит высчитывать углы и направления.
        /// </summary>
        public ImmutableArray<Vector3> Positions => _Positions;
        /// <summary>
        /// Only the positions are replaced. Under Variable aiming the directions and any explicit
        /// orientations must still have an entry for each new position index.
        /// </summary>
        public Series WithPositions(ImmutableArray<Vector3> value) => ShallowCopyWith(x => x._Positions = value);

        /// <summary>
        /// Counts through LINQ, which gives the same number as Positions.Length.
        /// </summary>
        public int CalcPointsCount => Positions.Count();
        #endregion Метрики Расчета

        #region Параметры направления
        /// <summary>
        /// Режим поворота
        /// </summary>
        public MeterAiming Aiming => _Aiming;
        /// <summary>
        /// Only the mode changes; the stored _Directions are reinterpreted under the new mode
        /// rather than converted.
        /// </summary>
        public Series WithAiming(MeterAiming value) => ShallowCopyWith(x => x._Aiming = value);

        /// <summary>
        /// Direction для режима <see cref="MeterAiming.Uniform"/>.
        /// </summary>
        public Vector3 AimingDirection => Aiming == MeterAiming.Uniform ? _Directions.First() : null;

        /// <summary>
        /// Точка для режима <see cref="MeterAiming.AtPoint"/>.
        /// </summary>
        public Vector3 AimingPoint => Aiming == MeterAiming.AtPoint ? _Directions.First() : null;

        /// <summary>
        /// Нормальные направления взгляда для каждой из точек расчета. Они могут быть всеми в режиме <see cref="MeterAiming.None"/>, так и всеми одинковыми в <see cref="MeterAiming.Uniform"/>, и отдельными для каждой в соответствующем режиме.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<Vector3> Directions() => Positions.Select((p, i) => Directions(i));

        /// <summary>
        /// Метод для получения Direction измерителя для конкретной точки.
        /// </summary>
        public Vector3 Directions(int index) => Aiming switch
        {
            MeterAiming.Uniform => _Directions[0],
            MeterAiming.Variable => _Directions[index],
            MeterAiming.AtPoint => (_Directions[0] - Positions[index]).Unit(),
            MeterAiming.None => null,
            _ => null,
        };
        public Series WithDirections(ImmutableArray<Vector3> value) => ShallowCopyWith(x => x._Directions = value);

        /// <summary>
        /// Калькулятор может не принять Orientation, которая разрешается ориентацией направления всех иных возможных случаев. Получить их все разом можно.
        /// </summary>
        public IEnumerable<Vector3> Orientations() => Positions.Select((p, i) => Orientations(i));

        /// <summary>
        /// Метод для получения Orientation измерителя для конкретной точки.
        /// </summary>
        public Vector3 Orientations(int index)
        {
            // When no orientations were supplied, each point's orientation is derived from its
            // direction; under None aiming that direction is null.
            if (_Orientations.IsNullOrEmptyValrefen()) //Получено на входе пустым. Необходимо вычислить.
            {
                return SeriesCreator.CalculateCalcPointOrientationFromNormalDirection(Directions(index));
            }
            else // У нас была передана переданная ориентация
            {
                // With explicit orientations, AtPoint still ignores them and recomputes from the
                // per-point direction toward the target, while Uniform and Variable read the
                // stored values the same way as directions.
                return Aiming switch
                {
                    MeterAiming.Uniform => _Orientations[0],
                    MeterAiming.Variable => _Orientations[index],
                    MeterAiming.AtPoint => SeriesCreator.CalculateCalcPointOrientationFromNormalDirection(Directions(index)),
                    MeterAiming.None => null,
                    _ => null
                };
            }
        }
        public Series WithOrientations(ImmutableArray<Vector3> value) => ShallowCopyWith(x => x._Orientations = value);
        #endregion Параметры направления

        #region Наблюдатели
        /// <summary>
        /// Набор <see cref="Observer"/>'ов. Можно вызывать <see cref="CreateFakeResults"/>, чтобы получить их по одному на точку расчета.
        /// </summary>
        public ImmutableArray<Observer> Observers => _Observers;
        public Series WithObservers(ImmutableArray<Observer> value) => ShallowCopyWith(x => x._Observers = value);
        #endregion Наблюдатели

        #region Триангуляции
        /// <summary>
        /// Ссылка на <see cref="Triangulation"/> исходной calculation definition.
        /// </summary>
        public string GeometryId => _GeometryId;
        /// <summary>
        /// This is the only way to give a series a GeometryId.
        /// </summary>
        public Series WithGeometryId(string value) => ShallowCopyWith(x => x._GeometryId = value);
        #endregion Триангуляции

        /// <summary>
        /// Создание массива <see cref="SeriesResult"/> со случайными значениями для проверки работоспособности решения.
        /// </summary>
        /// <returns></returns>
        public List<SeriesResult> CreateFakeResults()
        {
            // The method produces one result per metric flag, multiplied by the number of
            // observers when there are any. For example, two flags and three observers give six
            // results, each holding CalcPointsCount values in [0, 100).
            var result = new List<SeriesResult>();

            // A fresh Random is created per call, so repeated calls give different values.
            var rng = new Random();
            foreach (var item in Metrics.GetEnumFlags())
            {
                if (Observers.Length == 0)
                {
                    // Without observers, the observer id is the current list size as a string, so
                    // results are labelled "0", "1" and so on in flag order.
                    result.Add(new SeriesResult(Enumerable.Range(0, CalcPointsCount).Select(j => rng.NextDouble() * 100), result.Count.ToString(), Id, "9876543210", "cheby-cheby", null, item, DateTime.UtcNow));
                }
                else
                {
                    foreach (var observer in Observers)
                    {
                        result.Add(new SeriesResult(Enumerable.Range(0, CalcPointsCount).Select(j => rng.NextDouble() * 100), observer.Id, Id, "9876543210", "cheby-cheby", null, item, DateTime.UtcNow));
                    }
                }
            }
            return result;
        }

        public Region3 GetBoundingRegion()
        {
            // The box corners are the Min and Max of Positions under Vector3's own ordering. The
            // box nodes become one polygon, wrapped as a surface and then as a region.
            var bounding = new AxisAlignedBoundingBox3(Positions.Min(), Positions.Max());
            return new Region3(new Surface3(new Polygon3(bounding.Nodes())));
        }

        #region Equals
        public override bool Equals(object? other)
        {
            if (ReferenceEquals(this, other))
                return true;
            if (ReferenceEquals(other, null))
                return false;
            if (GetType() != other.GetType())
                return false;
            return Equals((Series)other);
        }

        public bool Equals(Series? other)
        {
            if (ReferenceEquals(other, null))
                return false;
            // All nine fields take part, including GeometryId, which the constructors leave null.
            var comparer = new MemberwiseSingleObjectComparer();
            if (!comparer.Equals(_Id, other._Id))
                return false;
            if (!comparer.Equals(_DefinitionId, other._DefinitionId))
                return false;
            if (!comparer.Equals(_Metrics, other._Metrics))
                return false;
            if (!comparer.Equals(_Positions, other._Positions))
                return false;
            if (!comparer.Equals(_Aiming, other._Aiming))
                return false;
            if (!comparer.Equals(_Directions, other._Directions))
                return false;
            if (!comparer.Equals(_Orientations, other._Orientations))
                return false;
            if (!comparer.Equals(_Observers, other._Observers))
                return false;
            if (!comparer.Equals(_GeometryId, other._GeometryId))
                return false;
            return true;
        }

        private int? _hashCodeCache;
        public override int GetHashCode()
        {
            if (_hashCodeCache.HasValue)
                return _hashCodeCache.Value;
            // Only the ids, metrics, aiming and geometry id feed the hash, and the arrays are left
            // out. Series that differ only in positions, directions, orientations or observers
            // therefore share a hash, which stays consistent with Equals.
            _hashCodeCache = HashCodeCreator.Create(_Id?.GetHashCode() ?? 0, _DefinitionId?.GetHashCode() ?? 0, _Metrics.GetHashCode(), _Aiming.GetHashCode(), _GeometryId?.GetHashCode() ?? 0);
            return _hashCodeCache.Value;
        }
        #endregion Equals
    }
}
