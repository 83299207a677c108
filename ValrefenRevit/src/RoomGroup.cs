/*
 * A named, colored set of boundary elements calculated together, with its calculation settings and
 * the id of its active calculation. Element ids are stored as plain long values and converted back
 * to Revit ElementIds and boundary elements against a given document on demand.
 */
using Autodesk.Revit.DB;
using Valrefen.Helios;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Color = System.Drawing.Color;

namespace Valrefen.Revit
{
    public class RoomGroup : IComparable<RoomGroup>
    {
        public string Name { get; set; }
        public Color Color { get; set; }
        public bool IsIsolated { get; set; }
        /// <summary>
        /// A new Guid is generated for each constructed instance and is exposed read-only.
        /// </summary>
        private readonly Guid _groupId = Guid.NewGuid();
        public Guid GroupId => _groupId;
        public string ActiveCalculationId
        {
            get => _calculationId;
            set => _calculationId = value;
        }
        /// <summary>
        /// Orders case-insensitively by name. Any group sorts after a null one.
        /// </summary>
        public int CompareTo(RoomGroup other)
        {
            if (other == null) return 1;
            return string.Compare(Name, other.Name, StringComparison.OrdinalIgnoreCase);
        }
        public bool Calculate { get; set; } = true;
                public CalculationMode CalculationMode { get; set; } = CalculationMode.Default;
        public HR_DisplayComponent HR_DisplayComponent { get; set; } = HR_DisplayComponent.Composite;
        public List<long> BoundaryElementsId { get; set; } = new();
        public List<ElementId> GetBoundaryElementsId()
        {
            return BoundaryElementsId.Select(x => new ElementId(x)).ToList();
        }
        public List<BoundaryElement> GetBoundaryElements(Autodesk.Revit.DB.Document doc)
        {
            // Each stored id is resolved with doc.GetElement, so the result depends on the
            // document passed in.
            return GetBoundaryElementsId().Select(x => BoundaryElement.Create(new ElementInfo(doc.GetElement(x)))).ToList();
        }
        private string _calculationId;
        public void AssignCalculationId(string calculationId)
        {
            ActiveCalculationId = calculationId;
        }
        public void ResetActiveCalculation()
        {
            ActiveCalculationId = null;
        }
    }
}
