/*
 * Holds the secondary-source settings, an on/off flag and a 0.01-default threshold, as a
 * serializable object that reports its own edits. Both property setters route through SetProperty,
 * which stores a new value and raises PropertyChanged only when it differs from the stored one.
 * Initialize supplies the threshold default and runs both from the constructor and before
 * deserialization.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using System.Runtime.Versioning;
using Valrefen.Core;


namespace Valrefen.Helios
{
	[TypeConverter(typeof(Valrefen.Core.SerializableExpandableObjectConverter))]
	[DataContractAttribute(Namespace="")]
	public class SecondarySources : INotifyPropertyChanged
	{

		#region Event Handlers

		public event PropertyChangedEventHandler PropertyChanged;

		/// <summary>
		/// CallerMemberName fills in the calling property's name, and the null-conditional call
		/// makes raising with no subscribers do nothing.
		/// </summary>
		protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
		{
			PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
		}

		#endregion

		#region Class Constructors

		public SecondarySources()
		{
			Initialize();
		}

		private void Initialize()
		{
			Threshold = DefaultThreshold;
		}
		#endregion

		#region Private Methods

		/// <summary>
		/// Setting Enabled to true twice raises one event, since the second call finds the values
		/// equal and returns false; the field is written before the event so handlers read the new
		/// value.
		/// </summary>
		protected bool SetProperty<T>(ref T field, T value, [CallerMemberName] string propertyName = null)
		{
			if (EqualityComparer<T>.Default.Equals(field, value)
			)
			{
				return false; // No change needed
			}

			field = value;
			OnPropertyChanged(propertyName);
			return true;
		}
		#endregion

		#region Public Methods
		/// <summary>
		/// Returns a string that represents the current <see cref="SecondarySources"/>.
		/// </summary>
		/// <returns>A <see cref="string" /> value that represents the current <see cref="SecondarySources"/>.</returns>
		public override string ToString()
		{
			return "";
		}

		#endregion

		#region Local Variables

		private const double DefaultThreshold = 0.01;
		
		private bool _enabled;
		
		private double _Threshold ;

		#endregion

		#region Properties
		

		[DataMemberAttribute(IsRequired=false)]
		[DisplayName("Enabled")]
		[Description("Determines whether secondary sources are enabled.")]
		[DefaultValue(false)]
		public bool Enabled
		{
			get
			{
				return _enabled;
			}

			set
			{
				SetProperty(ref _enabled, value);
			}
		}


		[DataMemberAttribute(IsRequired=false)]
		[DisplayName("Threshold")]
		[Description("Determines the threshold at which patches are considered secondary sources.")]
		[DefaultValue(DefaultThreshold)]
		public double Threshold
		{
			get
			{
				return _Threshold;
			}

			set
			{
				// The stored and compared value is the one returned by Bound(0,1), not the raw
				// input.
				double newValue = value.Bound(0,1);
				SetProperty(ref _Threshold, newValue);
			}
		}
		#endregion

		#region Serialization
		#region Deserialization
		/// <summary>
		/// DataContractSerializer does not run constructors, so without this Threshold would stay 0
		/// whenever the optional member is absent from the data.
		/// </summary>
		[OnDeserializingAttribute]
		private void OnDeserializingMethod(System.Runtime.Serialization.StreamingContext context)
		{
			Initialize();
		}
		#endregion

		#region Deserialization
		[OnDeserialized]
		private void OnDeserializedMethod(System.Runtime.Serialization.StreamingContext context)
		{
		}

		#endregion
		#endregion

	}

}
