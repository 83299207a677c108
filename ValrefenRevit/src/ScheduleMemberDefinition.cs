/*
 * Describes one schedule field: the parameter id it reads, an optional display name and filter,
 * hidden state, horizontal alignment, format options and field type. Each shorter constructor
 * chains down to the seven-argument one, so all assignment happens in one place.
 */
using Autodesk.Revit.DB;

namespace Valrefen.Revit
{
	public class ScheduleMemberDefinition
	{

		#region Public Properties
		public string Name { get; set; }

		public ScheduleFilter Filter { get; set; }

		public ElementId ParameterId { get; set; }

		public bool IsHidden { get; private set; }

		/// <summary>
		/// A public field rather than a property, so unlike IsHidden, HorizontalAlignment and
		/// FormatOptions it can be changed after construction.
		/// </summary>
		public ScheduleFieldType FieldType;

		public HorizontalAlignmentStyle HorizontalAlignment { get; private set; }

		public FormatOptions FormatOptions { get; private set; }
		#endregion

		#region Public Constructors
		/// <summary>
		/// Only the id is given: name, filter and format options end up null, IsHidden false,
		/// alignment Left and field type Instance.
		/// </summary>
		public ScheduleMemberDefinition(ElementId id) : this(null, id, null, false) { }

		public ScheduleMemberDefinition(string name, ElementId id) : this(name, id, null) { }

		public ScheduleMemberDefinition(string name, ElementId id, ScheduleFilter filter) : this(name, id, filter, false) { }

		public ScheduleMemberDefinition(string name, ElementId id, ScheduleFilter filter, bool isHidden) : this(name, id, filter, isHidden, HorizontalAlignmentStyle.Left, null) { }

		public ScheduleMemberDefinition(string name, ElementId id, ScheduleFilter filter, bool isHidden, HorizontalAlignmentStyle horizontalAlignment) : this(name, id, filter, isHidden, horizontalAlignment, null) { }

		public ScheduleMemberDefinition(string name, ElementId id, ScheduleFilter filter, bool isHidden, HorizontalAlignmentStyle horizontalAlignment, FormatOptions formatOptions) : this(name, id, filter, isHidden, horizontalAlignment, formatOptions, ScheduleFieldType.Instance) { }

		public ScheduleMemberDefinition(string name, ElementId id, ScheduleFilter filter, bool isHidden, HorizontalAlignmentStyle horizontalAlignment, FormatOptions formatOptions, ScheduleFieldType fieldType)
		{
			this.Name = name;
			this.Filter = filter;
			this.ParameterId = id;
			this.IsHidden = isHidden;
			this.FieldType = fieldType;
			// Either branch stores the argument unchanged, so passing Center stores Center.
			if (horizontalAlignment == HorizontalAlignmentStyle.Left)
			{
				this.HorizontalAlignment = HorizontalAlignmentStyle.Left;
			}
			else
			{
				this.HorizontalAlignment = horizontalAlignment;
			}
			// A null FormatOptions is stored as null, with no default put in its place.
			this.FormatOptions = formatOptions;
		}
		#endregion
	}


}
