/*
 * Holds adaptive subdivision settings as a named preset in Status plus three tunable values kept
 * in step with it, raising change notifications for data binding and serializing as a data
 * contract. Choosing Standard or High in Status writes that preset's level, area and threshold.
 * Changing any value afterwards calls ValidateStatus, which sets Status to Standard or High when
 * the values equal that preset and the status is not already it, and otherwise to Custom. Enabled
 * is a view over Status: false stores Disabled and leaves the values alone, while true recomputes
 * the status from them.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using System.Xml.Serialization;
using Valrefen.Core;

namespace Valrefen.Helios
{
	[DataContract(Namespace = "")]
	[TypeConverter(typeof(SerializableExpandableObjectConverter))]
	public class AdaptiveSubdivision : INotifyPropertyChanged
	{
		// standard settings
		private const AdaptiveSubdivisionLevel StandardMaximumSubdivisionLevel = AdaptiveSubdivisionLevel.Level3;
		/// <summary>
		/// Preset values are compared with == in ValidateStatus, so only exact matches such as 0.5
		/// count as the standard preset.
		/// </summary>
		private const double StandardMinimumElementArea = 0.5;
		private const double StandardElementLuminanceThreshold = 1.5;
		
		// high settings
		private const AdaptiveSubdivisionLevel HighMaximumSubdivisionLevel = AdaptiveSubdivisionLevel.Level5;
		private const double HighMinimumElementArea = 0.1;
		private const double HighElementLuminanceThreshold = 1.1;
		
		#region INotifyPropertyChanged pattern

		public event PropertyChangedEventHandler PropertyChanged;

		protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
		{
			PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
		}

		protected virtual void OnPropertyChanged(PropertyChangedEventArgs e)
		{
			PropertyChanged?.Invoke(this, e);
		}

		protected bool SetProperty<T>(ref T field, T value, [CallerMemberName] string propertyName = null)
		{
			// Returns false without raising PropertyChanged when the value is unchanged, so the
			// callers' ValidateStatus and preset logic run only on real changes, which keeps the
			// Status setter and the value setters from calling each other endlessly.
			if (EqualityComparer<T>.Default.Equals(field, value)) return false;
			field = value;
			OnPropertyChanged(propertyName);
			return true;
		}

		#endregion
		
		[Browsable(false)]
		public bool Enabled
		{
			get => Status != AdaptiveSubdivisionStatus.Disabled;
			set
			{
				// Enabling recomputes Status from the stored values; for example a Disabled object
				// holding Level3, 0.5 and 1.5 becomes Standard.
				if (value)
				{
					ValidateStatus();
				}
				else
				{
					// Disabling keeps the three values, so they survive until the object is
					// enabled again.
					Status = AdaptiveSubdivisionStatus.Disabled;
				}
			}
		}

		private AdaptiveSubdivisionStatus _Status;
		[DataMember]
		[Display(ResourceType = typeof(My.Resources.Resources), Name = "Status")]
		[LocalizedDescription("Determines whether adaptive subdivision is enabled and applies defaults.")]
		[DefaultValue(typeof(AdaptiveSubdivisionStatus), "Standard")]
		public AdaptiveSubdivisionStatus Status
		{
			get => _Status;
			set
			{
				if (SetProperty(ref _Status, value))
				{
					// Suppression stops each preset assignment below from calling ValidateStatus,
					// which would otherwise set Status to Custom as soon as the first value
					// changed, before the other two were written.
					SuppressStatusValidation = true;
					// Other statuses, such as Custom and Disabled, leave the values as they are.
					switch (_Status)
					{
						case AdaptiveSubdivisionStatus.Standard:
							MaximumSubdivisionLevel = StandardMaximumSubdivisionLevel;
							MinimumElementArea = StandardMinimumElementArea;
							ElementLuminanceThreshold = StandardElementLuminanceThreshold;
							break;
						case AdaptiveSubdivisionStatus.High:
							MaximumSubdivisionLevel = HighMaximumSubdivisionLevel;
							MinimumElementArea = HighMinimumElementArea;
							ElementLuminanceThreshold = HighElementLuminanceThreshold;
							break;
					}
					SuppressStatusValidation = false;
					// Enabled is computed from Status, so bindings on it need their own
					// notification, raised only when Status actually changed.
					OnPropertyChanged(nameof(Enabled));
				}
			}
		}
		
		private AdaptiveSubdivisionLevel _MaximumSubdivisionLevel;
		[DataMember]
		[Display(ResourceType = typeof(My.Resources.Resources), Name = "Maximum_Subdivision_Level")]
		[LocalizedDescription("Maximum number of subdivisions performed during the calculations.")]
		[DefaultValue(typeof(AdaptiveSubdivisionLevel), "3")]
		public AdaptiveSubdivisionLevel MaximumSubdivisionLevel
		{
			get => _MaximumSubdivisionLevel;
			set
			{
				if (SetProperty(ref _MaximumSubdivisionLevel, value))
				{
					// ValidateStatus never yields Disabled, so changing a value while disabled
					// enables the settings again.
					ValidateStatus();
				}
			}
		}
		
		private double _MinimumElementArea;
		[DataMember]
		[Display(ResourceType = typeof(My.Resources.Resources), Name = "Minimum_Element_Area")]
		[LocalizedDescription("Determines the smallest element that will be produced by adaptive subdivision.")]
		[DefaultValue(0.5)]
		public double MinimumElementArea
		{
			get => _MinimumElementArea;
			set
			{
				if (SetProperty(ref _MinimumElementArea, value))
				{
					// Moving from Standard to an area of 0.1 leaves the level at Level3, which
					// fits neither preset, so Status becomes Custom.
					ValidateStatus();
				}
			}
		}
		
		private double _ElementLuminanceThreshold;
		[DataMember]
		[Display(ResourceType = typeof(My.Resources.Resources), Name = "Element_Luminance_Threshold")]
		[LocalizedDescription("Determines the maximum allowable luminance ratio between adjacent elements.")]
		[DefaultValue(StandardElementLuminanceThreshold)]
		public double ElementLuminanceThreshold
		{
			get => _ElementLuminanceThreshold;
			set
			{
				if (SetProperty(ref _ElementLuminanceThreshold, value))
				{
					ValidateStatus();
				}
			}
		}

		private bool SuppressStatusValidation;
		
		[SuppressMessage("Style", "IDE0075:Simplify conditional expression", Justification = "Assignment must be inside method")]
		private void ValidateStatus()
		{
			// Returns early while the Status setter is writing a preset.
			if (SuppressStatusValidation)
			{
				return;
			}
			else if (Status != AdaptiveSubdivisionStatus.Standard && MaximumSubdivisionLevel == StandardMaximumSubdivisionLevel && MinimumElementArea == StandardMinimumElementArea && ElementLuminanceThreshold == StandardElementLuminanceThreshold)
			{
				Status = AdaptiveSubdivisionStatus.Standard;
			}
			else if (Status != AdaptiveSubdivisionStatus.High && MaximumSubdivisionLevel == HighMaximumSubdivisionLevel && MinimumElementArea == HighMinimumElementArea && ElementLuminanceThreshold == HighElementLuminanceThreshold)
			{
				Status = AdaptiveSubdivisionStatus.High;
			}
			else
			{
				// Custom has no preset case in the Status setter, so this assignment only changes
				// the status and notifies, leaving the values as set.
				Status = AdaptiveSubdivisionStatus.Custom;
			}
		}

		// constructor
		public AdaptiveSubdivision()
		{
			Initialize();
		}

		// initialize all values to defaults
		private void Initialize()
		{
			// The Status setter writes the standard level, area and threshold as a side effect.
			Status = AdaptiveSubdivisionStatus.Standard;
		}
		
		public override string ToString()
		{
			return "";
		}
		
		// event handlers
		[OnDeserializing]
		private void OnDeserializingMethod(StreamingContext context)
		{
			// DataContractSerializer does not run the constructor, so the standard preset is
			// applied here before the stored members are assigned through their setters.
			Initialize();
		}

		[OnDeserialized]
		private void OnDeserializedMethod(StreamingContext context)
		{
		}
	}
}
