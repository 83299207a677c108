/*
 * Exposes the child controls of the PhotometricDataViewer user control through virtual properties
 * with synchronized accessors, and declares the delegate types for its file and source-definition
 * events. Most setters only store the new control, but the color filter box setter also moves its
 * ValueClick subscription to the new instance.
 */
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Valrefen.UI;

namespace Valrefen.Revit;

public partial class PhotometricDataViewer : UserControl
{
	/// <summary>
	/// Synchronized accessors lock on the control instance for each get and set, so reads and swaps
	/// of a backing field are serialized with the other synchronized members of this object.
	/// </summary>
	public virtual PictureBox picPolarPlot
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return _picPolarPlot;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			_picPolarPlot = value;
		}
	}

	public virtual ValrefenNumericTextbox txtCustomLuminousHeight
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return _txtCustomLuminousHeight;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			_txtCustomLuminousHeight = value;
		}
	}

	public virtual ValrefenNumericTextbox txtCustomLuminousWidth
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return _txtCustomLuminousWidth;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			_txtCustomLuminousWidth = value;
		}
	}

	public virtual ValrefenNumericTextbox txtCustomLuminousLength
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return _txtCustomLuminousLength;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			_txtCustomLuminousLength = value;
		}
	}

	public virtual ValrefenNumericTextbox txtColorTemperature
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return _txtColorTemperature;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			_txtColorTemperature = value;
		}
	}

	public virtual ValrefenNumericTextbox txtColorFactor
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return _txtColorFactor;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			_txtColorFactor = value;
		}
	}

	public virtual ValrefenNumericTextbox txtColorFilter
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return _txtColorFilter;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			// The handler is detached from the outgoing box before the field is replaced, so a
			// swapped-out control stops raising txtColorFilter_Click here; a null old or new value
			// just skips that step.
			if (_txtColorFilter != null)
			{
				_txtColorFilter.ValueClick -= txtColorFilter_Click;
			}
			_txtColorFilter = value;
			if (_txtColorFilter != null)
			{
				_txtColorFilter.ValueClick += txtColorFilter_Click;
			}
		}
	}

	public virtual ValrefenNumericTextbox txtColorTemperatureColor
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return _txtColorTemperatureColor;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			_txtColorTemperatureColor = value;
		}
	}

	/// <summary>
	/// The two file handler types share one signature, passing the view model and a file path;
	/// SourceDefinitionChangedEventHandler passes only the view model.
	/// </summary>
	public delegate void NewPhotometricFileEventHandler(PhotometricDataViewerViewModel viewModel, string filepath);

	public delegate void NewEmergencyPhotometricFileEventHandler(PhotometricDataViewerViewModel viewModel, string filepath);

	public delegate void SourceDefinitionChangedEventHandler(PhotometricDataViewerViewModel viewModel);
}
